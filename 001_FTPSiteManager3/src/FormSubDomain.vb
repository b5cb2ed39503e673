Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Public Class FormSubDomain

    Private Sub linklabelMoreInfo_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linklabelMoreInfo.LinkClicked
        Dim language As String = "en"
        ' Only French gets its own page; every other UI language falls back to English.
        Select Case System.Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName
            Case "fr"
                language = "fr"
            Case Else
                language = "en"
        End Select
        LMFTPUtilWRP.CLMSystem.OpenURL("http://www.hostingvendor.example/sites/" & language)
    End Sub


    ''' <summary>
    ''' Set only when the code lookup returns exactly one server, so a caller should read it only
    ''' after the dialog closes with OK.
    ''' </summary>
    Public m_server As DALSATIXHostingServer = Nothing

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub butRequestCode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butRequestCode.Click

        Dim language As String = "en"
        Select Case System.Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName
            Case "fr"
                language = "fr"
            Case "es"
                language = "es"
            Case "nl"
                language = "nl"
            Case "de"
                language = "de"
            Case Else
                language = "en"
        End Select

        ' User fields are percent-escaped so an '&' or '=' typed into a box cannot split the body
        ' into extra fields; language needs no escaping because it comes from the fixed list
        ' above.
        Dim sPostData As String = "info[firstname]=" & Uri.EscapeDataString(txtFirstName.Text)
        sPostData = sPostData + "&info[lastname]=" & Uri.EscapeDataString(txtLastName.Text)
        sPostData = sPostData + "&info[email]=" & Uri.EscapeDataString(txtEmail.Text)
        sPostData = sPostData + "&info[language]=" & language
        sPostData = sPostData + "&info[subdomain]=" & Uri.EscapeDataString(txtSubDomain.Text)
        sPostData = sPostData + "&info[batch]=241"

        ' The TrialRequestServer app setting overrides the base address; when the key is absent
        ' AppSettings returns Nothing and If falls back to the built-in address.
        Dim url As String = If(System.Configuration.ConfigurationManager.AppSettings("TrialRequestServer"), "http://bridge.hostingvendor.example") & "/bridge/wcdemo/requesthostingtrial/" & language
        Dim request As WebRequest = WebRequest.Create(url)

        '' passes the request through
        request.Method = "POST"

        '' constructs data to transfer
        Dim data As Byte() = Encoding.UTF8.GetBytes(sPostData)

        request.ContentType = "application/x-www-form-urlencoded"
        ' The length is the UTF-8 byte count rather than the string length, so a name with
        ' accented letters adds more than one byte per such letter.
        request.ContentLength = data.Length

        Dim datastream As Stream = request.GetRequestStream()
        datastream.Write(data, 0, data.Length)
        datastream.Close()

        '' gets the response
        Dim response As WebResponse = request.GetResponse()
        datastream = response.GetResponseStream()
        Dim reader As New StreamReader(datastream)
        Dim responseFromServer As String
        Try
            responseFromServer = reader.ReadToEnd()
        Finally
            reader.Close()
            datastream.Close()
            response.Close()
        End Try

        Dim regR As New Regex("\\[uU]([0-9A-Fa-f]{4})")

        responseFromServer = regR.Replace(responseFromServer, Function(match) ChrW(Int32.Parse(match.Value.Substring(2), NumberStyles.HexNumber)).ToString())

        Dim anArray As StringArray = New StringArray(responseFromServer)

        Dim i As Integer
        i = anArray.LocateTag("success")
        If (i = -1) Then
            MsgBox(ResMan.GetString("RES_DOMAIN_ERROR_UNSPECIFIED"), MsgBoxStyle.Exclamation)
        ElseIf (anArray(i).ToString().Contains("true")) Then
            MsgBox(ResMan.GetString("RES_DOMAIN_SUCCESS"), MsgBoxStyle.Information)
        Else
            i = anArray.LocateTag("message")
            ' A reply with no message shows the error without one.
            Dim error_msg As String = If(i = -1, "", anArray(i))
            ' Strips the key prefix and surrounding quotes so only the message text is shown.
            error_msg = error_msg.Replace("""message"": ", "")
            error_msg = error_msg.Trim(""""c)
            MsgBox(ResMan.GetString("RES_DOMAIN_ERROR") & vbCrLf & vbCrLf & error_msg, MsgBoxStyle.Exclamation)
        End If

    End Sub

    Private Sub ButOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOK.Click
        If txtCode.Text = "" Then
            MsgBox(ResMan.GetString("RES_MUSTENTERCODE"), MsgBoxStyle.Exclamation, ResMan.GetString("RES_ERROR"))
            ' Resetting DialogResult to None keeps the modal dialog open so the user can enter a
            ' code.
            DialogResult = System.Windows.Forms.DialogResult.None
            Exit Sub
        End If

        Dim hostings As New DALSATIXHosting("", "")
        hostings.FetchDemoHosting(txtCode.Text)

        ' Zero servers and several servers both count as failure, and the hosting object's last
        ' error is shown instead.
        If hostings.m_servers.Count = 1 Then
            m_server = hostings.m_servers.Item(0)
            DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            MsgBox(hostings.m_lastError, MsgBoxStyle.Exclamation, ResMan.GetString("RES_ERROR"))
            DialogResult = System.Windows.Forms.DialogResult.None
        End If
    End Sub

End Class
