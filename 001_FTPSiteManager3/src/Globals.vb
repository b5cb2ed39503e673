' Shared state and helpers for the program: the parsed preferences, the sorted list of saved
' connections, one crypto object, and small formatting and validation functions. Each connection
' lives in the per-user registry under its own ConnectionN subkey, alongside a count value.
' LoadConnections fills g_connections from these keys, running the import from the older settings
' area only once. SaveConnections rebuilds the whole subtree from g_connections. Passwords pass
' through g_crypto in both directions with matching key strings, so the two routines must stay in
' step on value names, formats and keys.
Imports Microsoft.Win32
Imports System.IO


Public Module Globals
    ''' <summary>
    ''' 24-hour, zero-padded layout, so text timestamps sort in date order.
    ''' </summary>
    Public Const DATE_FORMAT As String = "yyyy-MM-dd HH:mm:ss"

    Public Enum DirEntryType
        DET_FILE = 0
        DET_DIRECTORY
        ''' <summary>
        ''' The numbering jumps here: no member has the value 2, and the members that follow are 4
        ''' through 7.
        ''' </summary>
        DET_DESKTOP = 3
        DET_MY_COMPUTER
        DET_MY_DOCUMENTS
        DET_DRIVE
        DET_SYMBOLIC_LINK
    End Enum

    Public Structure DirEntry
        Dim filename As String
        Dim fullpath As String
        Dim sDate As String
        Dim lSize As Long
        Dim dType As DirEntryType
    End Structure

    Public g_ftpConfig As FtpConfig
    ''' <summary>
    ''' Milliseconds since system start, as a signed Integer that wraps to negative after about 24.9
    ''' days, so elapsed time must be found by subtraction, not by comparing values.
    ''' </summary>
    Public Function GetTickCount() As Integer
        Return Environment.TickCount
    End Function
    Public g_connections As New Collection
    ''' <summary>
    ''' One instance is shared by the config and connection code. Each call passes its own key
    ''' string, so Encrypt and Decrypt must be given the same one.
    ''' </summary>
    Public g_crypto As New Crypto(Crypto.Providers.DES)
    Public ResMan As System.Resources.ResourceManager
    Public g_ftpOperationInProgress As Long = 0
    Sub Main(ByVal params() As String)
        System.Windows.Forms.Application.Run(New FormMain())
        g_ftpConfig.nbTransferString = "1"
    End Sub

    ''' <summary>
    ''' Copies connections from the older settings area into the registry tree, appending them after
    ''' the entries already there. With 3 existing and 2 legacy entries, the new keys are
    ''' Connection4 and Connection5, and count becomes 5. Fields the older format lacks get fixed
    ''' values, such as a placeholder creation date that LoadConnections treats as unset.
    ''' </summary>
    Private Sub ConvertLegacyConnections()
        Dim nbNewCon As Integer = CInt(GetSetting("DALSATIX FTP Site Manager", "Connections", "count", "-1"))

        ' If there are no connections to be converted (whether the setting is not present or 0), we stop here.
        If nbNewCon = -1 OrElse nbNewCon = 0 Then Exit Sub

        ' New registry key openings for new config
        Dim oGalleToKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\DALSATIX\GALLETO")
        Dim nbOldCon As Integer = CInt(oGalleToKey.GetValue("count", 0))

        ' Iterate on all connections and convert them.
        For i As Integer = 1 To nbNewCon
            Dim currentHost As RegistryKey = oGalleToKey.CreateSubKey("Connection" & CStr(i + nbOldCon))
            currentHost.SetValue("creationDate", "0001-01-01")
            currentHost.SetValue("defaultFolder", "public_html")

            Dim baseDisplayName As String = GetSetting("DALSATIX FTP Site Manager", "Connections\Connection" & CStr(i), "EntryName", "")
            Dim displayName As String = baseDisplayName
            ' Tries the suffixes (2), (3) and so on until no existing displayName matches. If
            ' "Site" and "Site (2)" are both taken, the result is "Site (3)". Only entries present
            ' before this import are checked.
            For k As Integer = 2 To Int32.MaxValue
                ' Make the display name unique among the connections already stored.
                Dim bHasConnection As Boolean = False
                For j As Integer = 1 To nbOldCon
                    Using oldHost As RegistryKey = oGalleToKey.OpenSubKey("Connection" & CStr(j))
                        If displayName = oldHost.GetValue("displayName") Then
                            bHasConnection = True
                            displayName = baseDisplayName & " (" & CStr(k) & ")"
                            Exit For
                        End If
                    End Using
                Next j
                If Not bHasConnection Then
                    Exit For
                End If
            Next k
            currentHost.SetValue("displayName", displayName)

            ' don't edit anything here, as it was not present on legacy servers
            currentHost.SetValue("domain", "")

            Dim remoteDir As String = GetSetting("DALSATIX FTP Site Manager", "Connections\Connection" & CStr(i), "RemoteDir", "")
            currentHost.SetValue("folder", remoteDir)

            currentHost.SetValue("host", GetSetting("DALSATIX FTP Site Manager", "Connections\Connection" & CStr(i), "HostName", ""))

            ' Decrypt the old password and encrypt it again with the new key.
            currentHost.SetValue("password", g_crypto.Encrypt(g_crypto.Decrypt(GetSetting("DALSATIX FTP Site Manager", "Connections\Connection" & CStr(i), "Password", ""),
                                       "DalsaTix.GalleTo.Globals"), "Password"))

            ' A legacy entry with no Port, PassiveMode or UseFirewall gets the defaults LoadConnections
            ' uses for a missing value: port 21, passive mode and firewall on.
            currentHost.SetValue("port", CInt(GetSetting("DALSATIX FTP Site Manager", "Connections\Connection" & CStr(i), "Port", "21")))
            currentHost.SetValue("type", CInt(ConnectionType.CUSTOM))
            currentHost.SetValue("username", GetSetting("DALSATIX FTP Site Manager", "Connections\Connection" & CStr(i), "Username", ""))

            currentHost.SetValue("localDir", GetSetting("DALSATIX FTP Site Manager", "Connections\Connection" & CStr(i), "LocalDir", ""))
            currentHost.SetValue("passiveMode", CInt(GetSetting("DALSATIX FTP Site Manager", "Connections\Connection" & CStr(i), "PassiveMode", "1")))
            currentHost.SetValue("startPage", GetSetting("DALSATIX FTP Site Manager", "Connections\Connection" & CStr(i), "StartPage", ""))
            currentHost.SetValue("useFirewall", CInt(GetSetting("DALSATIX FTP Site Manager", "Connections\Connection" & CStr(i), "UseFirewall", "1")))
            currentHost.Close()
        Next i

        ' Written last, so the count grows only after every new subkey has been filled in.
        oGalleToKey.SetValue("count", nbNewCon + nbOldCon)
    End Sub

    ''' <summary>
    ''' Reads count ConnectionN keys and inserts each host into g_connections sorted by uppercase
    ''' display name, so the list is alphabetical whatever order the registry holds. Missing values
    ''' fall back to defaults: port 21, remote folder "/", and firewall and passive mode on.
    ''' </summary>
    Public Sub LoadConnections()
        Dim galleToKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\DALSATIX\GALLETO")

        ' Retrieving connections is accompanied by an attempt of import of the legacy connections.
        If Not CBool(galleToKey.GetValue("scannedFTP1Connections", False)) Then
            ConvertLegacyConnections()
            galleToKey.SetValue("scannedFTP1Connections", True)
        End If

        Dim nbCon As Integer = CInt(galleToKey.GetValue("count", 0))

        For i As Integer = 1 To nbCon
            Dim newHost As New DALSATIXHostingServer
            Dim currentKey As RegistryKey = galleToKey.OpenSubKey("Connection" & CStr(i))

            newHost.displayName = CStr(currentKey.GetValue("displayName", "Connection" & CStr(i)))
            newHost.host = CStr(currentKey.GetValue("host", ""))
            newHost.port = CInt(currentKey.GetValue("port", 21))
            newHost.username = CStr(currentKey.GetValue("username", ""))
            newHost.password = g_crypto.Decrypt(CStr(currentKey.GetValue("password", "")), "Password")
            newHost.remoteDir = FixRemoteDir(CStr(currentKey.GetValue("folder", "/")))
            newHost.localDir = CStr(currentKey.GetValue("localDir", ""))
            newHost.useFirewall = CShort(currentKey.GetValue("useFirewall", 1))
            newHost.passiveMode = CShort(currentKey.GetValue("passiveMode", 1))
            newHost.startPage = CStr(currentKey.GetValue("startPage", ""))

            ' Convert the creation date to the DateTime type.
            Dim dateParts() As String = CStr(currentKey.GetValue("creationDate", "0001-01-01")).Split("-"c)
            ' A year of "0001" is the unset marker written by the legacy import and by
            ' SaveConnections for a default Date. That value, or anything not in three
            ' dash-separated parts, leaves creationDate at its default.
            If dateParts.Length = 3 AndAlso dateParts(0) <> "0001" Then
                newHost.creationDate = New Date(CInt(dateParts(0)), CInt(dateParts(1)), CInt(dateParts(2)))
            End If
            newHost.defaultFolder = CStr(currentKey.GetValue("defaultFolder", "public_html"))
            newHost.domain = CStr(currentKey.GetValue("domain", ""))
            ' The type may be stored as a number or as the enum member's name; GetValue handles
            ' both.
            newHost.type = GetValue(currentKey, "type", ConnectionType.CUSTOM)
            ' An entry with no stored authType gets SFTP when its port is 22, and NONE (plain FTP)
            ' otherwise.
            newHost.authType = GetValue(currentKey, "authType", If(newHost.port = 22, AuthenticationType.SFTP, AuthenticationType.NONE))
            currentKey.Close()

            Dim insertPos As Integer
            ' A linear search for the first entry whose name sorts after the new one. With "Alpha"
            ' and "Gamma" present, "beta" stops at 2 and goes between them.
            For insertPos = 1 To g_connections.Count
                ' Use uppercase to compare names.
                If UCase(DirectCast(g_connections.Item(insertPos), DALSATIXHostingServer).displayName) > UCase(newHost.displayName) Then Exit For
            Next insertPos
            ' Only appended entries get their display name as the Collection key; inserted ones
            ' have none.
            If insertPos > g_connections.Count Then
                g_connections.Add(newHost, newHost.displayName)
            Else
                g_connections.Add(newHost, Before:=insertPos)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Normalizes a remote path to forward slashes, a leading slash and no trailing slash.
    ''' "public_html\" gives "/public_html", and both "/" and "" give "/".
    ''' </summary>
    Public Function FixRemoteDir(ByVal dir As String) As String
        dir = dir.Replace("\", "/").TrimEnd("/"c)
        If dir.Length = 0 OrElse dir(0) <> "/" Then
            FixRemoteDir = "/" & dir
        Else
            FixRemoteDir = dir
        End If
    End Function

    ''' <summary>
    ''' Rewrites the whole GALLETO tree from g_connections, so ConnectionN keys left over from a
    ''' longer list are removed.
    ''' </summary>
    Public Sub SaveConnections()
        Dim oldReg As Boolean

        Dim ftp1Key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\DALSATIX\GALLETO")
        ' The import flag lives inside the tree about to be deleted, so its value is captured here
        ' and written back at the end.
        oldReg = CBool(ftp1Key.GetValue("scannedFTP1Connections", False))
        ftp1Key.SetValue("scannedFTP1Connections", True)

        Dim soft As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\DALSATIX")
        ' Passing False means no exception is raised if the subtree does not exist yet.
        soft.DeleteSubKeyTree("GALLETO", False)

        Dim galleToKey As RegistryKey = soft.CreateSubKey("GALLETO")

        galleToKey.SetValue("count", g_connections.Count)
        For i As Integer = 1 To g_connections.Count
            Dim currentServer As DALSATIXHostingServer = DirectCast(g_connections.Item(i), DALSATIXHostingServer)
            Dim currentHost As RegistryKey = galleToKey.CreateSubKey("Connection" & CStr(i))

            ' A fixed yyyy-MM-dd layout lets LoadConnections split on dashes; an unset Date writes
            ' "0001-01-01", which it treats as no date.
            currentHost.SetValue("creationDate", currentServer.creationDate.ToString("yyyy-MM-dd"))
            currentHost.SetValue("defaultFolder", currentServer.defaultFolder)
            currentHost.SetValue("displayName", currentServer.displayName)
            currentHost.SetValue("domain", currentServer.domain)
            currentHost.SetValue("folder", currentServer.remoteDir)
            currentHost.SetValue("host", currentServer.host)
            currentHost.SetValue("localDir", currentServer.localDir)
            currentHost.SetValue("passiveMode", currentServer.passiveMode)

            ' Uses the same key string that LoadConnections decrypts with.
            currentHost.SetValue("password", g_crypto.Encrypt(currentServer.password, "Password"))

            currentHost.SetValue("port", currentServer.port)
            currentHost.SetValue("startPage", currentServer.startPage)
            currentHost.SetValue("type", currentServer.type)
            currentHost.SetValue("authType", currentServer.authType)
            currentHost.SetValue("useFirewall", currentServer.useFirewall)
            currentHost.SetValue("username", currentServer.username)
        Next i

        Dim oFtpKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\DALSATIX\GALLETO")
        oFtpKey.SetValue("scannedFTP1Connections", oldReg)
    End Sub

    ''' <summary>
    ''' Adds thousands separators via the "Standard" format, then drops the last three characters:
    ''' the decimal separator and two decimals. Under en-US settings, 1234567 becomes "1,234,567.00"
    ''' and then "1,234,567".
    ''' </summary>
    Public Function FormatBigNum(ByVal num As Long) As String
        FormatBigNum = Format(num, "Standard")
        FormatBigNum = Mid(FormatBigNum, 1, Len(FormatBigNum) - 3)
    End Function

    ''' <summary>
    ''' Accepts text that converts to an integer from 1 to 65535 inclusive. Non-numeric text raises
    ''' an exception that is caught and rejected. CInt rounds fractional text rather than refusing
    ''' it.
    ''' </summary>
    Public Function ValidatePort(ByVal port As String) As Boolean
        Dim i As Integer
        Try
            i = CInt(port)
        Catch
            ValidatePort = False
            Exit Function
        End Try
        If i < 1 Or i > 65535 Then
            ValidatePort = False
        Else
            ValidatePort = True
        End If
    End Function

    ''' <summary>
    ''' Returns ASCII when the name ends in a dot plus any configured text extension, e.g.
    ''' "index.html" matches ".html"; otherwise returns the configured default mode. Extensions are
    ''' tried in list order, and the first match wins. Any exception during the scan ends it, and
    ''' the default is used.
    ''' </summary>
    Public Function GetRepresentationType(ByVal filename As String) As RepresentationType
        Dim i As Integer

        Try
            For i = 1 To g_ftpConfig.colTextExt.Count
                Dim tmpStr As String = "." + g_ftpConfig.colTextExt.Item(i)
                ' Right gives the whole name when it is shorter than the suffix, so no match.
                If Right(filename, Len(tmpStr)) = tmpStr Then
                    GetRepresentationType = RepresentationType.ASCII
                    Exit Function
                End If
            Next i
        Catch

        End Try

        GetRepresentationType = g_ftpConfig.defTransferMode
    End Function

    ''' <summary>
    ''' Copies the selected indices into a new Collection indexed from 1, so the result stays fixed
    ''' even if the selection later changes.
    ''' </summary>
    Public Function CopySelectedIndexCollection(ByVal col As System.Windows.Forms.ListView.SelectedIndexCollection) As Collection
        Dim i As Integer
        Dim newCol As New Collection

        For i = 0 To col.Count - 1
            newCol.Add(col(i))
        Next i

        CopySelectedIndexCollection = newCol
    End Function

    Public Sub WriteInitLogMessage(ByVal msg As String, ByVal reset As Boolean)
    End Sub

    ''' <summary>
    ''' Reads an enum-typed registry value, falling back to defaultValue when the value is absent,
    ''' empty or unparsable. A string value is parsed by member name or numeric text, and any other
    ''' kind, such as a DWORD, is converted directly. GetValueKind raises IOException when the named
    ''' value does not exist, which the Catch turns into the default.
    ''' </summary>
    Private Function GetValue(Of TEnum As Structure)(ByVal sKey As RegistryKey, ByVal name As String, ByVal defaultValue As TEnum) As TEnum
        ' A Structure constraint cannot require an enum, so that requirement is checked at run
        ' time.
        If Not GetType(TEnum).IsEnum Then
            Throw New ArgumentException("TEnum must be an Enum type.")
        End If

        Try
            If sKey.GetValueKind(name) = RegistryValueKind.String Then
                Dim strValue As String = CStr(sKey.GetValue(name, ""))
                If String.IsNullOrEmpty(strValue) Then
                    Return defaultValue
                End If
                Dim parsedValue As TEnum = defaultValue
                If [Enum].TryParse(Of TEnum)(strValue, parsedValue) Then
                    Return parsedValue
                End If
                Return defaultValue
            End If
            Return CType(sKey.GetValue(name, defaultValue), TEnum)
        Catch ex As IOException
            Return defaultValue
        End Try
    End Function

End Module
