' Plain data holder for an HTTP proxy's host name, port, user name and password.
Imports XceedFTP = Xceed.Ftp

Public Class HttpProxyInfo
    Public Property HostName As String
    Public Property Port As Integer
    Public Property UserName As String
    Public Property Password As String
End Class
