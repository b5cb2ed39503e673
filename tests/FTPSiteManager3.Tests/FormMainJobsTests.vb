Imports System.IO
Imports System.Reflection

' The main window's jobs, each run through the program from its start on the local FTP (2121) and SFTP (2222) servers
' of servers/start.sh, with the test account ftpsm. Each test has its own folder on the server and a local one.
Public Class FormMainJobsTests
    Implements IDisposable

    ''' <summary>
    ''' When FTPSM_HOME is not set, the two-argument If falls back to /srv/ftpsm. The tests write
    ''' files here and then expect them under the site's remote folder "/hm-" &amp; id, so this must
    ''' be the folder the local servers show as their root.
    ''' </summary>
    Private Shared ReadOnly ServerHome As String = If(Environment.GetEnvironmentVariable("FTPSM_HOME"), "/srv/ftpsm")
    ''' <summary>
    ''' The first 8 of the 32 hex digits of a new GUID in "N" format. xUnit builds a new instance
    ''' for each test, so each test gets its own site name and folders and cannot see another test's
    ''' files.
    ''' </summary>
    Private ReadOnly id As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Used both as the site's display name and as its key in g_connections. The list assertions
    ''' find the test's rows by this text.
    ''' </summary>
    Private ReadOnly siteName As String = "HM " & id
    ' The test's folder as the server's disk holds it, and the local folder the site opens.
    Private ReadOnly serverDir As String = Path.Combine(ServerHome, "hm-" & id)
    ''' <summary>
    ''' Mirrors the server folder's name, so the server side and the local side of one test carry
    ''' the same id.
    ''' </summary>
    Private ReadOnly localDir As String = Path.Combine(Path.GetTempPath(), "hm-" & id)
    ''' <summary>
    ''' Set only when a test starts the program, through StartWithSite or TestSupport.StartProgram.
    ''' Dispose hands it to StopProgram whether or not that happened.
    ''' </summary>
    Private frm As FormMain

    ''' <summary>
    ''' Runs before each test. Both folders must exist before the site that points at them is saved
    ''' or opened.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(serverDir)
        Directory.CreateDirectory(localDir)
        ' chown with "ftpsm:" gives the folder to the ftpsm account and its login group, so the
        ' servers, logged in as ftpsm, can write where the tests created the folder.
        Run("chown", "ftpsm: " & serverDir)
    End Sub

    ''' <summary>
    ''' The Finally removes both folders and everything in them even when stopping the program
    ''' throws, so a failed test leaves no hm- folders behind.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            TestSupport.StopProgram(frm)
        Finally
            Directory.Delete(serverDir, True)
            Directory.Delete(localDir, True)
        End Try
    End Sub

    ''' <summary>
    ''' No shell is used, so args goes to the program as given. The caller continues only after the
    ''' process has exited, so a chown is done before the next file step.
    ''' </summary>
    Private Shared Sub Run(exe As String, args As String)
        Using p As Process = Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' Saves the test's site as the Add dialog does (g_connections, SaveConnections), then starts the program.
    ''' </summary>
    Private Sub StartWithSite(Optional sftp As Boolean = False)
        ' A fresh Collection holding only this site, so SaveConnections writes just this entry,
        ' keyed by siteName. Port 2222 with SFTP authentication or 2121 with none picks the
        ' server. remoteDir "/hm-" & id is the same folder as serverDir.
        g_connections = New Collection
        g_connections.Add(New DALSATIXHostingServer With {.displayName = siteName, .host = "127.0.0.1", .port = If(sftp, 2222, 2121),
                          .username = "ftpsm", .password = "ftpsm-pass", .type = ConnectionType.CUSTOM,
                          .authType = If(sftp, AuthenticationType.SFTP, AuthenticationType.NONE),
                          .remoteDir = "/hm-" & id, .localDir = localDir}, siteName)
        ' The save must come before the start: the program reads the saved sites while it starts,
        ' and a site saved later would not be listed.
        SaveConnections()
        frm = TestSupport.StartProgram()
    End Sub

    Private Function Items(list As ListView) As String()
        ' Returns the row texts in the order the list shows them, including any ".." row. The
        ' assertions that compare whole arrays depend on that order.
        Return TestSupport.OnUi(frm, Function() list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
    End Function

    ''' <summary>
    ''' Selects the named rows as a click does: the first is focused, and the list's MouseUp handler then sets the buttons.
    ''' </summary>
    Private Sub SelectItems(list As ListView, ParamArray names As String())
        ' Focus comes first because focus moving to another list clears a list's selection, as the
        ' Properties test shows. Setting rows before the focus could lose them.
        TestSupport.OnUi(frm, Sub()
                                  list.Focus()
                                  For Each item As ListViewItem In list.Items
                                      ' Rows not named are deselected, so any selection left by an
                                      ' earlier step is replaced rather than extended.
                                      item.Selected = names.Contains(item.Text)
                                      ' names(0) is read for every row, so at least one name must
                                      ' be given. Only the first name's row becomes the focused
                                      ' one.
                                      If item.Text = names(0) Then item.Focused = True
                                  Next
                                  ' OnMouseUp is protected, so it is called through reflection
                                  ' with a left-button single click at (1, 1). That runs the
                                  ' list's MouseUp handler, which sets which ribbon buttons are
                                  ' enabled for the new selection.
                                  GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(list, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
                              End Sub)
    End Sub

    ''' <summary>
    ''' Opens the ribbon tab that holds the button, as a user does, then clicks the button.
    ''' </summary>
    Private Sub Press(button As Control)
        ' Walks up the parents until it reaches a RibbonTabPage. If the button sits on no tab
        ' page, the walk ends at Nothing and the current tab is left as it was.
        TestSupport.OnUi(frm, Sub()
                                  Dim page As Control = button.Parent
                                  While page IsNot Nothing AndAlso Not TypeOf page Is Elegant.Ui.RibbonTabPage
                                      page = page.Parent
                                  End While
                                  If page IsNot Nothing Then frm.RibbonFile.CurrentTabPage = CType(page, Elegant.Ui.RibbonTabPage)
                              End Sub)
        ' Checked after the tab is shown and before the click. A disabled button fails here with
        ' the list of open windows, instead of the click doing nothing and a later wait timing
        ' out.
        Assert.True(TestSupport.OnUi(frm, Function() button.Enabled), button.Name & " is disabled" & State())
        TestSupport.Click(button)
    End Sub

    ''' <summary>Opens Options from the ribbon and waits for its boxes, which the dialog's Load fills after it shows.</summary>
    Private Function OpenOptions() As FormConfig
        ' Press already fails if Options is disabled, so a FormConfig that never appears shows up
        ' only as a WaitForForm failure.
        Press(frm.butOptions)
        Dim cfg As FormConfig = TestSupport.WaitForForm(Of FormConfig)()
        ' The size box is empty until the dialog's Load has run. Waiting for text keeps callers
        ' from reading or overwriting the box before Load fills it and replaces their value.
        Assert.True(TestSupport.WaitUntil(Function() TestSupport.OnUi(cfg, Function() cfg.txtMaxFileSize.Text) <> ""))
        Return cfg
    End Function

    ''' <summary>
    ''' Appended to assertion messages so a failure shows which windows were open at that moment.
    ''' </summary>
    Private Function State() As String
        Return "; open: " & TestSupport.OpenForms()
    End Function

    Private Function Connected() As Boolean
        ' multiXceed is checked for Nothing first because, before the first connection, there may
        ' be no client to ask.
        Return TestSupport.OnUi(frm, Function() frm.multiXceed IsNot Nothing AndAlso frm.multiXceed.IsConnected)
    End Function

    Private Sub Connect()
        SelectItems(frm.listServer, siteName)
        Press(frm.boutonConnect)
        ' Waits for both the client's connection and the end of the wait cursor. The lists are
        ' filled after connecting, and a test that starts selecting rows while the cursor still
        ' waits can find them empty. On failure the message reports the cursor, the number of
        ' selected sites and whether Connect is enabled.
        Assert.True(TestSupport.WaitUntil(Function() Connected() AndAlso Not TestSupport.OnUi(frm, Function() frm.UseWaitCursor OrElse frm.Cursor = Cursors.WaitCursor)), "not connected " & Connected() & TestSupport.OnUi(frm, Function() frm.Cursor.ToString() & frm.listServer.SelectedItems.Count & frm.boutonConnect.Enabled) & State())
    End Sub

    ''' <summary>
    ''' Waits for the progress window to report the batch done, reads its labels and closes it.
    ''' </summary>
    Private Function FinishTransfer() As Dictionary(Of String, String)
        ' Waits up to 60,000 ms, 60 seconds, for the batch to finish, which covers the 3 MB files
        ' used here.
        Dim progress As FormProgress = TestSupport.WaitForForm(Of FormProgress)()
        Assert.True(TestSupport.WaitUntil(Function() TestSupport.OnUi(progress, Function() progress.TransferComplete), 60000))
        ' All five labels are read in one call, so they describe the same finished moment rather
        ' than values taken while the dialog was still updating them.
        Dim labels As Dictionary(Of String, String) = TestSupport.OnUi(progress, Function() New Dictionary(Of String, String) From {
            {"files", progress.lblAllFiles.Text}, {"bytes", progress.lblAllBytes.Text}, {"current", progress.lblCurrentBytes.Text},
            {"avg", progress.lblAvgSpeed.Text}, {"time", progress.lblAllTime.Text}})
        ' ButClose is clicked and the method then waits for the dialog's modal loop to end.
        ' Without that wait, the test's next posted step could run inside the dying loop.
        TestSupport.OnUi(progress, Sub() progress.ButClose.PerformClick())
        WaitModalEnd(progress)
        Return labels
    End Function

    ''' <summary>
    ''' Waits until a dialog the test has answered ends its modal loop. A hidden dialog's loop ends at the next event
    ''' from the display (a click's own ends it at once); a step posted before that would run inside it, and could not
    ''' show that dialog again.
    ''' </summary>
    Private Sub WaitModalEnd(dialog As Form)
        ' Modal is read through the main window's OnUi, because the dialog's own message loop is
        ' the one being waited out.
        Assert.True(TestSupport.WaitUntil(Function() Not TestSupport.OnUi(frm, Function() dialog.Modal)), dialog.Name & " stays modal")
    End Sub

    ''' <summary>
    ''' Waits until the program is idle again: no dialog of its own open and the lists refreshed.
    ''' </summary>
    Private Sub WaitIdle()
        ' Idle means three things at once: no transfer flagged, the shared
        ' g_ftpOperationInProgress count back at zero, and every form other than the main window
        ' hidden. A message box still open keeps this false until the test answers it.
        Assert.True(TestSupport.WaitUntil(Function() TestSupport.OnUi(frm, Function() Not frm.TransferInProgress AndAlso g_ftpOperationInProgress = 0 AndAlso
                                                                          Application.OpenForms.Cast(Of Form)().All(Function(f) f Is frm OrElse Not f.Visible))), "busy" & State())
    End Sub

    ''' <summary>
    ''' name may include a subfolder that already exists. For example, daysOld 3 sets the file's
    ''' last write time to three days before now. The chown gives the file to ftpsm, so the server
    ''' account may later overwrite, rename or delete it.
    ''' </summary>
    Private Sub ServerFile(name As String, text As String, Optional daysOld As Integer = 0)
        Dim file As String = Path.Combine(serverDir, name)
        IO.File.WriteAllText(file, text)
        IO.File.SetLastWriteTime(file, Now.AddDays(-daysOld))
        Run("chown", "ftpsm: " & file)
    End Sub

    ''' <summary>
    ''' Same as ServerFile, without a change of owner. The folder part of name must already exist,
    ''' since WriteAllText does not create folders.
    ''' </summary>
    Private Sub LocalFile(name As String, text As String, Optional daysOld As Integer = 0)
        Dim file As String = Path.Combine(localDir, name)
        IO.File.WriteAllText(file, text)
        IO.File.SetLastWriteTime(file, Now.AddDays(-daysOld))
    End Sub

    ' The background the comparison gave a row.
    Private Function Colour(list As ListView, name As String) As Color
        ' First throws when no row carries the name, so a row missing from the list fails the test
        ' here.
        Return TestSupport.OnUi(frm, Function() list.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = name).BackColor)
    End Function

    Private Function ServerText(name As String) As String
        ' Reads straight from the server's disk rather than through FTP, so the assertion checks
        ' what the server actually stored.
        Return IO.File.ReadAllText(Path.Combine(serverDir, name))
    End Function

    ''' <summary>
    ''' Ends the label edit the program started on a row, as typing the name and Enter does: the row takes the name
    ''' unless the program cancels the edit.
    ''' </summary>
    Private Sub EndEdit(list As ListView, oldName As String, newName As String)
        ' Waited for with a time limit: a failed rename shows a message box.
        Dim ended As IAsyncResult = frm.BeginInvoke(New Action(Sub()
                                                                   ' The row is found inside the posted call by its old
                                                                   ' name, so the call uses the list as it is when the
                                                                   ' edit ends.
                                                                   Dim item As ListViewItem = list.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = oldName)
                                                                   Dim e As New LabelEditEventArgs(item.Index, newName)
                                                                   ' OnAfterLabelEdit is protected and runs the
                                                                   ' program's rename handler. That handler can set
                                                                   ' CancelEdit to refuse the new name.
                                                                   GetType(ListView).GetMethod("OnAfterLabelEdit", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(list, New Object() {e})
                                                                   ' ListView changes a row's text itself after a label
                                                                   ' edit that was not cancelled. Calling the method
                                                                   ' directly skips that step, so it is done here.
                                                                   If Not e.CancelEdit Then item.Text = newName
                                                               End Sub))
        ' WaitOne returns False after 30,000 ms. A rename that stays blocked on a message box
        ' nobody answers then fails with the open windows listed.
        Assert.True(ended.AsyncWaitHandle.WaitOne(30000), "the rename of " & oldName & " did not end" & State())
    End Sub

    ''' <summary>
    ''' Drags what is selected in one list over the other, as the mouse does, and drops it there if the list takes it.
    ''' </summary>
    Private Function Drop(source As ListView, target As ListView) As DragDropEffects
        ' The data is the source ListView itself, with key state 0, point (0, 0), Copy allowed and
        ' no effect yet. The target's DragEnter handler decides the effect from that data.
        Dim e As New DragEventArgs(New DataObject(source), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        ' DragEnter runs synchronously, so e.Effect already holds the target's answer when it is
        ' checked below.
        TestSupport.OnUi(frm, Sub() GetType(Control).GetMethod("OnDragEnter", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, New Object() {e}))
        ' Posted: the drop may open a dialog.
        If e.Effect <> DragDropEffects.None Then TestSupport.Post(frm, Sub() GetType(Control).GetMethod("OnDragDrop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, New Object() {e}))
        ' None means the target refused the drag, as the server list does for rows dragged from
        ' itself. In that case no drop was posted.
        Return e.Effect
    End Function

    <Fact>
    Public Sub StartShowsTheSavedSites()
        ' Added as a1, b, a, but expected as a, a1, b. The site list sorts by name, and "a" comes
        ' before "a1" because it is a prefix of it.
        g_connections = New Collection
        For Each name As String In {siteName & " a1", siteName & " b", siteName & " a"}
            g_connections.Add(New DALSATIXHostingServer With {.displayName = name, .host = "127.0.0.1", .port = 2121, .type = ConnectionType.CUSTOM}, name)
        Next
        SaveConnections()
        frm = TestSupport.StartProgram()
        ' Only rows starting with this test's siteName are compared, so any other sites listed do
        ' not affect the check.
        Assert.Equal({siteName & " a", siteName & " a1", siteName & " b"}, Items(frm.listServer).Where(Function(n) n.StartsWith(siteName)).ToArray())
        ' Starting the program with saved sites does not connect to any of them.
        Assert.False(Connected())
    End Sub

    ' A site chosen, then the local list clicked: the site list drops its selection, and Properties, still on, opens
    ' nothing; with the site chosen again it opens the site.
    <Fact>
    Public Sub PropertiesOnceTheSiteIsNoLongerSelectedOpensNothing()
        StartWithSite()
        SelectItems(frm.listServer, siteName)
        TestSupport.OnUi(frm, Sub() frm.listLocal.Focus())
        ' The precondition of the test: after focus moves to the local list, Properties stays
        ' enabled although no site row is selected.
        Assert.True(TestSupport.OnUi(frm, Function() frm.boutonProperties.Enabled AndAlso frm.listServer.SelectedItems.Count = 0))
        ' A real mouse click rather than Press, so the button is clicked just as it stands, with
        ' the current tab and focus.
        TestSupport.MouseClick(frm.boutonProperties)
        ' Nothing should open within 3,000 ms: neither the error report nor the connection dialog.
        ' WaitUntil timing out is the passing case here.
        Assert.False(TestSupport.WaitUntil(Function() TestSupport.FindForm(Of FormUnhandledException)() IsNot Nothing OrElse TestSupport.FindForm(Of FormConnection)() IsNot Nothing, 3000), State())
        SelectItems(frm.listServer, siteName)
        Press(frm.boutonProperties)
        Dim dlg As FormConnection = TestSupport.WaitForForm(Of FormConnection)()
        ' ButQuit leaves the site dialog without saving anything.
        TestSupport.OnUi(dlg, Sub() dlg.ButQuit.PerformClick())
        WaitModalEnd(dlg)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub UploadAndDownloadShowTheirProgress(sftp As Boolean)
        ' 3 * 1024 * 1024 = 3,145,728 bytes. VB array bounds are inclusive, hence the - 1. Seed 7
        ' gives the same bytes on every run.
        Dim data(3 * 1024 * 1024 - 1) As Byte
        Call New Random(7).NextBytes(data)
        File.WriteAllBytes(Path.Combine(localDir, "big.bin"), data)
        File.WriteAllText(Path.Combine(localDir, "small.txt"), "small")
        ' Written before the program starts, so the local list already shows both files when the
        ' program opens the site's local folder.
        StartWithSite(sftp)
        Connect()

        SelectItems(frm.listLocal, "big.bin", "small.txt")
        Press(frm.contextualBoutonUploadLocal)
        ' The dialog's rows, as a thread other than the window's reads them.
        Dim progress As FormProgress = TestSupport.WaitForForm(Of FormProgress)()
        ' Sorted because the order in which the progress dialog lists the two files is not fixed.
        Assert.Equal({"big.bin", "small.txt"}, progress.getlistFileTransferItems().Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(n) n).ToArray())
        Dim labels As Dictionary(Of String, String) = FinishTransfer()
        WaitIdle()
        Assert.Equal(data, File.ReadAllBytes(Path.Combine(serverDir, "big.bin")))
        Assert.Equal("small", File.ReadAllText(Path.Combine(serverDir, "small.txt")))
        ' Both selected files count as sent.
        Assert.Equal("2 / 2 (100%)", labels("files"))
        ' 3,145,728 bytes are 3,072 KB, and the 5-byte small.txt brings the total to 3,073 KB. The
        ' label therefore counts a part kilobyte as a whole one.
        Assert.Equal("3,073 / 3,073 KB", labels("bytes"))
        ' The average must start with a digit from 1 to 9, so a speed of 0 KB/s fails.
        Assert.Matches("^[1-9][0-9,]* KB/s$", labels("avg"))
        Assert.Contains("big.bin", Items(frm.listServer))

        ' The local copy is removed, and the list refreshed, so the download below has to write
        ' big.bin anew instead of finding the uploaded original.
        File.Delete(Path.Combine(localDir, "big.bin"))
        Press(frm.contextualBoutonRefreshLocal)
        Assert.True(TestSupport.WaitUntil(Function() Not Items(frm.listLocal).Contains("big.bin")))
        SelectItems(frm.listServer, "big.bin")
        Press(frm.contextualBoutonDownloadServer)
        labels = FinishTransfer()
        WaitIdle()
        Assert.Equal(data, File.ReadAllBytes(Path.Combine(localDir, "big.bin")))
        Assert.Equal("1 / 1 (100%)", labels("files"))
    End Sub
    <Fact>
    Public Sub OldSiteManagerSitesAreImportedOnce()
        ' The subkey of the old program's entry number 1, under its Connections section. The
        ' "count" value set below makes the program read one entry.
        Dim legacy As String = "Connections\Connection1"
        SaveSetting("DALSATIX FTP Site Manager", "Connections", "count", "1")
        SaveSetting("DALSATIX FTP Site Manager", legacy, "EntryName", siteName)
        SaveSetting("DALSATIX FTP Site Manager", legacy, "HostName", "127.0.0.1")
        SaveSetting("DALSATIX FTP Site Manager", legacy, "Port", "2121")
        SaveSetting("DALSATIX FTP Site Manager", legacy, "Username", "ftpsm")
        ' The old format stores the password encrypted, so it is written through g_crypto, the
        ' same object that will decrypt it during the import.
        SaveSetting("DALSATIX FTP Site Manager", legacy, "Password", g_crypto.Encrypt("ftpsm-pass", "DalsaTix.GalleTo.Globals"))
        SaveSetting("DALSATIX FTP Site Manager", legacy, "RemoteDir", "/hm-" & id)
        SaveSetting("DALSATIX FTP Site Manager", legacy, "LocalDir", localDir)
        ' Both flags are stored as "1" here. The next test checks the values the import uses when
        ' these entries are absent.
        For Each key As String In {"PassiveMode", "UseFirewall"}
            SaveSetting("DALSATIX FTP Site Manager", legacy, key, "1")
        Next
        SaveSetting("DALSATIX FTP Site Manager", legacy, "StartPage", "")
        ' An empty saved list means the site can only come from the import.
        g_connections = New Collection
        SaveConnections()
        ' Setting this flag to False makes the program scan the old settings at this start.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\DALSATIX\GALLETO").SetValue("scannedFTP1Connections", False)
        Try
            frm = TestSupport.StartProgram()
            Connect()
            ' The remote folder box showing the imported RemoteDir proves the directory, host,
            ' port and login were all carried over, since Connect only succeeds with them.
            Assert.Equal("/hm-" & id, TestSupport.OnUi(frm, Function() frm.cboRemoteDir.Text))
            TestSupport.StopProgram(frm)
            ' The import runs once: a second start lists the site once.
            frm = TestSupport.StartProgram()
            Assert.Single(Items(frm.listServer).Where(Function(n) n = siteName))
        Finally
            ' The old section is removed even when an assertion fails, so later starts in other
            ' tests find nothing to import.
            DeleteSetting("DALSATIX FTP Site Manager", "Connections")
        End Try
    End Sub

    ' An old entry with no port, passive mode or firewall setting is imported with the defaults of a saved site.
    <Fact>
    Public Sub OldSiteManagerSiteWithoutPortIsImported()
        ' Only the entry's name is written. Port, passive mode and firewall have to come from the
        ' import's defaults.
        SaveSetting("DALSATIX FTP Site Manager", "Connections", "count", "1")
        SaveSetting("DALSATIX FTP Site Manager", "Connections\Connection1", "EntryName", siteName)
        g_connections = New Collection
        SaveConnections()
        ' The import runs during the start below, which fills g_connections without any connection
        ' being made.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\DALSATIX\GALLETO").SetValue("scannedFTP1Connections", False)
        Try
            frm = TestSupport.StartProgram()
            Dim site As DALSATIXHostingServer = g_connections.Cast(Of DALSATIXHostingServer).Single(Function(s) s.displayName = siteName)
            ' 21 for the port, and 1 for both passive mode and firewall.
            Assert.Equal({21, 1, 1}, {site.port, site.passiveMode, site.useFirewall})
        Finally
            DeleteSetting("DALSATIX FTP Site Manager", "Connections")
        End Try
    End Sub

    <Fact>
    Public Sub UploadAsksAboutFilesTheServerHas()
        ' The server's copy of newer.txt is the newer one; the others are older than the local files.
        For Each n As String In {"ow", "newer", "ren", "skip"}
            ' newer.txt is 0 days old on the server and 3 days old locally. The three others are 3
            ' days old on the server and new locally.
            ServerFile(n & ".txt", "server " & n, If(n = "newer", 0, 3))
            LocalFile(n & ".txt", "local " & n, If(n = "newer", 3, 0))
        Next
        StartWithSite()
        Connect()
        SelectItems(frm.listLocal, "ow.txt", "newer.txt", "ren.txt", "skip.txt")
        Press(frm.contextualBoutonUploadLocal)
        Dim asked As New List(Of String)
        ' One dialog for each of the four selected files, all of which the server already has. The
        ' files come in no fixed order, so each dialog is answered by the name it shows.
        For i As Integer = 1 To 4
            Dim dlg As FormFileAlreadyExists = TestSupport.WaitForForm(Of FormFileAlreadyExists)()
            Dim name As String = TestSupport.OnUi(dlg, Function() dlg.targetNameLabel.Text)
            asked.Add(name)
            TestSupport.OnUi(dlg, Sub()
                                      ' Exactly one radio is checked for each name, so each file
                                      ' tests a different answer.
                                      dlg.overwriteRadio.Checked = (name = "ow.txt")
                                      dlg.overwriteNewerRadio.Checked = (name = "newer.txt")
                                      dlg.renameRadio.Checked = (name = "ren.txt")
                                      dlg.skipRadio.Checked = (name = "skip.txt")
                                      dlg.okButton.PerformClick()
                                  End Sub)
            If name = "ren.txt" Then
                ' Rename asks for the new name in a popup that opens after the first dialog's OK.
                Dim popup As FormTextPopup = TestSupport.WaitForForm(Of FormTextPopup)()
                TestSupport.OnUi(popup, Sub()
                                            ' Typed without an extension, yet the file lands as
                                            ' ren2.txt: the program keeps the original's .txt.
                                            popup.textName.Text = "ren2"
                                            popup.buttonOk.PerformClick()
                                        End Sub)
            End If
        Next
        FinishTransfer()
        WaitIdle()
        Assert.Equal({"newer.txt", "ow.txt", "ren.txt", "skip.txt"}, asked.OrderBy(Function(n) n).ToArray())
        Assert.Equal("local ow", ServerText("ow.txt"))
        ' Overwrite-if-newer left it alone, since the server's copy was the newer one.
        Assert.Equal("server newer", ServerText("newer.txt"))
        Assert.Equal("server ren", ServerText("ren.txt"))
        Assert.Equal("local ren", ServerText("ren2.txt"))
        Assert.Equal("server skip", ServerText("skip.txt"))

        ' Cancel ends the batch before anything is sent, and the next batch asks again.
        LocalFile("skip.txt", "local skip again")
        SelectItems(frm.listLocal, "skip.txt")
        Press(frm.contextualBoutonUploadLocal)
        Dim again As FormFileAlreadyExists = TestSupport.WaitForForm(Of FormFileAlreadyExists)()
        TestSupport.OnUi(again, Sub() again.cancelBtn.PerformClick())
        WaitModalEnd(again)
        WaitIdle()
        ' The server still holds the text from before, so Cancel sent nothing.
        Assert.Equal("server skip", ServerText("skip.txt"))
        SelectItems(frm.listLocal, "skip.txt")
        Press(frm.contextualBoutonUploadLocal)
        again = TestSupport.WaitForForm(Of FormFileAlreadyExists)()
        TestSupport.OnUi(again, Sub()
                                    again.overwriteRadio.Checked = True
                                    again.okButton.PerformClick()
                                End Sub)
        FinishTransfer()
        WaitIdle()
        Assert.Equal("local skip again", ServerText("skip.txt"))
    End Sub

    <Fact>
    Public Sub UploadSiteSendsTheFilesChangedSinceADate()
        LocalFile("index.html", "new page")
        ' 30 days old against a cutoff 7 days back, so it is left out, and the same holds for
        ' sub/old.html.
        LocalFile("old.html", "old page", 30)
        Directory.CreateDirectory(Path.Combine(localDir, "sub"))
        LocalFile(Path.Combine("sub", "page.html"), "new sub page")
        LocalFile(Path.Combine("sub", "old.html"), "old sub page", 30)
        StartWithSite()
        Connect()
        Press(frm.boutonUploadSite)
        Dim dlg As FormUploadSite = TestSupport.WaitForForm(Of FormUploadSite)()
        TestSupport.OnUi(dlg, Sub()
                                  dlg.txtSourceDir.Text = localDir
                                  dlg.txtDestDir.Text = "/hm-" & id
                                  ' By date and time: the cutoff is split between a date picker
                                  ' set 7 days back and a time picker set to now.
                                  dlg.radByDateTime.Checked = True
                                  dlg.dtDate.Value = Now.AddDays(-7)
                                  dlg.dtTime.Value = Now
                                  dlg.butOK.PerformClick()
                              End Sub)
        ' The confirmation starts with the number of files to send: 2, namely index.html and
        ' sub/page.html.
        Assert.StartsWith("2 ", TestSupport.AnswerMessageBox(DialogResult.Yes))
        FinishTransfer()
        WaitIdle()
        Assert.Equal("new page", ServerText("index.html"))
        Assert.Equal("new sub page", ServerText(Path.Combine("sub", "page.html")))
        Assert.False(File.Exists(Path.Combine(serverDir, "old.html")))
        ' The sub folder itself reached the server, with page.html in it.
        Assert.False(File.Exists(Path.Combine(serverDir, "sub", "old.html")))
    End Sub

    <Fact>
    Public Sub UpdateServerAndUpdateLocalSendWhatTheOtherSideLacks()
        ' Local holds a, b and c; the server holds a, 0 and z.
        For Each n As String In {"a.txt", "b.txt", "c.txt"}
            LocalFile(n, "local " & n)
        Next
        ServerFile("a.txt", "server a.txt")
        ' Only the server has 0.txt, which sorts before a.txt: a.txt, which both have, is not sent again.
        ServerFile("0.txt", "server 0.txt")
        ServerFile("z.txt", "server z.txt")
        StartWithSite()
        Connect()
        Press(frm.UpdateServerFilesButton)
        ' One batch for the two files the server lacks, b.txt and c.txt.
        FinishTransfer()
        WaitIdle()
        Assert.Equal("local b.txt", ServerText("b.txt"))
        Assert.Equal("local c.txt", ServerText("c.txt"))
        ' a.txt exists on both sides, so the server's text is kept.
        Assert.Equal("server a.txt", ServerText("a.txt"))

        ' Only the local folder has 00.txt, which sorts before a.txt: a.txt is not fetched again.
        LocalFile("00.txt", "local 00.txt")
        ' Refreshed so 00.txt is listed; the local side now has 00, a, b and c.
        Press(frm.contextualBoutonRefreshLocal)
        Assert.True(TestSupport.WaitUntil(Function() Items(frm.listLocal).Contains("00.txt")))
        ' The server has 0, a, b, c and z, so only 0.txt and z.txt are missing locally.
        Press(frm.UpdateLocalFilesButton)
        FinishTransfer()
        WaitIdle()
        Assert.Equal("server z.txt", File.ReadAllText(Path.Combine(localDir, "z.txt")))
        Assert.Equal("server 0.txt", File.ReadAllText(Path.Combine(localDir, "0.txt")))
        ' The local a.txt is untouched, so it was not fetched again.
        Assert.Equal("local a.txt", File.ReadAllText(Path.Combine(localDir, "a.txt")))
    End Sub

    <Fact>
    Public Sub CompareColoursBothLists()
        ' Contents differ only so each side's file can be told apart; the colouring below depends
        ' on the dates.
        LocalFile("newer-here.txt", "l", 0)
        ServerFile("newer-here.txt", "s", 3)
        LocalFile("newer-there.txt", "l", 3)
        ServerFile("newer-there.txt", "s", 0)
        LocalFile("only-here.txt", "l")
        ServerFile("only-there.txt", "s")
        StartWithSite()
        Connect()
        Press(frm.butToggleDirCompare)
        ' Offered when the default transfer mode is binary: switching to text is declined.
        TestSupport.AnswerMessageBox(DialogResult.No)
        WaitIdle()
        ' The lists are coloured once the comparison has run after the answer.
        TestSupport.WaitUntil(Function() Colour(frm.listLocal, "newer-here.txt") <> SystemColors.Window, 10000)
        ' The newer copy is green and the older one pink, in whichever list each sits. A file
        ' found on one side only is light goldenrod yellow.
        Assert.Equal(Color.LightGreen, Colour(frm.listLocal, "newer-here.txt"))
        Assert.Equal(Color.LightPink, Colour(frm.listServer, "newer-here.txt"))
        Assert.Equal(Color.LightPink, Colour(frm.listLocal, "newer-there.txt"))
        Assert.Equal(Color.LightGreen, Colour(frm.listServer, "newer-there.txt"))
        Assert.Equal(Color.LightGoldenrodYellow, Colour(frm.listLocal, "only-here.txt"))
        Assert.Equal(Color.LightGoldenrodYellow, Colour(frm.listServer, "only-there.txt"))
    End Sub

    ' Synchronised browsing starts the server at its root, then follows the local list: a local folder named as the
    ' test's folder on the server, holding sub, beside the server's own.
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub SynchronisedBrowsingFollowsTheLocalFolder(sftp As Boolean)
        ' localDir/hm-<id> holds sub and local-only, while the server folder holds only sub.
        ' local-only therefore exists locally but not on the server.
        Directory.CreateDirectory(Path.Combine(localDir, "hm-" & id, "sub"))
        Directory.CreateDirectory(Path.Combine(localDir, "hm-" & id, "local-only"))
        ' The local page.html is 3 days old and the server's is new, so after the move into sub
        ' the server copy should be the green one.
        LocalFile(Path.Combine("hm-" & id, "sub", "page.html"), "l", 3)
        Directory.CreateDirectory(Path.Combine(serverDir, "sub"))
        ' The server's sub folder is created as root here and handed to ftpsm like the test's own
        ' folder.
        Run("chown", "ftpsm: " & Path.Combine(serverDir, "sub"))
        ServerFile(Path.Combine("sub", "page.html"), "s")
        StartWithSite(sftp)
        Connect()
        Press(frm.butToggleSynchBrowsing)
        ' The prompt shown on switching this on is declined. The assertion below then checks that
        ' the server side moves to its root.
        TestSupport.AnswerMessageBox(DialogResult.No)
        ' Reads the server path box. It is called again on every wait, so it returns the current
        ' value each time.
        Dim remoteDir = Function() TestSupport.OnUi(frm, Function() frm.cboRemoteDir.Text)
        Assert.True(TestSupport.WaitUntil(Function() remoteDir() = "/"), remoteDir())
        WaitIdle()
        ' Entering a local folder (a row activated, as a double click does) makes the same move on the server.
        Dim enter = Sub(name As String)
                        SelectItems(frm.listLocal, name)
                        ' Posted rather than run through OnUi, because entering local-only shows a
                        ' message box, and a synchronous call would block until someone answers
                        ' it.
                        TestSupport.Post(frm, Sub() GetType(ListView).GetMethod("OnItemActivate", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm.listLocal, New Object() {EventArgs.Empty}))
                    End Sub
        enter("hm-" & id)
        ' Entering the local hm-<id> folder moves the server to "/hm-" & id: the same name, one
        ' level below the root.
        Assert.True(TestSupport.WaitUntil(Function() remoteDir() = "/hm-" & id), remoteDir())
        enter("sub")
        Assert.True(TestSupport.WaitUntil(Function() remoteDir() = "/hm-" & id & "/sub"), remoteDir())
        WaitIdle()
        Assert.Contains("page.html", Items(frm.listServer))
        ' Waited for because the comparison colours the rows after the listing arrives.
        Assert.True(TestSupport.WaitUntil(Function() Colour(frm.listServer, "page.html") = Color.LightGreen), Colour(frm.listServer, "page.html").ToString())
        Assert.Equal(Color.LightPink, Colour(frm.listLocal, "page.html"))
        ' ".." is a row of its own, so going up is also a move the server side follows.
        enter("..")
        Assert.True(TestSupport.WaitUntil(Function() remoteDir() = "/hm-" & id), remoteDir())
        WaitIdle()
        Assert.Contains("sub", Items(frm.listLocal))
        ' A folder the server lacks: the server side stays where it was.
        enter("local-only")
        ' The server cannot enter a folder it does not have, and the message is the ChrDirFailed
        ' text.
        Assert.Equal(ResMan.GetString("ChrDirFailed"), TestSupport.AnswerMessageBox(DialogResult.OK))
        WaitIdle()
        Assert.Equal("/hm-" & id, remoteDir())
        Assert.Contains("sub", Items(frm.listServer))
    End Sub

    <Fact>
    Public Sub SearchKeepsTheMatchingNamesInBothLists()
        LocalFile("report.txt", "l")
        LocalFile("photo.jpg", "l")
        ServerFile("old-report.txt", "s")
        ServerFile("index.html", "s")
        StartWithSite()
        Connect()
        ' Typing alone filters both lists; no button is pressed. "report" matches anywhere in a
        ' name, since old-report.txt is kept.
        TestSupport.OnUi(frm, Sub() frm.searchText.Text = "report")
        ' The whole list is just report.txt, so even the ".." row is filtered out.
        Assert.Equal({"report.txt"}, Items(frm.listLocal))
        Assert.Equal({"old-report.txt"}, Items(frm.listServer))
        ' Clearing the text brings back the rows that had been hidden.
        TestSupport.OnUi(frm, Sub() frm.searchText.Text = "")
        Assert.Contains("photo.jpg", Items(frm.listLocal))
        Assert.Contains("index.html", Items(frm.listServer))
    End Sub

    <Fact>
    Public Sub DeleteOlderFilesKeepsTheNewerOnes()
        ' 10 days old and 0 days old, against a cutoff set 5 days back below.
        ServerFile("old.txt", "s", 10)
        ServerFile("new.txt", "s", 0)
        StartWithSite()
        Connect()
        ' Both files are selected. The dialog's date, not the selection, decides which are
        ' deleted.
        SelectItems(frm.listServer, "old.txt", "new.txt")
        Press(frm.AdvandcedDelete)
        Dim dlg As FormOlderThan = TestSupport.WaitForForm(Of FormOlderThan)()
        TestSupport.OnUi(dlg, Sub()
                                  dlg.dtDate.Value = Now.AddDays(-5)
                                  dlg.butOK.PerformClick()
                              End Sub)
        ' Waited on the server's disk because the delete finishes after the dialog has closed.
        Assert.True(TestSupport.WaitUntil(Function() Not File.Exists(Path.Combine(serverDir, "old.txt"))))
        WaitIdle()
        Assert.True(File.Exists(Path.Combine(serverDir, "new.txt")))
        ' Only new.txt remains, listed under "..".
        Assert.Equal({"..", "new.txt"}, Items(frm.listServer))
    End Sub

    <Fact>
    Public Sub FailedTransfersAreListedAndRetried()
        LocalFile("a.txt", "local a")
        ' With root owning the folder, the upload as ftpsm fails. The log below needs that failure
        ' to list the file.
        Run("chown", "root: " & serverDir)
        StartWithSite()
        Connect()
        SelectItems(frm.listLocal, "a.txt")
        Press(frm.contextualBoutonUploadLocal)
        FinishTransfer()
        ' The transfer log opens after the progress dialog has closed, listing each file that
        ' failed.
        Dim log As FormTransferLog = TestSupport.WaitForForm(Of FormTransferLog)()
        Assert.Equal({"a.txt"}, TestSupport.OnUi(log, Function() log.lvwLog.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()))
        ' Ownership goes back to ftpsm before the retry, so the retry can succeed.
        Run("chown", "ftpsm: " & serverDir)
        TestSupport.OnUi(log, Sub() log.butRetryAll.PerformClick())
        FinishTransfer()
        WaitIdle()
        Assert.Equal("local a", ServerText("a.txt"))
    End Sub

    <Fact>
    Public Sub LocalNewFolderRenameAndDelete()
        LocalFile("a.txt", "l")
        StartWithSite()
        Connect()
        ' The program creates the folder under its default name, the resource text NewFolder, and
        ' starts an edit of that row.
        Press(frm.contextualBoutonCreateNewFolderLocal)
        Dim folder As String = ResMan.GetString("NewFolder")
        Assert.True(TestSupport.WaitUntil(Function() Directory.Exists(Path.Combine(localDir, folder))))
        ' Renaming through the label edit also renames the folder on disk.
        EndEdit(frm.listLocal, folder, "docs")
        Assert.True(Directory.Exists(Path.Combine(localDir, "docs")))

        SelectItems(frm.listLocal, "a.txt")
        Press(frm.contextualBoutonRenameLocal)
        EndEdit(frm.listLocal, "a.txt", "b.txt")
        Assert.True(File.Exists(Path.Combine(localDir, "b.txt")))

        ' Refreshed so both renamed entries are listed under their new names before they are
        ' selected.
        Press(frm.contextualBoutonRefreshLocal)
        Assert.True(TestSupport.WaitUntil(Function() Items(frm.listLocal).Contains("docs") AndAlso Items(frm.listLocal).Contains("b.txt")))
        SelectItems(frm.listLocal, "docs", "b.txt")
        Press(frm.contextualBoutonDeleteLocal)
        ' One confirmation covers both the folder and the file.
        TestSupport.AnswerMessageBox(DialogResult.Yes)
        Assert.True(TestSupport.WaitUntil(Function() Not Directory.Exists(Path.Combine(localDir, "docs")) AndAlso Not File.Exists(Path.Combine(localDir, "b.txt"))))
        ' Both were deleted and the list refreshed, leaving only "..".
        Assert.Equal({".."}, Items(frm.listLocal))
    End Sub

    <Fact>
    Public Sub ServerRibbonButtonsRefreshCreateRenameOpenAndDelete()
        StartWithSite()
        Connect()
        ' Created after connecting, so the server list only shows it once refreshed.
        ServerFile("late.txt", "late")
        Press(frm.contextualBoutonRefreshServer)
        Assert.True(TestSupport.WaitUntil(Function() Items(frm.listServer).Contains("late.txt")))

        Press(frm.contextualBoutonCreateNewFolderServer)
        Dim folder As String = ResMan.GetString("NewFolder")
        Assert.True(TestSupport.WaitUntil(Function() Directory.Exists(Path.Combine(serverDir, folder))))
        EndEdit(frm.listServer, folder, "pages")
        Assert.True(Directory.Exists(Path.Combine(serverDir, "pages")))

        SelectItems(frm.listServer, "late.txt")
        Press(frm.contextualBoutonRenameServer)
        EndEdit(frm.listServer, "late.txt", "later.txt")
        Assert.Equal("late", ServerText("later.txt"))

        ' Open downloads the file and hands it to the desktop's opener.
        Dim opened As String = TestSupport.Opener(Directory.CreateDirectory(Path.Combine(localDir, "bin")).FullName)
        SelectItems(frm.listServer, "later.txt")
        Press(frm.contextualBoutonExecuteServer)
        FinishTransfer()
        Assert.True(TestSupport.WaitUntil(Function() File.Exists(opened)))
        ' The opener got the path of the downloaded local copy, and that copy holds the server
        ' file's text.
        Assert.Equal("late", File.ReadAllText(File.ReadAllText(opened)))
        WaitIdle()
        ' A file gone from the server since the list was read fails to download and is not opened.
        File.Delete(opened)
        ' The list still shows later.txt, but the server now has it only as moved.txt.
        File.Move(Path.Combine(serverDir, "later.txt"), Path.Combine(serverDir, "moved.txt"))
        SelectItems(frm.listServer, "later.txt")
        Press(frm.contextualBoutonExecuteServer)
        ' The failure is reported in a message box, which has to be answered before the batch can
        ' end.
        Assert.StartsWith(ResMan.GetString("DownloadFailed"), TestSupport.AnswerMessageBox(DialogResult.OK))
        FinishTransfer()
        WaitIdle()
        ' The marker file was deleted above, so staying absent for 3,000 ms shows that nothing was
        ' opened.
        Assert.False(TestSupport.WaitUntil(Function() File.Exists(opened), 3000))
        ' Moved back so the delete below can remove later.txt along with pages.
        File.Move(Path.Combine(serverDir, "moved.txt"), Path.Combine(serverDir, "later.txt"))

        SelectItems(frm.listServer, "pages", "later.txt")
        Press(frm.contextualBoutonDeleteServer)
        TestSupport.AnswerMessageBox(DialogResult.Yes)
        ' The server folder ends up empty: the folder pages and the file are both gone.
        Assert.True(TestSupport.WaitUntil(Function() Directory.GetFileSystemEntries(serverDir).Length = 0))
        WaitIdle()
        Assert.Equal({".."}, Items(frm.listServer))
    End Sub

    <Fact>
    Public Sub DragFromLocalUploadsAndFromServerDownloads()
        LocalFile("up.txt", "going up")
        ServerFile("down.txt", "coming down")
        StartWithSite()
        Connect()
        SelectItems(frm.listLocal, "up.txt")
        ' Copy is both the effect the local rows are offered with and the effect the server list
        ' accepts.
        Assert.Equal(DragDropEffects.Copy, Drop(frm.listLocal, frm.listServer))
        FinishTransfer()
        WaitIdle()
        Assert.Equal("going up", ServerText("up.txt"))

        SelectItems(frm.listServer, "down.txt")
        ' Dropping server rows on the server list is refused, so no transfer starts and
        ' FinishTransfer below waits only for the download.
        Assert.Equal(DragDropEffects.None, Drop(frm.listServer, frm.listServer))
        Assert.Equal(DragDropEffects.Copy, Drop(frm.listServer, frm.listLocal))
        FinishTransfer()
        WaitIdle()
        Assert.Equal("coming down", File.ReadAllText(Path.Combine(localDir, "down.txt")))
    End Sub

    <Fact>
    Public Sub OptionsAreSavedAndReadBack()
        frm = TestSupport.StartProgram()
        ' Random.Next excludes its upper bound, so the size is from 100000 to 999998. It differs
        ' from run to run, so a value left by an earlier run cannot pass the check.
        Dim size As String = CStr(New Random().Next(100000, 999999))
        Dim cfg As FormConfig = OpenOptions()
        ' Kept so the last step can put the old size back.
        Dim previous As String = TestSupport.OnUi(cfg, Function() cfg.txtMaxFileSize.Text)
        TestSupport.OnUi(cfg, Sub()
                                  cfg.txtMaxFileSize.Text = size
                                  cfg.radOpenExecute.Checked = True
                                  cfg.butOK.PerformClick()
                              End Sub)
        ' The settings are saved once the dialog has returned, before it is disposed.
        Assert.True(TestSupport.WaitUntil(Function() cfg.IsDisposed))
        TestSupport.StopProgram(frm)
        ' A fresh start, so the values below come from the saved settings rather than from memory.
        frm = TestSupport.StartProgram()
        cfg = OpenOptions()
        Assert.Equal(size, TestSupport.OnUi(cfg, Function() cfg.txtMaxFileSize.Text))
        Assert.True(TestSupport.OnUi(cfg, Function() cfg.radOpenExecute.Checked))
        TestSupport.OnUi(cfg, Sub()
                                  ' Puts the size back and sets the open action to radUpload,
                                  ' whatever it was before.
                                  cfg.txtMaxFileSize.Text = previous
                                  cfg.radUpload.Checked = True
                                  cfg.butOK.PerformClick()
                              End Sub)
        Assert.True(TestSupport.WaitUntil(Function() cfg.IsDisposed))
    End Sub

    ' OK with a size in letters is refused with a message and the dialog stays open; a firewall port emptied, then the
    ' firewall turned off, does not stop OK.
    <Fact>
    Public Sub OptionsRefuseASizeInLettersAndLeaveAnUnusedFirewallPort()
        frm = TestSupport.StartProgram()
        Dim cfg As FormConfig = OpenOptions()
        Dim size As String = TestSupport.OnUi(cfg, Function() cfg.txtMaxFileSize.Text)
        TestSupport.OnUi(cfg, Sub() cfg.txtMaxFileSize.Text = "many")
        ' Posted because OK with a bad size shows a modal message box, and a synchronous call
        ' would block until that box is answered.
        TestSupport.Post(cfg, Sub() cfg.butOK.PerformClick())
        TestSupport.AnswerMessageBox(DialogResult.OK)
        ' The dialog stays open after the refusal.
        Assert.True(TestSupport.OnUi(cfg, Function() cfg.Visible))
        TestSupport.OnUi(cfg, Sub()
                                  cfg.txtMaxFileSize.Text = size
                                  ' The firewall port box is emptied while the proxy is on and
                                  ' then the proxy is turned off, so the empty port no longer
                                  ' stops OK.
                                  cfg.chkUseProxy.Checked = True
                                  cfg.txtFirewallPort.Text = ""
                                  cfg.chkUseProxy.Checked = False
                                  cfg.butOK.PerformClick()
                              End Sub)
        Assert.True(TestSupport.WaitUntil(Function() cfg.IsDisposed))
    End Sub

    <Fact>
    Public Sub OptionsHelpOpensTheHelpFileAtItsTopic()
        Dim opened As String = TestSupport.Opener(Directory.CreateDirectory(Path.Combine(localDir, "bin")).FullName)
        frm = TestSupport.StartProgram()
        Press(frm.butOptions)
        Dim cfg As FormConfig = TestSupport.WaitForForm(Of FormConfig)()
        ' Help is clicked through OnUi, so the result is read from the opener's marker file.
        TestSupport.OnUi(cfg, Sub() cfg.ButHelp.PerformClick())
        Assert.True(TestSupport.WaitUntil(Function() File.Exists(opened)))
        ' The help page's file address with the topic as its fragment: the page in the program's
        ' folder, "#", then HelpID.Configuration.
        Assert.Equal(New Uri(Path.Combine(Application.StartupPath, "FTPSiteManager3.htm")).AbsoluteUri & "#" & HelpID.Configuration, File.ReadAllText(opened))
        TestSupport.OnUi(cfg, Sub() cfg.butCancel.PerformClick())
        Assert.True(TestSupport.WaitUntil(Function() cfg.IsDisposed))
    End Sub

    <Fact>
    Public Sub HelpAndTheWebLinksOpenTheirAddresses()
        Dim opened As String = TestSupport.Opener(Directory.CreateDirectory(Path.Combine(localDir, "bin")).FullName)
        ' What the desktop's opener gets from a click.
        Dim openedBy = Function(click As Action) As String
                           ' The marker is deleted first, so each check waits for a file written
                           ' by this click and not by an earlier one.
                           File.Delete(opened)
                           click()
                           Assert.True(TestSupport.WaitUntil(Function() File.Exists(opened)), "nothing opened" & State())
                           Return File.ReadAllText(opened)
                       End Function
        ' Posted because a link may open a dialog. OnLinkClicked is protected and is called with
        ' the label's first link.
        Dim linkClick = Sub(link As LinkLabel) TestSupport.Post(link, Sub() GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(link, New Object() {New LinkLabelLinkClickedEventArgs(link.Links(0))}))
        frm = TestSupport.StartProgram()
        ' Press is enough here: the help button opens the resource HelpLink directly.
        Assert.Equal(ResMan.GetString("HelpLink"), openedBy(Sub() Press(frm.butHelp)))
        Press(frm.boutonAdd)
        Dim dlg As FormConnection = TestSupport.WaitForForm(Of FormConnection)()
        Assert.Equal(ResMan.GetString("LMSOFTHOSTINGURL"), openedBy(Sub() linkClick(dlg.LinkLabel2)))
        Assert.Equal(ResMan.GetString("WEBSOLUTIONURL"), openedBy(Sub() linkClick(dlg.LinkLabel3)))
        ' The buy button opens the same address as LinkLabel3, and Button1 opens the same address
        ' as LinkLabel2.
        Assert.Equal(ResMan.GetString("WEBSOLUTIONURL"), openedBy(Sub() TestSupport.Click(dlg.butBuyNow)))
        Assert.Equal(ResMan.GetString("LMSOFTHOSTINGURL"), openedBy(Sub() TestSupport.Click(dlg.Button1)))
        TestSupport.Click(dlg.butRequestCode)
        ' butRequestCode opens a second dialog on top of the site dialog. It must be closed first,
        ' and both modal loops must end in turn.
        Dim trial As FormSubDomain = TestSupport.WaitForForm(Of FormSubDomain)()
        Assert.Equal("http://www.hostingvendor.example/sites/en", openedBy(Sub() linkClick(trial.linklabelMoreInfo)))
        TestSupport.OnUi(trial, Sub() trial.butCancel.PerformClick())
        WaitModalEnd(trial)
        ' Setting DialogResult ends the site dialog's modal loop without any of its buttons.
        TestSupport.OnUi(dlg, Sub() dlg.DialogResult = DialogResult.Cancel)
        WaitModalEnd(dlg)
    End Sub

    ' The error comes from a handler the test adds to a check box of the Options dialog; Escape dismisses its report.
    <Fact>
    Public Sub AnUnexpectedErrorIsShownAndTheProgramGoesOn()
        frm = TestSupport.StartProgram()
        Dim cfg As FormConfig = OpenOptions()
        ' The handler is added through OnUi, so it is attached before the click below can reach
        ' the check box.
        TestSupport.OnUi(cfg, Sub() AddHandler cfg.chkConfirmDisconnect.Click, Sub() Throw New InvalidOperationException("unexpected"))
        ' A real mouse click, so the exception is thrown inside the window's own event handling.
        TestSupport.MouseClick(cfg.chkConfirmDisconnect)
        Dim crash As FormUnhandledException = TestSupport.WaitForForm(Of FormUnhandledException)()
        ' The report's stack text names the type of the exception that was thrown.
        Assert.Contains("InvalidOperationException", TestSupport.OnUi(crash, Function() crash.TextBoxStack.Text))
        ' ProcessDialogKey is protected; calling it with Escape runs whatever the form does for
        ' that key.
        TestSupport.OnUi(crash, Sub() GetType(Form).GetMethod("ProcessDialogKey", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(crash, New Object() {Keys.Escape}))
        ' Either ending counts: the report is disposed, or it is hidden.
        Assert.True(TestSupport.WaitUntil(Function() crash.IsDisposed OrElse Not TestSupport.OnUi(frm, Function() crash.Visible)))
        TestSupport.OnUi(cfg, Sub() cfg.butCancel.PerformClick())
        Assert.True(TestSupport.WaitUntil(Function() cfg.IsDisposed))
        ' The program keeps running after the error, with the main window still shown.
        Assert.True(TestSupport.OnUi(frm, Function() frm.Visible))
    End Sub

    ' The window can be closed while a transfer still runs once the progress dialog is gone: an aborted SFTP batch ends
    ' the file it is sending first.
    <Fact>
    Public Sub ClosingWaitsForTheTransferAndClosesTheConnection()
        Using f As New FileStream(Path.Combine(localDir, "huge.bin"), FileMode.Create)
            ' 400 * 1024 * 1024 = 419,430,400 bytes of zeros. Stored as a Long so the final Equal
            ' compares it directly with FileInfo.Length.
            f.SetLength(400L * 1024 * 1024)
        End Using
        StartWithSite(sftp:=True)
        Connect()
        SelectItems(frm.listLocal, "huge.bin")
        Press(frm.contextualBoutonUploadLocal)
        ' A file this size brings up the BigFiles question first, and Yes lets the upload go on.
        Assert.Equal(ResMan.GetString("BigFiles"), TestSupport.AnswerMessageBox(DialogResult.Yes))
        Dim progress As FormProgress = TestSupport.WaitForForm(Of FormProgress)()
        ' The file appearing on the server shows the sending has begun before the abort.
        Assert.True(TestSupport.WaitUntil(Function() File.Exists(Path.Combine(serverDir, "huge.bin"))))
        ' Posted because Abort shows the AbortConfirm box, which would block a synchronous call.
        TestSupport.Post(progress, Sub() progress.butAbort.PerformClick())
        Assert.Equal(ResMan.GetString("AbortConfirm"), TestSupport.AnswerMessageBox(DialogResult.Yes))
        ' The window can be closed once the dialog's modal loop has ended.
        WaitModalEnd(progress)
        ' The transfer must still be running, or closing the window would no longer test waiting
        ' for it.
        Assert.True(TestSupport.OnUi(frm, Function() frm.TransferInProgress), "the file was sent before the window was closed")
        ' Posted because Close shows the AbortBeforeDisconnect message.
        TestSupport.Post(frm, Sub() frm.Close())
        Assert.Equal(ResMan.GetString("AbortBeforeDisconnect"), TestSupport.AnswerMessageBox(DialogResult.OK))
        WaitIdle()
        ' The server ends with all 419,430,400 bytes, so the aborted batch finished the file it
        ' was sending.
        Assert.Equal(400L * 1024 * 1024, New FileInfo(Path.Combine(serverDir, "huge.bin")).Length)

        ' Kept before stopping, so the client can still be asked about its connection after the
        ' program has gone.
        Dim client As IMultiXceedFtp = frm.multiXceed
        TestSupport.StopProgram(frm)
        Assert.False(client.IsConnected)
    End Sub
End Class
