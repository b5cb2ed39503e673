' Stand-in for Xceed SSH's SSHClient and Licenser (Xceed.SSH.Client), which can't be had. The work is handed on to
' SSH.NET, which logs in as it connects and offers one SFTP channel per connection: Connect checks that the server
' (or the proxy) can be reached, Authenticate logs in with a first SftpClient, and each SFtpSession gets an
' SftpClient, so an SSH connection, of its own with the same settings. Disconnect closes them all.
Imports System.Net.Sockets
Imports System.Threading
Imports Renci.SshNet
Imports Renci.SshNet.Common
Imports Xceed.SSH.Core

Namespace SSH.Client

    Public Class Licenser
        Public Shared Property LicenseKey As String
    End Class

    Public Class SSHClient
        Private Const CONNECT_TIMEOUT_MS = 30000
        Private ReadOnly _clients As New List(Of SftpClient)
        Private _state As SSHConnectionManager.States = SSHConnectionManager.States.Closed
        Private _host As String
        Private _port As Integer
        Private _newConnectionInfo As Func(Of ConnectionInfo)
        Private _firstClient As SftpClient
        Private _lost As Boolean

        ''' <summary>Raised once, on a pool thread, when a connection is lost other than through Disconnect.</summary>
        Public Event Disconnected(sender As Object, e As EventArgs)

        ''' <summary>Used by the next Authenticate.</summary>
        Public Property ProxyClient As HttpProxyClient

        Public ReadOnly Property State As SSHConnectionManager.States
            Get
                Return _state
            End Get
        End Property

        Public Sub Connect(host As String, port As Integer)
            Dim proxy = ProxyClient
            Using tcp As New TcpClient
                Dim attempt = tcp.BeginConnect(If(proxy Is Nothing, host, proxy.Host), If(proxy Is Nothing, port, proxy.Port), Nothing, Nothing)
                If Not attempt.AsyncWaitHandle.WaitOne(CONNECT_TIMEOUT_MS) Then
                    Throw New SocketException(SocketError.TimedOut)
                End If
                tcp.EndConnect(attempt)
            End Using
            _host = host
            _port = port
            _lost = False
            _state = SSHConnectionManager.States.Connected
        End Sub

        Public Sub Authenticate(userName As String, password As String)
            Dim host = _host, port = _port, proxy = ProxyClient
            _newConnectionInfo =
                Function()
                    ' Servers that take passwords only through keyboard-interactive get it for every prompt.
                    Dim keyboard As New KeyboardInteractiveAuthenticationMethod(userName)
                    AddHandler keyboard.AuthenticationPrompt, Sub(s, e) e.Prompts.ToList().ForEach(Sub(p) p.Response = password)
                    Dim methods As AuthenticationMethod() = {New PasswordAuthenticationMethod(userName, password), keyboard}
                    If proxy Is Nothing Then
                        Return New ConnectionInfo(host, port, userName, methods)
                    End If
                    Return New ConnectionInfo(host, port, userName, ProxyTypes.Http, proxy.Host, proxy.Port, proxy.UserName, proxy.Password, methods)
                End Function
            _firstClient = Nothing
            _firstClient = OpenSftpClient()
            _state = SSHConnectionManager.States.Authenticated
        End Sub

        ''' <summary>The client logged in by Authenticate the first time, a new logged-in client after that.</summary>
        Friend Function OpenSftpClient() As SftpClient
            SyncLock _clients
                If _firstClient IsNot Nothing Then
                    Dim first = _firstClient
                    _firstClient = Nothing
                    Return first
                End If
                If _state = SSHConnectionManager.States.Closed OrElse _newConnectionInfo Is Nothing Then
                    Throw New SshConnectionException("Client not connected.")
                End If
            End SyncLock
            Dim client As New SftpClient(_newConnectionInfo())
            AddHandler client.ErrorOccurred, AddressOf OnErrorOccurred
            Try
                client.Connect()
                SyncLock _clients
                    If _state = SSHConnectionManager.States.Closed Then
                        Throw New SshConnectionException("Client not connected.")
                    End If
                    _clients.Add(client)
                End SyncLock
            Catch
                client.Dispose()
                Throw
            End Try
            Return client
        End Function

        Private Sub OnErrorOccurred(sender As Object, e As ExceptionEventArgs)
            SyncLock _clients
                If _lost OrElse _state = SSHConnectionManager.States.Closed Then
                    Return
                End If
                _lost = True
            End SyncLock
            ' Not on SSH.NET's listener thread: the handlers disconnect, which waits for that thread.
            ThreadPool.QueueUserWorkItem(Sub(o) RaiseEvent Disconnected(Me, EventArgs.Empty))
        End Sub

        Public Sub Disconnect()
            Dim clients As SftpClient()
            SyncLock _clients
                _state = SSHConnectionManager.States.Closed
                _firstClient = Nothing
                clients = _clients.ToArray()
                _clients.Clear()
            End SyncLock
            For Each item In clients
                Try
                    item.Dispose()
                Catch
                End Try
            Next
        End Sub
    End Class

End Namespace
