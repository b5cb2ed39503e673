''' <summary>
''' Holds the settings of one hosting connection as public fields, which the constructor fills with
''' defaults: port 21, remoteDir "/", defaultFolder public_html, passive mode and firewall flags 1,
''' type CUSTOM, and empty strings elsewhere. DeepCopy copies every field except
''' isLinkedToWcProject. It rebuilds creationDate from its year, month and day, so any time of day
''' is dropped. ToString returns displayName, so lists and combo boxes show that text.
''' </summary>
Public Class DALSATIXHostingServer
    Public displayName As String
    Public domain As String
    Public host As String
    Public port As Integer
    Public authType As AuthenticationType
    Public username As String
    Public password As String
    Public defaultFolder As String
    Public remoteDir As String
    Public localDir As String
    Public type As ConnectionType
    Public useFirewall As Short
    Public passiveMode As Short
    Public startPage As String
    Public isLinkedToWcProject As Boolean

    Public creationDate As New DateTime(1, 1, 1)

    Public Sub New()
        displayName = ""
        host = ""
        port = 21
        username = ""
        password = ""

        remoteDir = "/"
        localDir = ""

        useFirewall = 1

        passiveMode = 1
        startPage = ""

        defaultFolder = "public_html"
        domain = ""

        type = ConnectionType.CUSTOM
        isLinkedToWcProject = False
    End Sub

    Public Sub DeepCopy(conn As DALSATIXHostingServer)
        displayName = conn.displayName
        host = conn.host
        port = conn.port
        authType = conn.authType
        username = conn.username
        password = conn.password
        remoteDir = conn.remoteDir
        localDir = conn.localDir
        useFirewall = conn.useFirewall
        passiveMode = conn.passiveMode
        startPage = conn.startPage
        creationDate = New DateTime(conn.creationDate.Year, conn.creationDate.Month, conn.creationDate.Day)
        defaultFolder = conn.defaultFolder
        domain = conn.domain
        type = conn.type
    End Sub

    Public Overrides Function ToString() As String
        Return displayName
    End Function
End Class
