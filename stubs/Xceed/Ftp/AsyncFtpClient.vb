' Stand-in for Xceed FTP for .NET (its AsyncFtpClient), which can't be had. Written from the calls MultiXceedFtp.vb
' makes, it hands the work on to FluentFTP's synchronous FtpClient. Every call blocks the calling thread until the work
' is done, and the events are raised on that thread. Abort, Disconnect, Busy, Connected and ServerAddress may be used
' from any thread while another call runs.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Threading.Tasks

Namespace Ftp

    Public Class AsyncFtpClient
        Private _ftp As FluentFTP.FtpClient
        Private _host As String
        Private _port As Integer
        Private _credentials As NetworkCredential
        Private _encryption As FluentFTP.FtpEncryptionMode = FluentFTP.FtpEncryptionMode.None
        Private _anyCertificate As Boolean
        Private _certificate As X509Certificate
        Private _endPoint As IPEndPoint
        ' The folder set last, restored when the link is opened again.
        Private _folder As String
        ' After an abort or a failed transfer the control link may be out of step: it is opened again before the next call.
        Private _stale As Boolean
        Private _connected As Boolean
        Private _busy As Integer
        Private _operation As Integer
        Private _aborting As Boolean

        Public Event FileTransferStatus(sender As Object, e As FileTransferStatusEventArgs)
        Public Event ReplyReceived(sender As Object, e As ReplyReceivedEventArgs)
        ''' <summary>Raised when the control connection is closed, by Disconnect or because the link was lost.</summary>
        Public Event Disconnected(sender As Object, e As EventArgs)

        ''' <summary>Receives the protocol trace, one line per command or reply.</summary>
        Public Property TraceWriter As TextWriter
        ''' <summary>Seconds allowed for connecting and for each reply or data read/write.</summary>
        Public Property Timeout As Integer = 120
        ''' <summary>Seconds between NOOPs while idle; 0 sends none.</summary>
        Public Property KeepAliveInterval As Integer
        Public Property PassiveTransfer As Boolean = True
        Public Property Proxy As HttpProxyClient
        Public Property RepresentationType As RepresentationType = RepresentationType.Binary

        Public ReadOnly Property Busy As Boolean
            Get
                Return _busy > 0
            End Get
        End Property

        Public ReadOnly Property Connected As Boolean
            Get
                Return _connected
            End Get
        End Property

        Public ReadOnly Property ServerAddress As IPEndPoint
            Get
                Return If(_connected, _endPoint, Nothing)
            End Get
        End Property

        ''' <summary>Sets the server; the link is opened by Login.</summary>
        Public Sub Connect(host As String, port As Integer)
            _host = host
            _port = port
            _encryption = FluentFTP.FtpEncryptionMode.None
        End Sub

        ''' <summary>Sets the server for implicit FTPS (TLS from the first byte).</summary>
        Public Sub Connect(host As String, port As Integer, method As AuthenticationMethod, flags As VerificationFlags, certificate As X509Certificate)
            Connect(host, port)
            SetSecurity(FluentFTP.FtpEncryptionMode.Implicit, flags, certificate)
        End Sub

        ''' <summary>Explicit FTPS: AUTH TLS after connecting, then a protected data channel.</summary>
        Public Sub Authenticate(method As AuthenticationMethod, flags As VerificationFlags, certificate As X509Certificate)
            SetSecurity(FluentFTP.FtpEncryptionMode.Explicit, flags, certificate)
        End Sub

        Private Sub SetSecurity(mode As FluentFTP.FtpEncryptionMode, flags As VerificationFlags, certificate As X509Certificate)
            _encryption = mode
            _anyCertificate = (flags = VerificationFlags.None)
            _certificate = certificate
        End Sub

        Public Sub Login()
            Login("anonymous", "anonymous@")
        End Sub

        Public Sub Login(userName As String, password As String)
            _credentials = New NetworkCredential(userName, password)
            _folder = Nothing
            _stale = True
            Run(Function(f) True)
            _connected = True
        End Sub

        Public Sub Disconnect()
            Dim f = _ftp
            _ftp = Nothing
            _stale = False
            _folder = Nothing
            If _busy > 0 Then _aborting = True
            Close(f, _busy = 0)
            If _connected Then
                _connected = False
                RaiseEvent Disconnected(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Stops the call running on another thread: it throws FtpAbortException and the client stays connected. A transfer
        ''' stops at its next block; a call still running a second later has its link closed (opened again on next use).
        ''' </summary>
        Public Sub Abort()
            If _busy = 0 Then Return
            _aborting = True
            Dim op = _operation
            Task.Delay(1000).ContinueWith(Sub(t)
                                              If _busy > 0 AndAlso _operation = op AndAlso _aborting Then Close(_ftp, False)
                                          End Sub)
        End Sub

        Public Sub ChangeCurrentFolder(folder As String)
            Run(Function(f)
                    f.SetWorkingDirectory(folder)
                    _folder = f.GetWorkingDirectory()
                    Return True
                End Function)
        End Sub

        Public Sub ChangeToParentFolder()
            Run(Function(f)
                    Dim current = f.GetWorkingDirectory().TrimEnd("/"c)
                    Dim parent = current.Substring(0, Math.Max(current.LastIndexOf("/"c), 0))
                    If parent = "" Then parent = "/"
                    f.SetWorkingDirectory(parent)
                    _folder = parent
                    Return True
                End Function)
        End Sub

        ''' <summary>Lists a folder (or mask), relative to the current folder when it does not start with "/".</summary>
        Public Function GetFolderContents(folderMask As String) As List(Of FtpItemInfo)
            Return Run(Function(f)
                           Dim items As New List(Of FtpItemInfo)
                           For Each item In f.GetListing(folderMask)
                               items.Add(New FtpItemInfo(item.Name, ToItemType(item.Type), item.Size, item.Modified))
                           Next
                           Return items
                       End Function)
        End Function

        ''' <summary>Renames (or moves) a file or a folder.</summary>
        Public Sub RenameFile(oldName As String, newName As String)
            Run(Function(f)
                    f.Rename(oldName, newName)
                    Return True
                End Function)
        End Sub

        Public Sub CreateFolder(folderName As String)
            Command("MKD " & folderName.Replace("\"c, "/"c))
        End Sub

        ''' <summary>Removes one folder, which must be empty.</summary>
        Public Sub DeleteFolder(folderName As String)
            Command("RMD " & folderName.Replace("\"c, "/"c))
        End Sub

        Public Sub DeleteFile(fileName As String)
            Run(Function(f)
                    f.DeleteFile(fileName)
                    Return True
                End Function)
        End Sub

        ''' <summary>Uploads a local file; append False replaces the remote file.</summary>
        Public Sub SendFile(localFile As String, remoteFile As String, append As Boolean)
            Run(Function(f)
                    f.Config.UploadDataType = DataType()
                    Using local = OpenLocal(localFile, False)
                        Dim total = local.Length
                        Dim status = f.UploadStream(local, remoteFile, If(append, FluentFTP.FtpRemoteExists.AddToEnd, FluentFTP.FtpRemoteExists.NoCheck), False,
                                                    Sub(p) Progress(p, total, remoteFile))
                        If status <> FluentFTP.FtpStatus.Success Then Throw Failure(f, "The file could not be sent.")
                    End Using
                    Return True
                End Function, True)
        End Sub

        ''' <summary>Downloads a remote file, replacing the local file.</summary>
        Public Sub ReceiveFile(remoteFile As String, localFile As String)
            Run(Function(f)
                    f.Config.DownloadDataType = DataType()
                    Dim total = f.GetFileSize(remoteFile)
                    Using local = OpenLocal(localFile, True)
                        If Not f.DownloadStream(local, remoteFile, 0, Sub(p) Progress(p, total, remoteFile)) Then Throw Failure(f, "The file could not be received.")
                    End Using
                    Return True
                End Function, True)
        End Sub

        ' Runs one call on the current link, counting it as busy, and turns every failure into the FtpException shapes the
        ' callers test.
        Private Function Run(Of T)(work As Func(Of FluentFTP.FtpClient, T), Optional transfer As Boolean = False) As T
            Interlocked.Increment(_busy)
            Interlocked.Increment(_operation)
            Try
                If _stale Then Open()
                Dim f = _ftp
                If f Is Nothing Then Throw New FtpException("Not connected.")
                Return work(f)
            Catch ex As Exception When _aborting
                _stale = _ftp IsNot Nothing
                Throw New FtpAbortException("The operation was aborted.", ex)
            Catch ex As FtpException
                If transfer Then _stale = True
                Throw
            Catch ex As Exception
                If transfer Then _stale = True
                Throw Translate(ex)
            Finally
                _aborting = False
                Interlocked.Decrement(_busy)
            End Try
        End Function

        ' Opens a new link with the current settings, logs in and goes back to the folder set last.
        Private Sub Open()
            Close(_ftp, False)
            Dim f As FluentFTP.FtpClient
            If Proxy Is Nothing Then
                f = New FluentFTP.FtpClient(_host, _port)
            Else
                f = New FluentFTP.Proxy.SyncProxy.FtpClientHttp11Proxy(New FluentFTP.FtpProxyProfile With {
                    .ProxyHost = Proxy.Host, .ProxyPort = Proxy.Port, .ProxyCredentials = New NetworkCredential(Proxy.UserName, Proxy.Password),
                    .FtpHost = _host, .FtpPort = _port, .FtpCredentials = _credentials})
            End If
            f.Credentials = _credentials
            With f.Config
                .EncryptionMode = _encryption
                .ValidateAnyCertificate = _anyCertificate
                If _certificate IsNot Nothing Then .ClientCertificates.Add(_certificate)
                .ConnectTimeout = Timeout * 1000
                .ReadTimeout = Timeout * 1000
                .WriteTimeout = Timeout * 1000
                .DataConnectionConnectTimeout = Timeout * 1000
                .DataConnectionReadTimeout = Timeout * 1000
                .DataConnectionWriteTimeout = Timeout * 1000
                .Noop = KeepAliveInterval > 0
                If .Noop Then .NoopInterval = KeepAliveInterval * 1000
                .DataConnectionType = If(PassiveTransfer, FluentFTP.FtpDataConnectionType.AutoPassive, FluentFTP.FtpDataConnectionType.AutoActive)
                ' Paths go to the server as given, ".." included.
                .SanitizeTraversal = False
            End With
            ' Without VerificationFlags.None, a certificate is accepted only when its chain and host name check out.
            If Not _anyCertificate Then AddHandler f.ValidateCertificate, Sub(c, e) e.Accept = (e.PolicyErrors = System.Net.Security.SslPolicyErrors.None)
            f.LegacyLogger = AddressOf Trace
            _ftp = f
            f.Connect()
            If _folder IsNot Nothing Then f.SetWorkingDirectory(_folder)
            _endPoint = If(Proxy Is Nothing, TryCast(f.SocketRemoteEndPoint, IPEndPoint), New IPEndPoint(Dns.GetHostAddresses(_host)(0), _port))
            _stale = False
        End Sub

        Private Shared Sub Close(f As FluentFTP.FtpClient, quit As Boolean)
            If f Is Nothing Then Return
            Try
                f.Config.DisconnectWithQuit = quit
                f.Dispose()
            Catch
            End Try
        End Sub

        Private Sub Command(line As String)
            Run(Function(f)
                    Dim reply = f.Execute(line)
                    If Not reply.Success Then Throw New FtpException(line & " failed.", New FtpException(reply.Code & " " & reply.Message))
                    Return True
                End Function)
        End Sub

        Private Sub Progress(p As FluentFTP.FtpProgress, total As Long, remoteFile As String)
            If _aborting Then Throw New OperationCanceledException()
            Dim percent = If(total > 0, CInt(Math.Min(100, p.TransferredBytes * 100 \ total)), Math.Max(0, CInt(p.Progress)))
            RaiseEvent FileTransferStatus(Me, New FileTransferStatusEventArgs(p.TransferredBytes, total, percent, CLng(p.TransferSpeed), remoteFile))
        End Sub

        ' Writes the trace and raises ReplyReceived for each server reply the trace shows.
        Private Sub Trace(level As FluentFTP.FtpTraceLevel, message As String)
            Dim w = TraceWriter
            If w IsNot Nothing Then
                SyncLock w
                    Try
                        w.WriteLine(message)
                        w.Flush()
                    Catch
                    End Try
                End SyncLock
            End If
            Dim reply = Regex.Match(message, "^(?:>\s*)?(?:Response|Stale[^:]*):\s*(\d{3})\b")
            If reply.Success Then RaiseEvent ReplyReceived(Me, New ReplyReceivedEventArgs(New FtpReply(CInt(reply.Groups(1).Value))))
        End Sub

        Private Function DataType() As FluentFTP.FtpDataType
            Return If(RepresentationType = RepresentationType.Ascii, FluentFTP.FtpDataType.ASCII, FluentFTP.FtpDataType.Binary)
        End Function

        Private Shared Function ToItemType(type As FluentFTP.FtpObjectType) As FtpItemType
            Select Case type
                Case FluentFTP.FtpObjectType.File
                    Return FtpItemType.File
                Case FluentFTP.FtpObjectType.Directory
                    Return FtpItemType.Folder
                Case FluentFTP.FtpObjectType.Link
                    Return FtpItemType.Link
                Case Else
                    Return FtpItemType.Unknown
            End Select
        End Function

        ' A local file that can't be opened: an IOException two levels down, which ends the caller's batch.
        Private Shared Function OpenLocal(path As String, write As Boolean) As FileStream
            Try
                If write Then Return New FileStream(path, FileMode.Create, FileAccess.Write)
                Return New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Throw New FtpException(ex.Message, New FtpException(ex.Message, If(TryCast(ex, IOException), New IOException(ex.Message, ex))))
            End Try
        End Function

        Private Shared Function Failure(f As FluentFTP.FtpClient, message As String) As FtpException
            Dim reply = f.LastReply
            Return New FtpException(message, New FtpException(If(reply.Code Is Nothing, message, reply.Code & " " & reply.Message)))
        End Function

        ' A time-out gets an FtpTimeoutException inside; any other failure an FtpException with the first cause's message,
        ' never an IOException two levels down (that is kept for local file errors). A lost link raises Disconnected.
        Private Function Translate(ex As Exception) As FtpException
            Dim cause = ex
            Dim timedOut = False
            Dim e = ex
            While e IsNot Nothing
                Dim sock = TryCast(e, SocketException)
                If TypeOf e Is TimeoutException OrElse (sock IsNot Nothing AndAlso sock.SocketErrorCode = SocketError.TimedOut) Then timedOut = True
                cause = e
                e = e.InnerException
            End While
            If timedOut Then Return New FtpException(ex.Message, New FtpTimeoutException(cause.Message))
            Dim f = _ftp
            If _connected AndAlso (f Is Nothing OrElse Not f.IsConnected) Then
                _connected = False
                RaiseEvent Disconnected(Me, EventArgs.Empty)
            End If
            Return New FtpException(ex.Message, New FtpException(cause.Message))
        End Function
    End Class

End Namespace
