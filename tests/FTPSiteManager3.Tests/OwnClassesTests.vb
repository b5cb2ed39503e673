Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

' The jobs that rest on the program's own classes (CLMSystem, Crypto, UCExplorerBrowser, FormLoad, FormAbout),
' each run through the program as it starts, on the local FTP server of servers/start.sh (ftpsm / ftpsm-pass).
Public Class OwnClassesTests

    ''' <summary>
    ''' The password of the server's test user, saved with each site the tests create.
    ''' </summary>
    Private Const Password As String = "ftpsm-pass"

    ' A ribbon button's click, as the mouse gives it.
    Private Shared Sub Click(button As Control)
        ' Control.OnClick is protected, so it is called through reflection. It raises the
        ' control's Click handlers on any control, whether or not that control has PerformClick.
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(button, {EventArgs.Empty})
    End Sub

    Private Shared Function NewName() As String
        ' "Own " followed by eight hex digits of a GUID, so sites saved by other runs never share
        ' the name.
        Return "Own " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    Private Shared Function NewFolder() As String
        ' A new, empty folder under the temp folder with a random name; callers delete it.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "own" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ' The saved site as the program reads it at its start; the running program keeps its own list.
    Private Shared Function LoadedSite(name As String) As DALSATIXHostingServer
        ' Finally puts the live list back even if LoadConnections throws. The result is Nothing
        ' when no saved site has the name.
        Dim live As Collection = g_connections
        Try
            g_connections = New Collection
            LoadConnections()
            Return g_connections.Cast(Of DALSATIXHostingServer).FirstOrDefault(Function(s) s.displayName = name)
        Finally
            g_connections = live
        End Try
    End Function

    Private Shared Sub SaveSite(name As String)
        ' The saved sites are loaded first so that the list handed to SaveConnections holds them
        ' as well as the new one. The new site is keyed by its name in the collection.
        g_connections = New Collection
        LoadConnections()
        g_connections.Add(New DALSATIXHostingServer With {.displayName = name, .host = "127.0.0.1", .port = 2121, .username = "ftpsm", .password = Password,
                                                          .type = ConnectionType.CUSTOM, .authType = AuthenticationType.NONE, .remoteDir = "/"}, name)
        SaveConnections()
        ' The program starts with no site loaded.
        g_connections = New Collection
    End Sub

    Private Shared Sub ForgetSite(name As String)
        g_connections = New Collection
        LoadConnections()
        ' The site is found by display name, and nothing is saved when no site matches, so this
        ' can run after a test has already removed the site.
        Dim site As DALSATIXHostingServer = g_connections.Cast(Of DALSATIXHostingServer).FirstOrDefault(Function(s) s.displayName = name)
        If site IsNot Nothing Then
            ' LoadConnections keys only some entries by name, so the site is removed by its index.
            g_connections.Remove(g_connections.Cast(Of DALSATIXHostingServer).ToList().IndexOf(site) + 1)
            SaveConnections()
        End If
        ' The list is left empty, as SaveSite leaves it.
        g_connections = New Collection
    End Sub

    ' A website-builder project: its start page's thumbnail and the lmftp.ini that names its site.
    Private Shared Function NewProject(site As String) As String
        Dim folder As String = NewFolder()
        ' The project file lists its start page, index.html, under GENERAL.
        File.WriteAllText(Path.Combine(folder, "site.prj"), "GENERAL {" & vbLf & ".\index.html" & vbLf & "}" & vbLf)
        File.WriteAllText(Path.Combine(folder, "index.html"), "<html></html>")
        ' A solid red 120 by 80 picture saved as ~tn_index.png, the thumbnail of index.html. The
        ' browse test checks that its centre is red.
        Using thumbnail As New Bitmap(120, 80)
            Using g As Graphics = Graphics.FromImage(thumbnail)
                g.Clear(Color.Red)
            End Using
            thumbnail.Save(Path.Combine(folder, "~tn_index.png"), Imaging.ImageFormat.Png)
        End Using
        ' DisplayName ties the project to the saved site of that name, which opening the project
        ' then connects to. RemoteFolder sets the site's root.
        File.WriteAllText(Path.Combine(folder, "lmftp.ini"), "[Connection]" & vbLf & "DisplayName=" & site & vbLf & "RemoteFolder=/" & vbLf)
        ' The project file's path is returned; its folder holds everything else and is deleted
        ' along with it.
        Return Path.Combine(folder, "site.prj")
    End Function

    ' File opens the backstage, as its button does.
    Private Shared Sub OpenFile(frm As FormMain)
        TestSupport.OnUi(frm, Sub()
                                  frm.BackstageView1.Show()
                                  frm.BackstageView1.BringToFront()
                              End Sub)
    End Sub

    Private Shared Function Connected(frm As FormMain) As Boolean
        ' multiXceed may be Nothing; AndAlso then skips IsConnected, and the answer is False.
        Return TestSupport.OnUi(frm, Function() frm.multiXceed IsNot Nothing AndAlso frm.multiXceed.IsConnected)
    End Function

    <Fact>
    Public Sub SiteAddedWithAPasswordReadsItBackAfterRestart()
        Dim name As String = NewName()
        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            ' The click is posted rather than run to its end, so the test can go on to find the
            ' dialog it opens.
            TestSupport.Post(frm, Sub() Click(frm.boutonAdd))
            Dim dlg As FormConnection = TestSupport.WaitForForm(Of FormConnection)()
            TestSupport.OnUi(dlg, Sub()
                                      ' The two combos are set by index, then the server's
                                      ' address, port and login are typed in before OK.
                                      dlg.ComboBox1.SelectedIndex = 3
                                      dlg.cbAuthType.SelectedIndex = 0
                                      dlg.txtDisplayName.Text = name
                                      dlg.txtHost.Text = "127.0.0.1"
                                      dlg.txtPort.Text = "2121"
                                      dlg.txtUsername.Text = "ftpsm"
                                      dlg.txtPassword.Text = Password
                                      dlg.ButOK.PerformClick()
                                  End Sub)
            ' The dialog's closing shows that OK accepted the fields.
            Assert.True(TestSupport.WaitUntil(Function() TestSupport.FindForm(Of FormConnection)() Is Nothing))
        Finally
            TestSupport.StopProgram(frm)
        End Try
        Try
            ' Read after the program has stopped. The saved sites are numbered subkeys Connection1
            ' up to the stored count. The one with this display name must appear exactly once, as
            ' Single requires.
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\DALSATIX\GALLETO")
            Dim stored As String = (From i In Enumerable.Range(1, CInt(key.GetValue("count")))
                                    Let c = key.OpenSubKey("Connection" & i)
                                    Where CStr(c.GetValue("displayName")) = name Select CStr(c.GetValue("password"))).Single()
            ' The stored value lacks the typed password, yet LoadedSite gives back the plain text,
            ' so the password is encoded on saving and decoded on loading.
            Assert.DoesNotContain(Password, stored)
            Assert.Equal(Password, LoadedSite(name).password)
        Finally
            ' ForgetSite removes the site from the saved store even when an assertion failed
            ' first.
            ForgetSite(name)
        End Try
    End Sub

    <Fact>
    Public Sub OptionsProxyPasswordIsReadBackAfterRestart()
        ' The saved options are loaded first so that Finally can save them back over the test's
        ' password.
        Dim before As New FtpConfig
        before.Load()
        ' The stored form of the proxy password before the test; the wait below takes its change
        ' as the sign that OK has saved.
        Dim stored As String = GetSetting("DALSATIX FTP Site Manager 3", "Firewall", "firewallPassword", "")
        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            TestSupport.Post(frm, Sub() Click(frm.butOptions))
            Dim dlg As FormConfig = TestSupport.WaitForForm(Of FormConfig)()
            ' The dialog fills its fields after it opens. Waiting for the max file size to show
            ' keeps the typing below from coming before that fill.
            TestSupport.WaitUntil(Function() TestSupport.OnUi(dlg, Function() dlg.txtMaxFileSize.Text) <> "")
            TestSupport.OnUi(dlg, Sub()
                                      ' The non-ASCII letter checks that the password comes back
                                      ' whole after encoding and decoding.
                                      dlg.txtPassword.Text = "proxy pässword"
                                      dlg.butOK.PerformClick()
                                  End Sub)
            Assert.True(TestSupport.WaitUntil(Function() GetSetting("DALSATIX FTP Site Manager 3", "Firewall", "firewallPassword", "") <> stored))
        Finally
            TestSupport.StopProgram(frm)
        End Try
        Try
            ' The stored text lacks "pässword", yet FtpConfig.Load gives back the whole password
            ' exactly.
            Assert.DoesNotContain("pässword", GetSetting("DALSATIX FTP Site Manager 3", "Firewall", "firewallPassword", ""))
            Dim after As New FtpConfig
            after.Load()
            Assert.Equal("proxy pässword", after.firewallPassword)
        Finally
            before.Save()
        End Try
    End Sub

    <Fact>
    Public Sub SiteIsEditedThenRemoved()
        Dim name As String = NewName()
        ' Saved before the program starts, so the program's list shows it.
        SaveSite(name)
        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            ' Properties acts on the site selected in the list.
            TestSupport.OnUi(frm, Sub() frm.listServer.Items.Cast(Of ListViewItem).First(Function(i) i.Text = name).Selected = True)
            TestSupport.Post(frm, Sub() Click(frm.boutonProperties))
            Dim dlg As FormConnection = TestSupport.WaitForForm(Of FormConnection)()
            ' The dialog fills its fields when it is first activated, as a window manager does when it opens.
            TestSupport.OnUi(dlg, Sub() GetType(Form).GetMethod("OnActivated", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(dlg, {EventArgs.Empty}))
            ' Waits until the saved host shows in the dialog, a sign its fields are filled before
            ' the password is changed.
            Assert.True(TestSupport.WaitUntil(Function() TestSupport.OnUi(dlg, Function() dlg.txtHost.Text) = "127.0.0.1"))
            TestSupport.OnUi(dlg, Sub()
                                      dlg.txtPassword.Text = "changed"
                                      dlg.ButOK.PerformClick()
                                  End Sub)
            Assert.True(TestSupport.WaitUntil(Function() TestSupport.FindForm(Of FormConnection)() Is Nothing))
            ' Read on the program's thread, between its own steps.
            Assert.True(TestSupport.WaitUntil(Function() TestSupport.OnUi(frm, Function() LoadedSite(name).password = "changed")))
            ' The site's own port, not the default of its security mode.
            Assert.Equal(2121, TestSupport.OnUi(frm, Function() LoadedSite(name).port))

            ' Remove asks first; Yes removes the site from the list and from the saved sites.
            TestSupport.OnUi(frm, Sub() frm.listServer.Items.Cast(Of ListViewItem).First(Function(i) i.Text = name).Selected = True)
            ' Posted, since the click opens a question the test must answer.
            TestSupport.Post(frm, Sub() Click(frm.boutonRemove))
            Dim yes As Button = Nothing
            Assert.True(TestSupport.WaitUntil(Function()
                                                  ' The message box is found by its form type's name,
                                                  ' and its Yes button is looked up on the box's own
                                                  ' thread. The loop retries until both exist.
                                                  Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                                  yes = If(box Is Nothing, Nothing, TestSupport.OnUi(box, Function() box.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Yes")))
                                                  Return yes IsNot Nothing
                                              End Function))
            TestSupport.OnUi(yes, Sub() yes.PerformClick())
            ' Both the program's list and the saved store are polled, since the Remove click was
            ' only posted.
            Assert.True(TestSupport.WaitUntil(Function() Not TestSupport.OnUi(frm, Function() frm.listServer.Items.Cast(Of ListViewItem).Any(Function(i) i.Text = name))))
            Assert.True(TestSupport.WaitUntil(Function() TestSupport.OnUi(frm, Function() LoadedSite(name) Is Nothing)))
        Finally
            TestSupport.StopProgram(frm)
            ' ForgetSite finds nothing once the test has removed the site, and removes it when the
            ' test stopped earlier.
            ForgetSite(name)
        End Try
    End Sub

    <Fact>
    Public Sub LocalListShowsNamesIconsAndTheSpecialEntries()
        Dim folder As String = NewFolder()
        ' A subfolder, an HTML page and a file with no extension: one of each kind whose icons are
        ' compared below.
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        File.WriteAllText(Path.Combine(folder, "page.html"), "<html></html>")
        File.WriteAllText(Path.Combine(folder, "notes"), "no extension")
        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            Dim rows As ListViewItem() = TestSupport.OnUi(frm, Function()
                                                                   ' Setting CurrentDir fills the local list, which is
                                                                   ' read in the same call.
                                                                   frm.LmSystemCombo1.CurrentDir = folder
                                                                   Return frm.listLocal.Items.Cast(Of ListViewItem).ToArray()
                                                               End Function)
            ' Finds the row with the given text and returns the small image its ImageIndex points
            ' to.
            Dim icon = Function(text As String) TestSupport.OnUi(frm, Function() CType(frm.listLocal.SmallImageList.Images(rows.Single(Function(r) r.Text = text).ImageIndex), Bitmap))
            ' Sorted by ordinal, "." comes before any letter, so ".." leads; the list's own order
            ' doesn't matter.
            Assert.Equal({"..", "notes", "page.html", "sub"}, rows.Select(Function(r) r.Text).OrderBy(Function(t) t, StringComparer.Ordinal))
            ' A folder, an HTML page and a file of no known type each get their own picture.
            Dim pictures As String() = {"sub", "page.html", "notes"}.Select(Function(t) PixelsOf(icon(t))).ToArray()
            ' Three distinct pixel strings mean three different pictures.
            Assert.Equal(3, pictures.Distinct().Count())

            ' The desktop lists My Documents and My Computer by their names, with their own icons.
            rows = TestSupport.OnUi(frm, Function()
                                             frm.LmSystemCombo1.CurrentDir = "<DESKTOP>"
                                             Return frm.listLocal.Items.Cast(Of ListViewItem).ToArray()
                                         End Function)
            ' The documents folder is listed by the last part of its path.
            Assert.Equal(1, rows.Single(Function(r) r.Text = Path.GetFileName(Environment.GetFolderPath(Environment.SpecialFolder.Personal))).ImageIndex)
            Assert.Equal(2, rows.Single(Function(r) r.Text = ResMan.GetString("MyComputer")).ImageIndex)
            ' m_text is read late bound, since the combo's Items holds Objects; its first item
            ' names the desktop folder.
            Assert.Equal(Path.GetFileName(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)),
                         TestSupport.OnUi(frm, Function() frm.LmSystemCombo1.ComboBox1.Items(0).m_text))
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(folder, True)
        End Try
    End Sub

    Private Shared Function PixelsOf(image As Bitmap) As String
        ' Lists each pixel's ARGB value, row by row, joined with commas. Two images of the same
        ' size give the same string only when every pixel matches.
        Return String.Join(",", From y In Enumerable.Range(0, image.Height) From x In Enumerable.Range(0, image.Width) Select image.GetPixel(x, y).ToArgb())
    End Function

    ' Not connected, both transfer arrows are disabled and drawn grayed: the upload arrow given the download icon is
    ' drawn as the download arrow is.
    <Fact>
    Public Sub DisabledArrowIsGrayedWithTheIconItIsGiven()
        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            ' Draws the button, as it is shown, into a bitmap of its own size and returns its
            ' pixels.
            Dim picture = Function(button As LMButtonXP) TestSupport.OnUi(frm, Function()
                                                                                   Using image As New Bitmap(button.Width, button.Height)
                                                                                       button.DrawToBitmap(image, New Rectangle(0, 0, button.Width, button.Height))
                                                                                       Return PixelsOf(image)
                                                                                   End Using
                                                                               End Function)
            ' Both arrows must be disabled, or the comparison below would test enabled drawing
            ' instead of grayed drawing.
            Assert.False(TestSupport.OnUi(frm, Function() frm.butUploadXP.Enabled OrElse frm.butDownloadXP.Enabled))
            Dim upload As String = picture(frm.butUploadXP)
            TestSupport.OnUi(frm, Sub() frm.butUploadXP.ImageIndex = frm.butDownloadXP.ImageIndex)
            ' A new icon changes the disabled picture, so the icon shows through the graying; with
            ' the same icon, both arrows are then drawn alike.
            Assert.NotEqual(upload, picture(frm.butUploadXP))
            Assert.Equal(picture(frm.butDownloadXP), picture(frm.butUploadXP))
        Finally
            TestSupport.StopProgram(frm)
        End Try
    End Sub

    <Fact>
    Public Sub LocalComboParentCommandGoesUpOneFolder()
        Dim desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        Dim name As String = "own" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The folders are made on the real desktop so the combo can go up from them; Finally
        ' removes them.
        Directory.CreateDirectory(Path.Combine(desktop, name, "sub"))
        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            Dim parentOf = Function(folder As String) TestSupport.OnUi(frm, Function()
                                                                             ' Sets the folder, goes up one level and returns
                                                                             ' where the combo now is.
                                                                             frm.LmSystemCombo1.CurrentDir = folder
                                                                             frm.LmSystemCombo1.ChangeToParentDir()
                                                                             Return frm.LmSystemCombo1.CurrentDir
                                                                         End Function)
            ' A folder on the drive goes up to the drive's root, a desktop folder's subfolder up to that folder (the
            ' combo joins desktop folders with "\").
            Assert.Equal("/", parentOf("/tmp"))
            ' The parent of a desktop subfolder comes back with a trailing "\".
            Assert.Equal(desktop & "\" & name & "\", parentOf(desktop & "\" & name & "\sub"))
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Path.Combine(desktop, name), True)
        End Try
    End Sub

    <Fact>
    Public Sub LocalFileOpensWithTheDesktopsOpener()
        Dim folder As String = NewFolder()
        Dim file As String = Path.Combine(folder, "notes.txt")
        IO.File.WriteAllText(file, "text")
        Dim bin As String = NewFolder()
        ' PATH is kept so Finally can put it back, whatever the opener's setup did to it.
        Dim pathBefore As String = Environment.GetEnvironmentVariable("PATH")
        ' opened names a file that, as the assertions read it, ends up holding the path that was
        ' opened.
        Dim opened As String = TestSupport.Opener(bin)
        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            TestSupport.OnUi(frm, Sub()
                                      frm.LmSystemCombo1.CurrentDir = folder
                                      Dim row As ListViewItem = frm.listLocal.Items.Cast(Of ListViewItem).Single(Function(r) r.Text = "notes.txt")
                                      row.Selected = True
                                      row.Focused = True
                                      ' The open command acts on the selected and focused row,
                                      ' here notes.txt.
                                      Click(frm.contextualBoutonExecuteLocal)
                                  End Sub)
            Assert.True(TestSupport.WaitUntil(Function() IO.File.Exists(opened) AndAlso IO.File.ReadAllText(opened) <> ""))
            ' The opener was given the file's full path.
            Assert.Equal(file, IO.File.ReadAllText(opened))
        Finally
            TestSupport.StopProgram(frm)
            Environment.SetEnvironmentVariable("PATH", pathBefore)
            Directory.Delete(folder, True)
            Directory.Delete(bin, True)
        End Try
    End Sub

    <Fact>
    Public Sub BrowseInTheSiteDialogPicksALocalFolder()
        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            TestSupport.Post(frm, Sub() Click(frm.boutonAdd))
            Dim dlg As FormConnection = TestSupport.WaitForForm(Of FormConnection)()
            TestSupport.OnUi(dlg, Sub() dlg.ComboBox1.SelectedIndex = 3)
            ' Posted, since the Browse button shows a picker the test must work through.
            TestSupport.Post(dlg, Sub() dlg.butBrowse.PerformClick())
            Dim picker As Form = Nothing
            Assert.True(TestSupport.WaitUntil(Function()
                                                  ' The picker is any visible form other than the main
                                                  ' window and the site dialog.
                                                  picker = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso TypeOf f IsNot FormMain AndAlso TypeOf f IsNot FormConnection)
                                                  Return picker IsNot Nothing
                                              End Function))
            ' The documents folder is picked in the folder tree, then OK.
            TestSupport.OnUi(picker, Sub()
                                         ' The tree and the OK button may sit inside panels, so
                                         ' every control below the picker is searched.
                                         Dim tree As TreeView = AllControls(picker).OfType(Of TreeView).Single()
                                         tree.SelectedNode = AllNodes(tree.Nodes).First(Function(n) n.Text = "Personal")
                                         AllControls(picker).OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                                     End Sub)
            Assert.True(TestSupport.WaitUntil(Function() TestSupport.OnUi(dlg, Function() dlg.txtLocalDir.Text) <> ""))
            ' Picking that node fills the local folder field with the documents folder's full
            ' path.
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal), TestSupport.OnUi(dlg, Function() dlg.txtLocalDir.Text))
            TestSupport.OnUi(dlg, Sub() dlg.ButQuit.PerformClick())
            ' The main window is closed only once the dialog's own loop has ended.
            Assert.True(TestSupport.WaitUntil(Function() TestSupport.FindForm(Of FormConnection)() Is Nothing))
        Finally
            TestSupport.StopProgram(frm)
        End Try
    End Sub

    Private Shared Function AllControls(parent As Control) As IEnumerable(Of Control)
        ' Depth first, each control before its children, down every level.
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Private Shared Function AllNodes(nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        ' The same walk over tree nodes; only nodes already created are visited.
        Return nodes.Cast(Of TreeNode).SelectMany(Function(n) {n}.Concat(AllNodes(n.Nodes)))
    End Function

    <Fact>
    Public Sub BrowseTabListsProjectsWithThumbnailsAndOpensTheirSite()
        Dim name As String = NewName()
        SaveSite(name)
        Dim project As String = NewProject(name)
        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            ' The project's folder is picked in the tree, from the root down, as the user opens it.
            Dim folder As String = Path.GetDirectoryName(project)
            OpenFile(frm)
            TestSupport.OnUi(frm, Sub()
                                      frm.ribTabControlOpen.SelectedTabPage = frm.TabPage2
                                      Dim tree As TreeView = frm.UcExplorerBrowser1.TreeView1
                                      ' The walk starts at the root node, the one tagged "/".
                                      Dim node As TreeNode = tree.Nodes.Cast(Of TreeNode).Single(Function(n) CStr(n.Tag) = "/")
                                      ' The temp path starts with "/", so "/tmp/own1a2b3c4d"
                                      ' splits into "", "tmp", "own1a2b3c4d", and Skip drops the
                                      ' empty part. Each node is expanded before its children are
                                      ' searched, so the children are there.
                                      For Each part As String In folder.Split("/"c).Skip(1)
                                          node.Expand()
                                          node = node.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = part)
                                      Next
                                      tree.SelectedNode = node
                                  End Sub)
            Dim items As ListViewItem() = TestSupport.OnUi(frm, Function() frm.ListView1.Items.Cast(Of ListViewItem).ToArray())
            ' The folder holds a single project, shown by its file name without the extension.
            Assert.Equal({"site"}, items.Select(Function(i) i.Text))
            Dim thumbnail As Bitmap = TestSupport.OnUi(frm, Function() CType(frm.ImageListBrowse.Images(items(0).ImageIndex), Bitmap))
            ' The centre pixel must be close to the red the thumbnail was painted with, so the
            ' item's image is the project's thumbnail.
            Dim middle As Color = thumbnail.GetPixel(thumbnail.Width \ 2, thumbnail.Height \ 2)
            Assert.True(middle.R > 200 AndAlso middle.G < 60 AndAlso middle.B < 60, middle.ToString())

            TestSupport.OnUi(frm, Sub() items(0).Selected = True)
            ' Open, with the project selected, connects to the site named in its lmftp.ini.
            TestSupport.Post(frm, Sub() Click(frm.ribButOpenOK))
            Assert.True(TestSupport.WaitUntil(Function() Connected(frm)))
        Finally
            TestSupport.StopProgram(frm)
            ForgetSite(name)
            Directory.Delete(Path.GetDirectoryName(project), True)
        End Try
    End Sub

    <Fact>
    Public Sub RecentProjectIsListedAndOpensItsSite()
        Dim name As String = NewName()
        SaveSite(name)
        Dim project As String = NewProject(name)
        ' Fichier1 of the builder's recent-files key is set to the project, and its old value is
        ' kept for Finally.
        Dim history As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\DALSATIX\Web Creator Pro 6\HistoriqueFichiers")
        Dim previous As Object = history.GetValue("Fichier1")
        history.SetValue("Fichier1", project)
        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            OpenFile(frm)
            ' The recent item is found by its Tag, the project path, and is named after the
            ' project file.
            Dim item As ListViewItem = TestSupport.OnUi(frm, Function() frm.ListViewRecent.Items.Cast(Of ListViewItem).Single(Function(i) CStr(i.Tag) = project))
            Assert.Equal("site", item.Text)
            TestSupport.OnUi(frm, Sub()
                                      ' The first tab is selected so that Open uses the recent
                                      ' list's selection.
                                      frm.ribTabControlOpen.SelectedTabPage = frm.ribTabControlOpen.TabPages(0)
                                      item.Selected = True
                                  End Sub)
            TestSupport.Post(frm, Sub() Click(frm.ribButOpenOK))
            Assert.True(TestSupport.WaitUntil(Function() Connected(frm)))
        Finally
            TestSupport.StopProgram(frm)
            ' Under Mono the program's closing of its own key to the history ends this one too.
            history = Registry.CurrentUser.CreateSubKey("Software\DALSATIX\Web Creator Pro 6\HistoriqueFichiers")
            ' DeleteValue with False does not throw when the value is gone; a value that was
            ' missing before is removed rather than set.
            If previous Is Nothing Then history.DeleteValue("Fichier1", False) Else history.SetValue("Fichier1", previous)
            ForgetSite(name)
            Directory.Delete(Path.GetDirectoryName(project), True)
        End Try
    End Sub

    <Fact>
    Public Sub RecentProjectsOfBothHistoriesAreAllListed()
        ' Four projects, each in its own folder; their site names are not saved, since only the
        ' listing is checked.
        Dim projects As String() = Enumerable.Range(0, 4).Select(Function(i) NewProject(NewName())).ToArray()
        ' Two projects in the website builder's history, two in the mobile one's.
        Dim histories = Function() {Registry.CurrentUser.CreateSubKey("Software\DALSATIX\Web Creator Pro 6\HistoriqueFichiers"),
                                    Registry.CurrentUser.CreateSubKey("Software\DALSATIX\Mobile Creator 1\HistoriqueFichiers")}
        ' Item i goes to history i \ 2 and entry Fichier(i Mod 2 + 1): i = 0 and 1 fill Fichier1
        ' and Fichier2 of the first history, and i = 3 fills Fichier2 of the second. The old
        ' values are kept in the same order.
        Dim previous As Object() = Enumerable.Range(0, 4).Select(Function(i) histories()(i \ 2).GetValue("Fichier" & (i Mod 2 + 1))).ToArray()
        For i As Integer = 0 To 3
            histories()(i \ 2).SetValue("Fichier" & (i Mod 2 + 1), projects(i))
        Next
        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            Dim listed As String() = TestSupport.OnUi(frm, Function() frm.ListViewRecent.Items.Cast(Of ListViewItem).Select(Function(i) CStr(i.Tag)).ToArray())
            ' Each of the four paths must be among the Tags, whatever the order.
            Assert.All(projects, Sub(p) Assert.Contains(p, listed))
        Finally
            TestSupport.StopProgram(frm)
            ' Opened anew: under Mono the program's closing of its own keys ends the others to the same history.
            For i As Integer = 0 To 3
                If previous(i) Is Nothing Then histories()(i \ 2).DeleteValue("Fichier" & (i Mod 2 + 1), False) Else histories()(i \ 2).SetValue("Fichier" & (i Mod 2 + 1), previous(i))
                Directory.Delete(Path.GetDirectoryName(projects(i)), True)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub AboutShowsTheNameAndVersion()
        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            TestSupport.Post(frm, Sub() Click(frm.butAbout))
            Dim about As FormAbout = TestSupport.WaitForForm(Of FormAbout)()
            Assert.Equal(ResMan.GetString("RES_APPNAME"), TestSupport.OnUi(about, Function() about.lblName.Text))
            ' The program's version, as Application.ProductVersion gives it inside the program.
            Dim version As String = GetType(FormMain).Assembly.GetCustomAttribute(Of AssemblyInformationalVersionAttribute)().InformationalVersion
            Dim text As String = TestSupport.OnUi(about, Function() about.lblVersion.Text)
            ' Contains allows for text around the version in the label.
            Assert.Contains(version, text)
            ' Shown whole, with its service pack.
            Assert.True(TestSupport.OnUi(about, Function() TextRenderer.MeasureText(text, about.lblVersion.Font).Width <= about.lblVersion.Width), text)
            TestSupport.OnUi(about, Sub() about.butOK.PerformClick())
            ' Closing the dialog with OK must remove it from the open forms.
            Assert.True(TestSupport.WaitUntil(Function() TestSupport.FindForm(Of FormAbout)() Is Nothing))
        Finally
            TestSupport.StopProgram(frm)
        End Try
    End Sub

    <Fact>
    Public Sub SplashShowsAtStartAndClosesWhenTheMainWindowLoads()
        Dim seen As Boolean = False
        Dim watching As Boolean = True
        Dim watcher As New Threading.Thread(Sub()
                                                ' Polls the open forms every 10 ms from its own
                                                ' thread until a visible FormLoad is seen or the
                                                ' test stops watching. ToArray copies the list
                                                ' first, since the program's thread may open or
                                                ' close forms meanwhile.
                                                While watching AndAlso Not seen
                                                    seen = Application.OpenForms.Cast(Of Form).ToArray().Any(Function(f) TypeOf f Is FormLoad AndAlso f.Visible)
                                                    Threading.Thread.Sleep(10)
                                                End While
                                            End Sub)
        ' Started before the program, so the splash can be seen while StartProgram runs.
        watcher.Start()
        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            ' Once the program is up, the watcher is told to stop, and Join waits for its last
            ' look before seen is read.
            watching = False
            watcher.Join()
            Assert.True(seen)
            ' After start, the splash must go away on its own.
            Assert.True(TestSupport.WaitUntil(Function() TestSupport.FindForm(Of FormLoad)() Is Nothing))
        Finally
            TestSupport.StopProgram(frm)
        End Try
    End Sub

End Class
