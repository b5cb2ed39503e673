' Stand-in for the vendor's web services that FTPSiteManager3 calls (their base addresses are settings in the
' program's App.config). One HttpListener on 127.0.0.1:8089 answers the program's paths:
'   A  GET  /secure/clientlookup.asp?Serial=..&email=..                  registration lookup: always refuses
'   B  GET  /vendor/bridge/wc/getAccountWebsites/<lang>/<serial>/<key>   the websites of an account
'   C  POST /bridge/wcdemo/requesthostingtrial/<lang>                    trial hosting request: checks the fields
'   D  GET  /vendor/bridge/wcdemo/activatehostingtrial/<lang>/<code>     trial hosting activation
' B and D know no account and no code until a test puts one in through the test-only paths (form fields):
'   POST /test/account/<serial>/<key>   adds the account; with a "domain" field also one site of it
'   POST /test/trial/<code>             adds the code with the one site the fields describe
' A site's fields (domain, username, password, host, folder, created_date, subdomain...) are given back as posted.
' B, C and D reply in pretty-printed JSON, one key per line, as the program's StringArray reader needs.
Imports System.Collections.Specialized
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Module VendorServices
    Private ReadOnly m_accounts As New Dictionary(Of String, List(Of NameValueCollection))
    Private ReadOnly m_trials As New Dictionary(Of String, NameValueCollection)

    Sub Main(args As String())
        Dim prefix As String = If(args.Length > 0, args(0), "http://127.0.0.1:8089/")
        Dim listener As New HttpListener
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine("vendor services stand-in on " & prefix)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                Dim status As Integer = 200
                Dim body As String = Answer(ctx.Request, status)
                Dim data As Byte() = Encoding.UTF8.GetBytes(body)
                ctx.Response.StatusCode = status
                ctx.Response.ContentType = "text/plain; charset=utf-8"
                ctx.Response.ContentLength64 = data.Length
                ctx.Response.OutputStream.Write(data, 0, data.Length)
            Catch ex As Exception
                Console.Error.WriteLine(ex)
                ctx.Response.StatusCode = 500
            Finally
                ctx.Response.Close()
            End Try
        Loop
    End Sub

    Private Function Answer(req As HttpListenerRequest, ByRef status As Integer) As String
        Dim p As String() = req.Url.AbsolutePath.Trim("/"c).Split("/"c).Select(Function(s) Uri.UnescapeDataString(s)).ToArray()
        Dim route As String = req.HttpMethod & " " & String.Join("/", p.Take(Math.Min(p.Length, 4)))
        Console.WriteLine(req.HttpMethod & " " & req.Url.PathAndQuery)

        If route = "GET secure/clientlookup.asp" Then
            ' The reply the program reads as "serial/e-mail not found".
            Return "Serial=" & req.QueryString("Serial") & "<BR>email=" & req.QueryString("email") & "<BR>NULL"
        ElseIf route = "GET vendor/bridge/wc/getAccountWebsites" AndAlso p.Length = 7 Then
            Dim sites As List(Of NameValueCollection) = Nothing
            SyncLock m_accounts
                If Not m_accounts.TryGetValue(p(5) & "/" & p(6), sites) Then Return Json(False, "Unknown account or activation key.", Nothing)
                Return Json(True, Nothing, sites)
            End SyncLock
        ElseIf route.StartsWith("POST bridge/wcdemo/requesthostingtrial/") AndAlso p.Length = 4 Then
            Dim info As NameValueCollection = ReadForm(req)
            Dim missing As String = {"firstname", "lastname", "email", "language", "subdomain", "batch"}.FirstOrDefault(Function(f) String.IsNullOrWhiteSpace(info("info[" & f & "]")))
            If missing IsNot Nothing Then Return Json(False, "The field " & missing & " is required.", Nothing)
            If Not Regex.IsMatch(info("info[email]"), "^[^@\s]+@[^@\s]+\.[^@\s]+$") Then Return Json(False, "The e-mail address is not valid.", Nothing)
            If Not Regex.IsMatch(info("info[subdomain]"), "^[A-Za-z0-9]([A-Za-z0-9-]{0,61}[A-Za-z0-9])?$") Then Return Json(False, "The subdomain may hold only letters, digits and inner hyphens.", Nothing)
            If Not {"en", "fr", "es", "nl", "de"}.Contains(info("info[language]")) Then Return Json(False, "The language is not supported.", Nothing)
            Return Json(True, "The trial code was sent to " & info("info[email]") & ".", Nothing)
        ElseIf route = "GET vendor/bridge/wcdemo/activatehostingtrial" AndAlso p.Length = 6 Then
            Dim site As NameValueCollection = Nothing
            SyncLock m_trials
                If Not m_trials.TryGetValue(p(5).ToLower(), site) Then Return Json(False, "Unknown or expired trial code.", Nothing)
            End SyncLock
            Return Json(True, Nothing, {site})
        ElseIf route.StartsWith("POST test/account/") AndAlso p.Length = 4 Then
            Dim site As NameValueCollection = ReadForm(req)
            SyncLock m_accounts
                If Not m_accounts.ContainsKey(p(2) & "/" & p(3)) Then m_accounts.Add(p(2) & "/" & p(3), New List(Of NameValueCollection))
                If site("domain") IsNot Nothing Then m_accounts(p(2) & "/" & p(3)).Add(site)
            End SyncLock
            Return "added"
        ElseIf route.StartsWith("POST test/trial/") AndAlso p.Length = 3 Then
            SyncLock m_trials
                m_trials(p(2).ToLower()) = ReadForm(req)
            End SyncLock
            Return "added"
        End If
        status = 404
        Return "not found"
    End Function

    Private Function ReadForm(req As HttpListenerRequest) As NameValueCollection
        Dim form As New NameValueCollection
        Using reader As New IO.StreamReader(req.InputStream, Encoding.UTF8)
            For Each pair As String In reader.ReadToEnd().Split("&"c)
                If pair = "" Then Continue For
                Dim kv As String() = pair.Split({"="c}, 2)
                form.Add(Uri.UnescapeDataString(kv(0).Replace("+", " ")), If(kv.Length > 1, Uri.UnescapeDataString(kv(1).Replace("+", " ")), ""))
            Next
        End Using
        Return form
    End Function

    ' "success" comes first and, on a failure, "message" right after it: the program reads the line after
    ' "success" as the message. Each site is an object keyed by its domain, its fields one per line.
    Private Function Json(success As Boolean, message As String, sites As IEnumerable(Of NameValueCollection)) As String
        Dim sb As New StringBuilder("{" & vbLf & "    ""success"": " & If(success, "true", "false"))
        If message IsNot Nothing Then sb.Append("," & vbLf & "    ""message"": " & Quote(message))
        For Each site As NameValueCollection In If(sites, {})
            sb.Append("," & vbLf & "    " & Quote(site("domain")) & ": {")
            Dim keys As String() = site.AllKeys.Where(Function(k) k <> "domain").ToArray()
            For i As Integer = 0 To keys.Length - 1
                sb.Append(vbLf & "        " & Quote(keys(i)) & ": " & Quote(site(keys(i))) & If(i < keys.Length - 1, ",", ""))
            Next
            sb.Append(vbLf & "    }")
        Next
        Return sb.Append(vbLf & "}" & vbLf).ToString()
    End Function

    Private Function Quote(value As String) As String
        Dim sb As New StringBuilder("""")
        For Each c As Char In If(value, "")
            If c < " "c OrElse AscW(c) > 126 OrElse c = """"c OrElse c = "\"c Then
                sb.Append("\u" & AscW(c).ToString("x4"))
            Else
                sb.Append(c)
            End If
        Next
        Return sb.Append("""").ToString()
    End Function
End Module
