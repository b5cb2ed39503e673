Imports System.Net
Imports System.Reflection

' The vendor's web services, answered by the stand-in servers/vendor.sh starts (stubs/VendorServices); the test
' project's App.config points the program's settings at it. The registration lookup (A) always refuses, so the tests
' of the account websites (B) begin behind it, with an account the test itself puts into the stand-in.
Public Class VendorServicesTests
    Private Const StandIn As String = "http://127.0.0.1:8089"

    Public Sub New()
        ResMan = New Resources.ResourceManager("FTPSiteManager3.strings", GetType(FormMain).Assembly)
    End Sub

    ' Puts an account (B) or a trial code (D) into the stand-in through its test-only paths.
    Private Shared Sub AddToStandIn(path As String, Optional fields As String = "")
        Using client As New WebClient
            client.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
            client.UploadString(StandIn & "/test/" & path, fields)
        End Using
    End Sub

    Private Shared Function NewName() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    Private Shared Sub FillControls(frm As FormConnection)
        GetType(FormConnection).GetMethod("FillControls", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm, Nothing)
    End Sub

    Private Shared Sub OnOwnThread(a As Action)
        Dim failure As Exception = Nothing
        Dim t As New Threading.Thread(Sub()
                                          Try
                                              a()
                                          Catch ex As Exception
                                              failure = ex
                                          End Try
                                      End Sub)
        t.SetApartmentState(Threading.ApartmentState.STA)
        ' Mono's WindowsFormsSynchronizationContext posts to the thread that made the process's first control (an
        ' earlier test's, not pumping now), and BeginGetResponse posts its continuation to the caller's context, so
        ' the reply never came back. Without a context there it comes back on the thread pool.
        WindowsFormsSynchronizationContext.AutoInstall = False
        t.Start()
        t.Join()
        WindowsFormsSynchronizationContext.AutoInstall = True
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    <Fact>
    Public Sub WebSolutionLoginIsRefusedByTheRegistrationLookup()
        ' On a thread of its own, as the program's UI thread: the lookup's reply comes back through BeginGetResponse.
        OnOwnThread(Sub()
            Dim server As New DALSATIXHostingServer With {.type = ConnectionType.WEBSOLUTION}
            Using frm As New FormConnection(server)
                frm.Show()
                frm.ComboBox1.SelectedIndex = 0
                Dim pressed As Boolean = False
                Using dlg As New ModalDialogs(Sub(f, d)
                                                  Dim login As FormRegLogin = TryCast(f, FormRegLogin)
                                                  If login Is Nothing Then Return
                                                  If Not pressed Then
                                                      pressed = True
                                                      login.TextSERIALNO1.Text = "ABCD"
                                                      login.TextSERIALNO2.Text = "EFGH"
                                                      login.TextSERIALNO3.Text = "IJKL"
                                                      login.TextEmail.Text = "user@example.com"
                                                      login.BeginInvoke(Sub() login.ButOK.PerformClick())
                                                  ElseIf d.Messages.Count > 0 Then
                                                      login.BeginInvoke(Sub() login.ButCancel.PerformClick())
                                                  End If
                                              End Sub)
                    frm.Button2.PerformClick()
                    Assert.Equal({ResMan.GetString("RES_SERIAL_EMAIL_NOTFOUND")}, dlg.Messages)
                End Using
                Assert.Equal("", server.username)
            End Using
                    End Sub)
    End Sub

    <Fact>
    Public Sub AccountWithOneWebsiteIsImportedAtOnce()
        Dim serial As String = NewName(), key As String = NewName()
        AddToStandIn("account/" & serial & "/" & key, "domain=site.example&username=webuser&password=p%26ss&host=127.0.0.1&folder=%2Fpublic_html&created_date=31-12-2020+10:00:00")

        Dim lms As New DALSATIXHosting(serial, key)
        lms.FetchWebSolutions()

        Assert.Equal(1, lms.m_servers.Count)
        Using frm As New FormConnection(New DALSATIXHostingServer)
            frm.m_server.DeepCopy(lms.m_servers.Item(0))
            FillControls(frm)
            Assert.Equal("site.example", frm.lblDomainWS.Text)
            Assert.Equal("SITE.EXAMPLE", frm.txtDisplayName.Text)
            Assert.Equal("127.0.0.1", frm.txtHost.Text)
            Assert.Equal("webuser", frm.txtUsername.Text)
            Assert.Equal("p&ss", frm.txtPassword.Text)
            Assert.Equal("/public_html", frm.txtRemoteDir.Text)
            Assert.Equal(0, frm.ComboBox1.SelectedIndex)
            Assert.Equal(New DateTime(2021, 12, 31).ToLongDateString(), frm.lblExpirationWS.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AccountWithSeveralWebsitesIsChosenFromTheImportList()
        Dim serial As String = NewName(), key As String = NewName()
        AddToStandIn("account/" & serial & "/" & key, "domain=one.example&username=u1&password=p1&host=127.0.0.1&folder=%2Fone")
        AddToStandIn("account/" & serial & "/" & key, "domain=two.example&username=u2&password=p2&host=127.0.0.1&folder=%2Ftwo")

        Dim lms As New DALSATIXHosting(serial, key)
        lms.FetchWebSolutions()

        Using frm As New FormImportedConnections(lms.m_servers)
            frm.Show()
            Assert.Equal({"one.example", "two.example"}, frm.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
            ' OK before a row is chosen does not close the list.
            frm.ButOK.PerformClick()
            Assert.NotEqual(DialogResult.OK, frm.DialogResult)
            frm.ListView1.Items(1).Selected = True
            frm.ButOK.PerformClick()
            Assert.Equal(DialogResult.OK, frm.DialogResult)
            Dim chosen As DALSATIXHostingServer = frm.ListView1.SelectedItems.Item(0).Tag
            Assert.Equal("u2", chosen.username)
            Assert.Equal("/two", chosen.remoteDir)
        End Using
    End Sub

    <Fact>
    Public Sub AccountWithoutWebsitesOrUnknownImportsNothing()
        Dim serial As String = NewName(), key As String = NewName()
        AddToStandIn("account/" & serial & "/" & key)
        Dim lms As New DALSATIXHosting(serial, key)
        lms.FetchWebSolutions()
        ' No site and no error: FormConnection then shows RES_REFRESHWEBSOL.
        Assert.Equal(0, lms.m_servers.Count)
        Assert.Equal("", lms.m_lastError)

        Dim unknown As New DALSATIXHosting(NewName(), NewName())
        unknown.FetchWebSolutions()
        Assert.Equal(0, unknown.m_servers.Count)
        Assert.Equal("Unknown account or activation key.", unknown.m_lastError)
    End Sub

    <Fact>
    Public Sub TrialCodeCheckFillsTheTrialSite()
        Dim code As String = NewName()
        AddToStandIn("trial/" & code, "domain=trial&subdomain=mytrial&username=trialuser&password=tp&host=127.0.0.1&folder=%2F&created_date=01-02-2021")
        Dim server As New DALSATIXHostingServer With {.type = ConnectionType.TRIAL}
        Using frm As New FormConnection(server)
            frm.Show()
            frm.ComboBox1.SelectedIndex = 2
            frm.txtCode.Text = code.ToUpper()
            Using dlg As New ModalDialogs()
                frm.butCheck.PerformClick()
                Assert.Empty(dlg.Messages)
            End Using
            Assert.Equal(ConnectionType.TRIAL, server.type)
            Assert.Equal("mytrial.hostedsites.example", server.domain)
            Assert.Equal("trialuser", frm.txtUsername.Text)
            Assert.Equal("mytrial.hostedsites.example", frm.lblDomainDemo.Text)
            Assert.Equal(New DateTime(2021, 5, 2).ToLongDateString(), frm.lblExpirationDemo.Text)
        End Using
    End Sub

    ' A trial fetched again updates its entry, and one with a website's domain is listed beside that website.
    <Fact>
    Public Sub TrialIsMergedWithTrialsOnly()
        Dim serial As String = NewName(), key As String = NewName(), code As String = NewName()
        AddToStandIn("account/" & serial & "/" & key, "domain=same.example&username=webuser&password=wp&host=127.0.0.1")
        AddToStandIn("trial/" & code, "domain=same.example&username=trialuser&password=tp&host=127.0.0.1")
        Dim lms As New DALSATIXHosting(serial, key)
        lms.FetchWebSolutions()
        lms.FetchDemoHosting(code)
        lms.FetchDemoHosting(code)
        Assert.Equal({"webuser", "trialuser"}, lms.m_servers.Cast(Of DALSATIXHostingServer).Select(Function(s) s.username))
    End Sub

    <Fact>
    Public Sub UnknownTrialCodeShowsTheServersMessage()
        Dim server As New DALSATIXHostingServer With {.type = ConnectionType.TRIAL}
        Using frm As New FormConnection(server)
            frm.Show()
            frm.ComboBox1.SelectedIndex = 2
            frm.txtCode.Text = NewName()
            Using dlg As New ModalDialogs()
                frm.butCheck.PerformClick()
                Assert.Equal({"Unknown or expired trial code."}, dlg.Messages)
            End Using
            Assert.Equal("", server.username)
        End Using
    End Sub

    ' The trial dialog (FormSubDomain) from the site dialog: an empty code, then an unknown one, leave it open with the
    ' code typed; a known code closes it and fills the site.
    <Fact>
    Public Sub TrialDialogStaysOpenUntilItsCodeIsKnown()
        Dim code As String = NewName()
        Dim unknown As String = NewName()
        AddToStandIn("trial/" & code, "domain=trial&subdomain=mytrial&username=trialuser&password=tp&host=127.0.0.1&folder=%2F&created_date=01-02-2021")
        Dim server As New DALSATIXHostingServer With {.type = ConnectionType.TRIAL}
        Dim codes As New Queue(Of String)({"", unknown, code})
        ' The code box as each try finds it.
        Dim found As New List(Of String)
        Dim trying As Boolean = False
        Using frm As New FormConnection(server)
            frm.Show()
            frm.ComboBox1.SelectedIndex = 2
            Using dlg As New ModalDialogs(Sub(f, d)
                                              Dim trial As FormSubDomain = TryCast(f, FormSubDomain)
                                              If trial Is Nothing OrElse trying Then Return
                                              trying = True
                                              found.Add(trial.txtCode.Text)
                                              ' Posted: the timer does not tick again inside its own tick, where a try's
                                              ' message box would wait.
                                              trial.BeginInvoke(Sub()
                                                                    If codes.Count = 0 Then trial.butCancel.PerformClick() Else trial.txtCode.Text = codes.Dequeue() : trial.ButOK.PerformClick()
                                                                    trying = False
                                                                End Sub)
                                          End Sub)
                frm.butRequestCode.PerformClick()
                Assert.Equal({ResMan.GetString("RES_MUSTENTERCODE"), "Unknown or expired trial code."}, dlg.Messages)
            End Using
            Assert.Equal({"", "", unknown}, found)
            Assert.Equal("trialuser", frm.txtUsername.Text)
        End Using
    End Sub

    <Theory>
    <InlineData("Ann", "Smith", "ann@example.com", "annsite", "")>
    <InlineData("Ann", "", "ann@example.com", "annsite", "The field lastname is required.")>
    Public Sub TrialRequestShowsTheServersAnswer(first As String, last As String, email As String, subdomain As String, serverError As String)
        Using frm As New FormSubDomain()
            frm.Show()
            frm.txtFirstName.Text = first
            frm.txtLastName.Text = last
            frm.txtEmail.Text = email
            frm.txtSubDomain.Text = subdomain
            Using dlg As New ModalDialogs()
                frm.butRequestCode.PerformClick()
                If serverError = "" Then
                    Assert.Equal({ResMan.GetString("RES_DOMAIN_SUCCESS")}, dlg.Messages)
                Else
                    Assert.Equal({ResMan.GetString("RES_DOMAIN_ERROR") & vbCrLf & vbCrLf & serverError}, dlg.Messages)
                End If
            End Using
        End Using
    End Sub
End Class

' Answers the modal dialogs a test's click opens: every message box is read and closed, and any other modal form is
' handed to the test's action on each tick until it closes. Runs on the test's thread, inside the modal loops.
Friend Class ModalDialogs
    Implements IDisposable
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly m_onForm As Action(Of Form, ModalDialogs)
    Private WithEvents m_timer As New Timer With {.Interval = 100}

    Public Sub New(Optional onForm As Action(Of Form, ModalDialogs) = Nothing)
        m_onForm = onForm
        m_timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles m_timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                ' Mono's message box keeps its text in this field.
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                f.Close()
            ElseIf f.Modal AndAlso m_onForm IsNot Nothing Then
                m_onForm(f, Me)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub
End Class
