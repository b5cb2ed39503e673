' Stand-in for Xceed SSH's Xceed.SSH.Core types that FTPSiteManager3 uses (SSHConnectionManager.States and the
' SSH-side HttpProxyClient), which can't be had. The proxy is handed on to SSH.NET by SSHClient.Authenticate.
Namespace SSH.Core

    Public Class SSHConnectionManager
        Public Enum States
            Closed
            Connected
            Authenticated
        End Enum
    End Class

    ''' <summary>An HTTP CONNECT proxy for SSHClient.ProxyClient.</summary>
    Public Class HttpProxyClient
        Friend ReadOnly Host As String
        Friend ReadOnly Port As Integer
        Friend ReadOnly UserName As String
        Friend ReadOnly Password As String

        Public Sub New(host As String, port As Integer, userName As String, password As String)
            Me.Host = host
            Me.Port = port
            Me.UserName = userName
            Me.Password = password
        End Sub
    End Class

End Namespace
