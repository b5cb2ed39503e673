Option Strict Off
Option Explicit On
Imports System.IO
''' <summary>
''' Activation dialog that checks a serial number and email against a registration server before it
''' closes with OK.
''' </summary>
Public Class FormRegLogin
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' The fields below are shared between ButOK_Click, which resets and polls them, and CallBack,
    ''' which fills them from a thread-pool thread when the response arrives.
    ''' </summary>
    Public myRequest As Net.WebRequest = Nothing
    Public webResp As String = ""
    Public commDone As Boolean = False
    Private m_ResMan As Resources.ResourceManager = New Resources.ResourceManager("FTPSiteManager3.strings", Me.GetType().Assembly)

    Private Function GetTickCount() As Integer
        Return Environment.TickCount
    End Function

Private Sub ButOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOK.Click
    Dim squery As String
    Dim start_tick As Integer

    ' The three boxes are joined with dashes, so "AB", "CD" and "EF" become "AB-CD-EF".
    Dim serial As String = TextSERIALNO1.Text & "-" & TextSERIALNO2.Text & "-" & TextSERIALNO3.Text


    'récupération du numéro de série
    squery = If(System.Configuration.ConfigurationManager.AppSettings("RegistrationServer"), "http://www.vendor.example") & "/secure/clientlookup.asp?"
    squery = squery & "Serial=" & Uri.EscapeDataString(serial) & "&"
    squery = squery & "email=" & Uri.EscapeDataString(TextEmail.Text)
    webResp = ""
    commDone = False
    ' Aborts any request still pending from an earlier click before it is replaced.
    If Not myRequest Is Nothing Then
        myRequest.Abort()
    End If
    myRequest = System.Net.WebRequest.Create(squery)
    ' Returns at once, and CallBack receives the request through AsyncState.
    myRequest.BeginGetResponse(New AsyncCallback(AddressOf CallBack), myRequest)
    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
    start_tick = GetTickCount()
    ' Pumps window messages so the form stays responsive while it waits for CallBack to set
    ' commDone, giving up after 15000 ms.
    Do While Not commDone
        System.Windows.Forms.Application.DoEvents()
        If GetTickCount() - start_tick > 15000 Then
            'timeout
            Exit Do
        End If
    Loop

    Me.Cursor = System.Windows.Forms.Cursors.Default

    ' Empty means a timeout or a failed request, because CallBack exits without writing webResp
    ' when EndGetResponse throws.
    If webResp = "" Then
        MsgBox(m_ResMan.GetString("RES_AR_ERROR"), MsgBoxStyle.Information, m_ResMan.GetString("RES_ACTIVATION"))
        Exit Sub
    End If

    ' A reply ending in this marker means the server found no match for the serial and email.
    If webResp.EndsWith("<BR>NULL") Then
        MsgBox(m_ResMan.GetString("RES_SERIAL_EMAIL_NOTFOUND"), MsgBoxStyle.Information, m_ResMan.GetString("RES_ACTIVATION"))
        Exit Sub
    End If

    ' Setting DialogResult closes the modal dialog with OK.
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
End Sub

Private Sub ButCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButCancel.Click
	Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
End Sub


    Private Sub CallBack(ByVal ar As IAsyncResult)
        If ar.IsCompleted Then
            Dim request As Net.HttpWebRequest = ar.AsyncState
            Dim response As Net.HttpWebResponse
            Try
                response = request.EndGetResponse(ar)
            Catch
                Exit Sub
            End Try
            ' VB array bounds are inclusive, so this holds 513 characters, and a single Read fills
            ' at most 512 of them.
            Dim resp_ch(512) As Char
            Dim nbread As Integer
            Dim reader As System.IO.StreamReader = New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF8)
            nbread = reader.Read(resp_ch, 0, 512)
            ' Clears myRequest so that the next click has nothing left to abort.
            If Not myRequest Is Nothing Then
                myRequest.Abort()
            End If
            myRequest = Nothing
            For i = 0 To nbread - 1
                webResp = webResp & resp_ch(i)
            Next
            ' Set only after webResp is complete, so the polling loop never sees partial text.
            commDone = True
        End If
    End Sub

''' <summary>
''' Moves focus to the next box once the current box reaches its MaxLength, and selects that box's
''' text so typing replaces it.
''' </summary>
Private Sub NextTab(ByRef objfrom As TextBox, ByRef objto As TextBox)

    If objfrom.Text.Length < objfrom.MaxLength Then
        Exit Sub
    End If

    objto.Focus()
    objto.SelectAll()

End Sub

Private Sub TextSERIALNO1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextSERIALNO1.TextChanged
    NextTab(TextSERIALNO1, TextSERIALNO2)
End Sub

Private Sub TextSERIALNO2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextSERIALNO2.TextChanged
    NextTab(TextSERIALNO2, TextSERIALNO3)
End Sub

''' <summary>
''' Escape cancels, and Enter runs the same check as the OK button.
''' </summary>
Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean

    If keyData = Keys.Escape Then
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Return True
    ElseIf keyData = Keys.Enter Then
        ButOK_Click(Nothing, Nothing)
        Return True
    Else
        Return MyBase.ProcessDialogKey(keyData)
    End If

End Function

End Class
