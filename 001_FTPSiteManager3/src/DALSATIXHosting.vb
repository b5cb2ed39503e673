Imports System.Net
''' <summary>
''' Fetches account websites or a trial hosting from the web service and keeps the results in
''' m_servers. When the service reports failure, m_lastError holds its message, and when it cannot be
''' reached, the WebException text.
''' </summary>
Public Class DALSATIXHosting

    ''' <summary>
    ''' Reset to an empty string at the start of each fetch, so after a call it holds only that
    ''' call's error.
    ''' </summary>
    Public m_lastError As String = ""
    ''' <summary>
    ''' Shared by both fetch methods and not cleared by them. Entries are matched by domain and
    ''' type, so a web-solution entry and a trial entry for the same domain live side by side.
    ''' </summary>
    Public m_servers As New ArrayList
    ''' <summary>
    ''' m_serial and m_key are put as they are into the last two path segments of the
    ''' account-websites URL.
    ''' </summary>
    Dim m_serial As String
    Dim m_key As String

    Public Sub New(serial As String, key As String)
        m_serial = serial
        m_key = key
    End Sub


    ''' <summary>
    ''' Loads the web-solution servers
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadAllServers()
        ' A new list replaces the old one, so earlier entries, trial ones included, are dropped
        ' before the web-solution fetch refills it.
        m_servers = New ArrayList
        FetchWebSolutions()
    End Sub

    Public Sub FetchWebSolutions()
        ' The wait form is shown before the blocking request, and DoEvents lets it paint, because
        ' the UI thread stays busy until the response arrives or the timeout expires.
        Dim prg As FormWait = New FormWait
        prg.Show()
        Application.DoEvents()

        Try
            m_lastError = ""
            Dim lang = "en"

            ' Create a request for the URL. 		
            Dim request As WebRequest
            ' Only the five listed languages get their own segment; any other culture, such as
            ' "it", falls back to "en".
            Select Case Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName
                Case "fr"
                    lang = "fr"
                Case "es"
                    lang = "es"
                Case "nl"
                    lang = "nl"
                Case "de"
                    lang = "de"
                Case Else
                    lang = "en"
            End Select

            ' When the AccountWebsitesServer setting is absent, AppSettings returns Nothing and
            ' the If operator supplies the built-in base. The path then ends with the language,
            ' serial and key segments in that order.
            request = WebRequest.Create(If(System.Configuration.ConfigurationManager.AppSettings("AccountWebsitesServer"), "https://bridge.hosting-vendor.example") + "/vendor/bridge/wc/getAccountWebsites/" + lang + "/" + m_serial + "/" + m_key)
            ' GetResponse gives up after 10000 ms with a WebException, whose message ends up in
            ' m_lastError.
            request.Timeout = 10000

            ' Get the response.
            Try
                Dim response As WebResponse = request.GetResponse()
                Dim dataStream As System.IO.Stream = response.GetResponseStream()
                ' Open the stream using a StreamReader for easy access.
                Dim reader As New System.IO.StreamReader(dataStream)
                ' Read the content.
                Dim responseFromServer As String
                ' The response and reader are closed in Finally, so the connection is released
                ' even if reading fails; parsing below works only on the string already read.
                Try
                    responseFromServer = reader.ReadToEnd()
                Finally
                    response.Close()
                    reader.Close()
                End Try

                Dim replaceRegex As Text.RegularExpressions.Regex
                replaceRegex = New System.Text.RegularExpressions.Regex("\\[uU]([0-9A-Fa-f]{4})")

                responseFromServer = replaceRegex.Replace(responseFromServer, Function(match) ChrW(Integer.Parse(match.Value.Substring(2), System.Globalization.NumberStyles.HexNumber)).ToString())

                Dim sa As New StringArray(responseFromServer)
                Dim tagNameStart As Integer = sa.LocateTag("success")
                ' Any flag value that does not contain "true" takes the error branch.
                If CStr(sa.Item(tagNameStart)).Contains("true") Then
                    Dim newservers As ArrayList = ParseJSON(sa, ConnectionType.WEBSOLUTION)
                    For Each server As DALSATIXHostingServer In newservers
                        Dim found As Boolean = False
                        For Each srv As DALSATIXHostingServer In m_servers
                            ' And evaluates both sides, and the loop does not stop at a hit, so
                            ' every existing web-solution entry with that domain is updated.
                            If server.domain = srv.domain And srv.type = ConnectionType.WEBSOLUTION Then
                                found = True
                                ' The existing entry keeps its displayName, remoteDir and
                                ' localDir, but port and defaultFolder are overwritten with the
                                ' new object's constructor values of 21 and public_html.
                                srv.host = server.host
                                srv.port = server.port
                                srv.username = server.username
                                srv.password = server.password
                                srv.defaultFolder = server.defaultFolder
                                srv.creationDate = server.creationDate
                            End If
                        Next
                        If Not found Then
                            m_servers.Add(server)
                        End If
                    Next
                    'if there are any websolutions that has been added, update the server list.
                Else
                    ' Expects the message in the item right after the success tag: "message":
                    ' "Invalid key" becomes Invalid key once the prefix is removed and the quotes
                    ' are trimmed.
                    Dim str As String = CStr(sa.Item(tagNameStart + 1))
                    str = str.Replace("""message"": ", "")
                    str = str.Trim(""""c)
                    m_lastError = str
                End If
            Catch ex As WebException
                ' Return still runs the outer Finally, so the wait form is hidden. Other
                ' exceptions, such as a date parse failure, also hide the form and then propagate
                ' to the caller.
                m_lastError = ex.Message
                Return
            End Try
        Finally
            prg.Hide()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as FetchWebSolutions, but it tags entries TRIAL and merges into m_servers without
    ''' clearing it first.
    ''' </summary>
    Public Sub FetchDemoHosting(code As String)
        Dim prg As FormWait = New FormWait
        prg.Show()
        Application.DoEvents()

        Try
            m_lastError = ""
            Dim lang = "en"

            ' Create a request for the URL. 		
            Dim request As WebRequest
            Select Case Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName
                Case "fr"
                    lang = "fr"
                Case "es"
                    lang = "es"
                Case "nl"
                    lang = "nl"
                Case "de"
                    lang = "de"
                Case Else
                    lang = "en"
            End Select

            ' The code is lowercased first, so ABC123 and abc123 send the same request.
            ' TrialActivationServer overrides the base address.
            request = WebRequest.Create(If(System.Configuration.ConfigurationManager.AppSettings("TrialActivationServer"), "https://bridge.hosting-vendor.example") + "/vendor/bridge/wcdemo/activatehostingtrial/" + lang + "/" + code.ToLower)
            request.Timeout = 10000

            ' Get the response.
            Try
                Dim response As WebResponse = request.GetResponse()
                Dim dataStream As System.IO.Stream = response.GetResponseStream()
                ' Open the stream using a StreamReader for easy access.
                Dim reader As New System.IO.StreamReader(dataStream)
                ' Read the content.
                Dim responseFromServer As String
                Try
                    responseFromServer = reader.ReadToEnd()
                Finally
                    response.Close()
                    reader.Close()
                End Try


                Dim replaceRegex As Text.RegularExpressions.Regex
                replaceRegex = New System.Text.RegularExpressions.Regex("\\[uU]([0-9A-Fa-f]{4})")

                responseFromServer = replaceRegex.Replace(responseFromServer, Function(match) ChrW(Integer.Parse(match.Value.Substring(2), System.Globalization.NumberStyles.HexNumber)).ToString())

                Dim sa As New StringArray(responseFromServer)
                Dim tagNameStart As Integer = sa.LocateTag("success")
                If CStr(sa.Item(tagNameStart)).Contains("true") Then
                    Dim newservers As ArrayList = ParseJSON(sa, ConnectionType.TRIAL)
                    For Each server As DALSATIXHostingServer In newservers
                        Dim found As Boolean = False
                        For Each srv As DALSATIXHostingServer In m_servers
                            ' Only TRIAL entries are matched, so a web-solution entry with the
                            ' same domain is left alone and a separate trial entry is added.
                            If server.domain = srv.domain And srv.type = ConnectionType.TRIAL Then
                                found = True
                                srv.host = server.host
                                srv.port = server.port
                                srv.username = server.username
                                srv.password = server.password
                                srv.defaultFolder = server.defaultFolder
                                srv.creationDate = server.creationDate
                            End If
                        Next
                        If Not found Then
                            m_servers.Add(server)
                        End If
                    Next
                    'if there are any websolutions that has been added, update the server list.
                Else
                    Dim str As String = CStr(sa.Item(tagNameStart + 1))
                    str = str.Replace("""message"": ", "")
                    str = str.Trim(""""c)
                    m_lastError = str
                End If
            Catch ex As WebException
                m_lastError = ex.Message
                Return
            End Try
        Finally
            prg.Hide()
        End Try

    End Sub

    ''' <summary>
    ''' Reads the response line by line. A line ending in ": {" opens an entry keyed by its domain,
    ''' except dalsatix.request. The entry ends at the first later line containing "}", so entries
    ''' must be flat. Entries without a username are dropped. Port and defaultFolder are not parsed
    ''' and keep the constructor's 21 and public_html.
    ''' </summary>
    Private Function ParseJSON(ByRef sa As StringArray, contype As ConnectionType) As ArrayList
        Dim newAL As New ArrayList

        Dim index As Integer = 0
        Dim str As String
        For index = 0 To sa.Count() - 1
            str = sa.Item(index)
            If str.EndsWith(": {") And Not str.Contains("dalsatix.request") Then
                ' A key line such as "mysite": { loses quotes, spaces, colons and braces at both
                ' ends, leaving mysite.
                Dim domain As String = str.Trim(""""c, " "c, ":"c, "{"c)
                Dim user As String = ""
                Dim password As String = ""
                Dim server As String = ""
                Dim remotedir As String = ""
                Dim creationdate As DateTime

                For y As Integer = index + 1 To sa.Count() - 1
                    str = sa.Item(y)
                    ' The closing-brace test comes first, so a value line that also contains }
                    ' ends the entry without being parsed.
                    If str.Contains("}") Then
                        ' Moving the outer index here makes the outer loop resume after the
                        ' closing line, so the entry's own lines are not scanned again for keys.
                        index = y
                        If Not user = "" Then
                            Dim server1 As New DALSATIXHostingServer
                            ' If a subdomain line came earlier in the entry, domain is already the
                            ' subdomain plus the suffix, and that is what gets uppercased.
                            server1.displayName = domain.ToUpper
                            server1.domain = domain
                            server1.host = server
                            server1.username = user
                            server1.password = password
                            server1.remoteDir = remotedir
                            server1.type = contype
                            server1.creationDate = creationdate
                            newAL.Add(server1)
                        End If
                        Exit For
                    ElseIf str.Contains("username"": ") Then
                        user = sa.ParseValue(str)
                    ElseIf str.Contains("password"": ") Then
                        password = sa.ParseValue(str)
                    ElseIf str.Contains("host"": ") Or str.Contains("server"": ") Then
                        server = sa.ParseValue(str)
                    ElseIf str.Contains("folder"": ") Or str.Contains("remotefolder"": ") Then
                        remotedir = sa.ParseValue(str)
                        ' Undoes JSON slash escaping: \/www\/ becomes /www/.
                        remotedir = remotedir.Replace("\/", "/")
                    ElseIf str.Contains("created_date"": ") Or str.Contains("createdDate"": ") Then
                        Dim strCDate As String = sa.ParseValue(str)
                        Dim creationdateSpace As Integer = strCDate.IndexOf(" ")
                        If creationdateSpace <> -1 Then
                            strCDate = strCDate.Substring(0, creationdateSpace)
                        End If
                        ' The value is read as day-month-year with hyphens, any time after a space
                        ' already removed. DateTime receives the parts in reverse order, year then
                        ' month then day. Fewer than three parts, or non-numeric parts, throw.
                        Dim strCDateArr As String() = strCDate.Split("-")
                        creationdate = New DateTime(CInt(strCDateArr(2)), CInt(strCDateArr(1)), CInt(strCDateArr(0)))
                    ElseIf str.Contains("subdomain"": ") Then
                        ' Replaces the key-derived domain with the subdomain plus a fixed suffix,
                        ' which changes both the display name and the merge key.
                        domain = sa.ParseValue(str)
                        domain = domain + ".hostedsites.example"
                    End If
                Next
            End If
        Next

        ' An empty list, when no entry has a username, leaves m_servers unchanged in the callers.
        Return newAL
    End Function


End Class
