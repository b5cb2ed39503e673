' Stand-in for Xceed FTP for .NET, which can't be had: the small types the program uses with AsyncFtpClient
' (enums, event arguments, listing items, proxy settings, exceptions), written from the program's calls.
Namespace Ftp

    ''' <summary>Takes the key the program sets. There is no licence check in the stand-in.</summary>
    Public NotInheritable Class Licenser
        Public Shared Property LicenseKey As String
    End Class

    ''' <summary>The data type of the next transfers. Image and Binary are the same (TYPE I).</summary>
    Public Enum RepresentationType
        Ascii = 0
        Image = 1
        Binary = 1
    End Enum

    Public Enum AuthenticationMethod
        Ssl
        Tls
    End Enum

    <Flags>
    Public Enum VerificationFlags
        ''' <summary>Any server certificate is accepted.</summary>
        None = 0
        ''' <summary>The server certificate must chain to a root the machine trusts and name the host connected to.</summary>
        VerifyServer = 1
    End Enum

    Public Enum FtpItemType
        Unknown
        File
        Folder
        Link
    End Enum

    ''' <summary>One entry of a folder listing.</summary>
    Public Class FtpItemInfo
        Friend Sub New(name As String, type As FtpItemType, size As Long, dateTime As Date)
            Me.Name = name
            Me.Type = type
            Me.Size = size
            Me.DateTime = dateTime
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As FtpItemType
        Public ReadOnly Property Size As Long
        Public ReadOnly Property DateTime As Date
        ''' <summary>False for every listed entry.</summary>
        Public ReadOnly Property IsEmpty As Boolean
    End Class

    Public Class FtpReply
        Friend Sub New(replyCode As Integer)
            Me.ReplyCode = replyCode
        End Sub

        Public ReadOnly Property ReplyCode As Integer
    End Class

    Public Class ReplyReceivedEventArgs
        Inherits EventArgs

        Friend Sub New(reply As FtpReply)
            Me.Reply = reply
        End Sub

        Public ReadOnly Property Reply As FtpReply
    End Class

    Public Class FileTransferStatusEventArgs
        Inherits EventArgs

        Friend Sub New(transferred As Long, total As Long, percent As Integer, perSecond As Long, remoteFilename As String)
            BytesTransferred = transferred
            BytesTotal = total
            BytesPercent = percent
            BytesPerSecond = perSecond
            Me.RemoteFilename = remoteFilename
        End Sub

        Public ReadOnly Property BytesTransferred As Long
        Public ReadOnly Property BytesTotal As Long
        Public ReadOnly Property BytesPercent As Integer
        Public ReadOnly Property BytesPerSecond As Long
        ''' <summary>The remote name exactly as the caller passed it.</summary>
        Public ReadOnly Property RemoteFilename As String
    End Class

    ''' <summary>An HTTP proxy (CONNECT) the next connections go through.</summary>
    Public Class HttpProxyClient
        Public Sub New(host As String, port As Integer, userName As String, password As String)
            Me.Host = host
            Me.Port = port
            Me.UserName = userName
            Me.Password = password
        End Sub

        Friend ReadOnly Host As String
        Friend ReadOnly Port As Integer
        Friend ReadOnly UserName As String
        Friend ReadOnly Password As String
    End Class

    ''' <summary>
    ''' A failed FTP operation. Its InnerException tells why: an FtpTimeoutException for a time-out; for a local file
    ''' error, an exception whose own InnerException is an IOException; otherwise an FtpException with the cause.
    ''' </summary>
    Public Class FtpException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    ''' <summary>The operation was stopped by Abort or Disconnect from another thread.</summary>
    Public Class FtpAbortException
        Inherits FtpException

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    Public Class FtpTimeoutException
        Inherits FtpException

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
