Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Threading.Tasks

' The program's FTP/FTPS jobs, through FormMain and MultiXceedFtp as the program joins them, on the local vsftpd that
' servers/start.sh starts: FTPSM_FTP_HOST (127.0.0.1), plain and explicit FTPS on FTPSM_FTP_PORT (2121), implicit FTPS
' on FTPSM_FTPS_PORT (9990), user FTPSM_USER / FTPSM_PASSWORD whose FTP root is FTPSM_HOME (/srv/ftpsm).
Public Class FtpJobsTests

    ''' <summary>
    ''' Reads a setting from the environment. An unset variable and one set to an empty string both
    ''' give the fallback, so a blank export still leaves the default.
    ''' </summary>
    Private Shared Function Env(name As String, fallback As String) As String
        Dim v As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(v), fallback, v)
    End Function

    ''' <summary>
    ''' These are read once, when the class is first used. A port variable that is not a whole
    ''' number makes CInt throw there, and that failure then surfaces as a
    ''' TypeInitializationException in every test of the class.
    ''' </summary>
    Private Shared ReadOnly Host As String = Env("FTPSM_FTP_HOST", "127.0.0.1")
    Private Shared ReadOnly FtpPort As Integer = CInt(Env("FTPSM_FTP_PORT", "2121"))
    Private Shared ReadOnly FtpsPort As Integer = CInt(Env("FTPSM_FTPS_PORT", "9990"))
    Private Shared ReadOnly User As String = Env("FTPSM_USER", "ftpsm")
    Private Shared ReadOnly Password As String = Env("FTPSM_PASSWORD", "ftpsm-pass")
    Private Shared ReadOnly Home As String = Env("FTPSM_HOME", "/srv/ftpsm")

    ''' <summary>
    ''' The implicit modes go to the implicit FTPS port and every other mode to the plain one. With
    ''' the defaults, TLS_IMPLICIT gets 9990, while NONE and TLS_EXPLICIT get 2121.
    ''' </summary>
    Private Shared Function Site(auth As AuthenticationType, Optional remoteDir As String = "/") As DALSATIXHostingServer
        Dim implicit As Boolean = auth = AuthenticationType.TLS_IMPLICIT OrElse auth = AuthenticationType.SSL_IMPLICIT
        Return New DALSATIXHostingServer With {.displayName = "FTP test", .host = Host, .port = If(implicit, FtpsPort, FtpPort), .username = User,
                                               .password = Password, .authType = auth, .remoteDir = remoteDir, .useFirewall = 0}
    End Function

    ''' <summary>A fresh folder in the FTP user's home holding the given files ("a/b.txt"); its name is returned.</summary>
    Private Shared Function RemoteTree(ParamArray files As String()) As String
        ' The name is "t" followed by the first eight hex digits of a new GUID, so concurrent or
        ' leftover runs get separate folders. Since the FTP root is Home, the server shows this
        ' folder as "/" & name.
        Dim name As String = "t" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Directory.CreateDirectory(Path.Combine(Home, name))
        For Each f In files
            Dim full As String = Path.Combine(Home, name, f)
            ' A nested path such as "a/b.txt" needs its parent folders made first. For a file at
            ' the top, the parent is the new folder itself, and creating a folder that exists does
            ' nothing.
            Directory.CreateDirectory(Path.GetDirectoryName(full))
            File.WriteAllText(full, "content of " & f)
        Next
        ' The server writes as the FTP user.
        Using p As Process = Process.Start(New ProcessStartInfo("chown", "-R " & User & " " & Path.Combine(Home, name)) With {.UseShellExecute = False})
            ' Waiting makes sure ownership has changed before the test logs in and writes through
            ' the server.
            p.WaitForExit()
        End Using
        Return name
    End Function

    ''' <summary>
    ''' Maps a server path under the test folder to the disk: Remote(name, "site/index.html") is
    ''' Home/name/site/index.html. With no sub-path, Path.Combine drops the empty part and gives the
    ''' folder itself.
    ''' </summary>
    Private Shared Function Remote(name As String, Optional sub_ As String = "") As String
        Return Path.Combine(Home, name, sub_)
    End Function

    ''' <summary>
    ''' Calls a form member by name, public or not, so event handlers run without their controls
    ''' being clicked. GetMethod finds a method by name alone: an overloaded name makes it throw,
    ''' and a missing name gives Nothing, which then fails on Invoke.
    ''' </summary>
    Private Shared Function Invoke(frm As FormMain, method As String, ParamArray args As Object()) As Object
        Return GetType(FormMain).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(frm, args)
    End Function

    ''' <summary>
    ''' GetField on the object's own type with these flags does not see private fields declared on a
    ''' base class, so the field must be declared on the runtime type itself.
    ''' </summary>
    Private Shared Function Field(Of T)(o As Object, name As String) As T
        Return CType(o.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(o), T)
    End Function

    ''' <summary>
    ''' The names the remote list shows, in list order, including ".." when the list has it, as the
    ''' delete test expects.
    ''' </summary>
    Private Shared Function RemoteNames(frm As FormMain) As String()
        Return TestSupport.OnUi(frm, Function() frm.listServer.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
    End Function

    Private Shared Function RemoteDir(frm As FormMain) As String
        Return TestSupport.OnUi(frm, Function() frm.cboRemoteDir.Text)
    End Function

    Private Shared Sub Connect(frm As FormMain, con As DALSATIXHostingServer)
        ' The security mode is the assertion message, so a failure in a loop over modes names the
        ' mode that failed. Both the form's answer and the live connection state are checked.
        Assert.True(TestSupport.OnUi(frm, Function() frm.EstablishConnection(con)), con.authType.ToString())
        Assert.True(frm.multiXceed.IsConnected, con.authType.ToString())
    End Sub

    ''' <summary>Selects and focuses the remote items named, as clicks do.</summary>
    Private Shared Sub SelectRemote(frm As FormMain, ParamArray names As String())
        TestSupport.OnUi(frm, Sub()
                                  ' Multi-selection is turned on so several names can be picked at
                                  ' once, and the old selection is cleared so earlier picks don't
                                  ' linger. Every match is also focused, so the focused item ends
                                  ' up as the last match in list order. With one name it is that
                                  ' item, which the rename step relies on.
                                  frm.listServer.MultiSelect = True
                                  frm.listServer.SelectedItems.Clear()
                                  For Each i As ListViewItem In frm.listServer.Items
                                      If names.Contains(i.Text) Then
                                          i.Selected = True
                                          i.Focused = True
                                      End If
                                  Next
                              End Sub)
    End Sub

    ''' <summary>A double click on a remote item (a folder is entered, ".." goes up).</summary>
    Private Shared Sub Activate(frm As FormMain, name As String)
        SelectRemote(frm, name)
        ' The list is passed as sender and EventArgs.Empty as the event, as the list's own
        ' activation would pass them. The handler then works from the selection just made.
        TestSupport.OnUi(frm, Sub() Invoke(frm, "listServer_ItemActivate", frm.listServer, EventArgs.Empty))
    End Sub

    ''' <summary>Runs a batch as TransferUpload/TransferDownload do: the transfers are attached children of one task.</summary>
    Private Shared Sub Batch(work As Action)
        ' Task.Factory.StartNew with TaskCreationOptions.None lets child tasks created with
        ' AttachedToParent join this task, which Task.Run would forbid. Wait therefore returns
        ' only once every transfer of the batch has ended, or after two minutes.
        Task.Factory.StartNew(work, CancellationToken.None, TaskCreationOptions.None, TaskScheduler.Default).Wait(TimeSpan.FromMinutes(2))
    End Sub

    Private Shared Function FileEntry(filename As String, fullpath As String) As DirEntry
        ' For an upload, fullpath is the local file. For a download, the tests pass Nothing, or
        ' the local target when a file is opened.
        Return New DirEntry With {.dType = DirEntryType.DET_FILE, .filename = filename, .fullpath = fullpath}
    End Function

    ''' <summary>Starts the program with the number of connections per site set (the options' transfers at once).</summary>
    Private Shared Function Start(Optional connections As Integer = 1) As FormMain
        Dim frm As FormMain = TestSupport.StartProgram()
        ' The count is taken when a connection is made, so setting it after the program has
        ' started still applies to the next Connect. DisconnectClosesEveryConnection sets 3 this
        ' way and then finds three connected clients.
        g_ftpConfig.nbTransferString = CStr(connections)
        ' Settings other runs may have saved: no disconnect prompt.
        g_ftpConfig.confirmDisconnect = 0
        Return frm
    End Function

    <Fact>
    Public Sub ConnectsWithEverySecurityChoiceAndRefusesAWrongPassword()
        Dim name As String = RemoteTree("index.html")
        Dim frm As FormMain = Nothing
        Try
            frm = Start()
            ' Each mode connects, lands in the test folder and lists it, then disconnects so the
            ' next mode starts from no connection.
            For Each auth In {AuthenticationType.NONE, AuthenticationType.TLS_EXPLICIT, AuthenticationType.TLS_IMPLICIT,
                              AuthenticationType.SSL_EXPLICIT, AuthenticationType.SSL_IMPLICIT}
                Connect(frm, Site(auth, "/" & name))
                Assert.IsType(Of MultiXceedFtp)(frm.multiXceed)
                Assert.Equal("/" & name, RemoteDir(frm))
                Assert.Contains("index.html", RemoteNames(frm))
                TestSupport.OnUi(frm, Sub() Invoke(frm, "Disconnect", False, False))
            Next

            ' As EstablishConnection does, short of its message box.
            Dim ftp As New MultiXceedFtp(frm)
            Dim wrong As DALSATIXHostingServer = Site(AuthenticationType.TLS_EXPLICIT)
            wrong.password = "not-" & Password
            ftp.SetConnection(wrong)
            Dim result = ftp.Connect()
            ' 530 is the FTP reply for a refused login, and after it the client is left
            ' unconnected.
            Assert.Equal(2, result.Key)
            Assert.Contains("530", result.Value)
            Assert.False(ftp.IsConnected)
            ' A connection that fails with an error (here no site: a name the saved sites lack) is no success.
            Assert.False(TestSupport.OnUi(frm, Function() frm.EstablishConnection(Nothing, False)))
        Finally
            TestSupport.StopProgram(frm)
            ' Removes the test folder and everything below it, whatever the test renamed or added
            ' there.
            Directory.Delete(Remote(name), True)
        End Try
    End Sub

    ' The server's certificate (trusted by servers/ftp.sh) names 127.0.0.1: reached as localhost, TLS and SSL refuse
    ' it, while plain FTP, which has no certificate, still connects.
    <Fact>
    Public Sub RefusesACertificateThatDoesNotNameTheServer()
        Dim frm As FormMain = Nothing
        Try
            frm = Start()
            For Each auth In {AuthenticationType.NONE, AuthenticationType.TLS_EXPLICIT, AuthenticationType.TLS_IMPLICIT,
                              AuthenticationType.SSL_EXPLICIT, AuthenticationType.SSL_IMPLICIT}
                Dim con As DALSATIXHostingServer = Site(auth)
                con.host = "localhost"
                ' As EstablishConnection does, short of its message box.
                Dim ftp As New MultiXceedFtp(frm)
                ftp.SetConnection(con)
                ' Compares two truths: the connect succeeds (key 0) exactly when the mode is NONE.
                ' For TLS_EXPLICIT the connect is refused, both sides are False and the assertion
                ' holds; a TLS mode that connected would make it fail.
                Assert.True((ftp.Connect().Key = 0) = (auth = AuthenticationType.NONE), auth.ToString())
                ftp.Disconnect()
            Next
        Finally
            TestSupport.StopProgram(frm)
        End Try
    End Sub

    <Fact>
    Public Sub BrowsesByEnteringGoingUpTheFolderComboAndBack()
        Dim name As String = RemoteTree("a/b/deep.txt", "a/top.txt")
        Dim frm As FormMain = Nothing
        Try
            frm = Start()
            Connect(frm, Site(AuthenticationType.NONE))
            Activate(frm, name)
            Assert.Equal("/" & name, RemoteDir(frm))
            ' Each activation enters a folder of the current one, so the path grows by one part:
            ' /name, /name/a, /name/a/b. ".." then drops the last part.
            Activate(frm, "a")
            Assert.Equal("/" & name & "/a", RemoteDir(frm))
            Assert.Contains("top.txt", RemoteNames(frm))
            Activate(frm, "b")
            Assert.Equal("/" & name & "/a/b", RemoteDir(frm))
            Assert.Contains("deep.txt", RemoteNames(frm))
            Activate(frm, "..")
            Assert.Equal("/" & name & "/a", RemoteDir(frm))

            TestSupport.OnUi(frm, Sub()
                                      ' Setting SelectedItem in code does not raise
                                      ' SelectionChangeCommitted, which comes only from a user's
                                      ' choice, so the handler is called by hand.
                                      frm.cboRemoteDir.SelectedItem = "/" & name
                                      Invoke(frm, "cboRemoteDir_SelectionChangeCommitted", frm.cboRemoteDir, EventArgs.Empty)
                                  End Sub)
            Assert.Equal("/" & name, RemoteDir(frm))
            Assert.Contains("a", RemoteNames(frm))

            ' The button returns to the folder shown before the combo's jump, /name/a, rather than
            ' to the parent of /name, as the two assertions show.
            TestSupport.OnUi(frm, Sub() Invoke(frm, "butUpDirRemoteXP1_Click", Nothing, EventArgs.Empty))
            Assert.Equal("/" & name & "/a", RemoteDir(frm))
            Assert.Contains("b", RemoteNames(frm))
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Remote(name), True)
        End Try
    End Sub

    <Fact>
    Public Sub RefreshShowsWhatChangedOnTheServer()
        Dim name As String = RemoteTree("old.txt")
        Dim frm As FormMain = Nothing
        Try
            frm = Start()
            Connect(frm, Site(AuthenticationType.TLS_EXPLICIT, "/" & name))
            Assert.DoesNotContain("new.txt", RemoteNames(frm))
            ' The file is written on the disk behind the server, not through FTP, so the list can
            ' only learn of it by asking the server again.
            File.WriteAllText(Remote(name, "new.txt"), "new")
            TestSupport.OnUi(frm, Sub() Invoke(frm, "contextualBoutonRefreshServer_Click", Nothing, EventArgs.Empty))
            Assert.Contains("new.txt", RemoteNames(frm))
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Remote(name), True)
        End Try
    End Sub

    <Fact>
    Public Sub CreatesRenamesAndDeletesRemoteFilesAndFolders()
        Dim name As String = RemoteTree("file.txt", "full/sub/deep.txt", "full/top.txt")
        Dim frm As FormMain = Nothing
        Try
            frm = Start()
            Connect(frm, Site(AuthenticationType.NONE, "/" & name))
            TestSupport.OnUi(frm, Sub() Invoke(frm, "newFolderServer"))
            ' The new folder's name is checked on the disk, under the folder the site opened in.
            Assert.True(Directory.Exists(Remote(name, "New folder")))

            ' Each pair holds the shown name and the new one: the folder made above is renamed
            ' first, then a file.
            For Each pair In {({"New folder", "renamed"}), ({"file.txt", "renamed.txt"})}
                SelectRemote(frm, pair(0))
                TestSupport.OnUi(frm, Sub()
                                          ' The focused item is the one SelectRemote just picked.
                                          ' LabelEditEventArgs carries its index with the new
                                          ' text, as the list passes them after an in-place edit.
                                          Dim index As Integer = frm.listServer.FocusedItem.Index
                                          Invoke(frm, "listServer_AfterLabelEdit", frm.listServer, New LabelEditEventArgs(index, pair(1)))
                                      End Sub)
            Next
            Assert.True(Directory.Exists(Remote(name, "renamed")))
            Assert.True(File.Exists(Remote(name, "renamed.txt")))
            Assert.False(File.Exists(Remote(name, "file.txt")))

            ' The delete button's work once confirmed, as its progress window runs it: a folder with contents goes
            ' deepest first.
            TestSupport.OnUi(frm, Sub() Invoke(frm, "RefreshRemoteFiles"))
            ' The three names are every entry left in the test folder after the renames, so
            ' deleting them must empty it.
            SelectRemote(frm, "renamed", "renamed.txt", "full")
            Dim col As New Collection
            TestSupport.OnUi(frm, Sub()
                                      For Each item As ListViewItem In frm.listServer.SelectedItems
                                          col.Add(item)
                                      Next
                                  End Sub)
            ' The delete runs off the form's thread, as its progress window would run it, and the
            ' test waits for it to end.
            Task.Run(Sub() frm.multiXceed.DeleteFiles(col, Nothing)).Wait()
            Assert.Empty(Directory.GetFileSystemEntries(Remote(name)))
            TestSupport.OnUi(frm, Sub() Invoke(frm, "RefreshRemoteFiles"))
            ' Once the folder is empty, only the ".." entry is left.
            Assert.Equal({".."}, RemoteNames(frm))
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Remote(name), True)
        End Try
    End Sub

    <Fact>
    Public Sub UploadsAndDownloadsFilesAndFoldersWithProgress()
        Dim name As String = RemoteTree()
        Dim local As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(local, "up", "site"))
        ' Each value i Mod 251 is at most 250, so CByte never overflows. The assertion below
        ' compares all three million bytes.
        Dim big As Byte() = Enumerable.Range(0, 3000000).Select(Function(i) CByte(i Mod 251)).ToArray()
        File.WriteAllBytes(Path.Combine(local, "up", "big.bin"), big)
        File.WriteAllText(Path.Combine(local, "up", "site", "index.html"), "<html></html>")
        Dim frm As FormMain = Nothing
        Try
            frm = Start()
            Connect(frm, Site(AuthenticationType.TLS_IMPLICIT, "/" & name))
            ' The folder entry comes before the file inside it. The file's name "site\index.html"
            ' is given with a backslash, and the check below finds it at site/index.html on the
            ' server.
            Dim col As New Collection From {
                New DirEntry With {.dType = DirEntryType.DET_DIRECTORY, .filename = "site", .fullpath = Path.Combine(local, "up", "site")},
                FileEntry("big.bin", Path.Combine(local, "up", "big.bin")),
                FileEntry("site\index.html", Path.Combine(local, "up", "site", "index.html"))}
            Batch(Sub() frm.multiXceed.UploadFiles(col, New Dictionary(Of String, String)))
            Assert.Equal(big, File.ReadAllBytes(Remote(name, "big.bin")))
            Assert.Equal("<html></html>", File.ReadAllText(Remote(name, "site/index.html")))
            ' The form's running total counts the bytes sent, so after the batch it holds at least
            ' the large file's length.
            Assert.True(Field(Of Long)(frm, "m_totalTransfered") >= big.Length)

            ' The destination ends in "/" so that joining it to a name, as the assertions below
            ' do, gives a path inside the folder.
            Dim down As String = Path.Combine(local, "down") & "/"
            Directory.CreateDirectory(down)
            ' Download entries name the remote files relative to the site's folder and carry no
            ' local path. The folder entry has site made locally, where index.html then lands.
            Dim back As New Collection From {
                New DirEntry With {.dType = DirEntryType.DET_DIRECTORY, .filename = "site"},
                FileEntry("big.bin", Nothing), FileEntry("site/index.html", Nothing)}
            Batch(Sub() frm.multiXceed.DownloadFiles(back, New Dictionary(Of String, String), down))
            Assert.Equal(big, File.ReadAllBytes(down & "big.bin"))
            Assert.Equal("<html></html>", File.ReadAllText(down & "site/index.html"))
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Remote(name), True)
            Directory.Delete(local, True)
        End Try
    End Sub

    <Fact>
    Public Sub OpensARemoteFileByDownloadingItFirst()
        Dim name As String = RemoteTree("readme.txt")
        Dim target As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        Dim frm As FormMain = Nothing
        Try
            frm = Start()
            Connect(frm, Site(AuthenticationType.SSL_EXPLICIT, "/" & name))
            ' As StartExecute does with the entry ExecuteShellAction queued.
            Dim result As Boolean = frm.multiXceed.ExecuteFile(FileEntry("readme.txt", target)).Result
            Assert.True(result)
            Assert.Equal("content of readme.txt", File.ReadAllText(target))
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Remote(name), True)
            File.Delete(target)
        End Try
    End Sub

    <Fact>
    Public Sub AbortStopsARunningTransferAndTheSiteStaysUsable()
        Dim name As String = RemoteTree("small.txt")
        ' 4L * 1024 * 1024 * 1024 is 4,294,967,296 bytes; the L keeps the product a Long, since in
        ' Integer it would overflow. SetLength gives the file that size without the test writing
        ' any of its content.
        Using f As New FileStream(Remote(name, "huge.bin"), FileMode.Create)
            f.SetLength(4L * 1024 * 1024 * 1024)
        End Using
        Dim local As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(local)
        Dim frm As FormMain = Nothing
        Try
            frm = Start()
            Connect(frm, Site(AuthenticationType.TLS_EXPLICIT, "/" & name))
            Dim col As New Collection From {FileEntry("huge.bin", Nothing), FileEntry("small.txt", Nothing)}
            ' The batch runs on a pool thread of its own, so this thread stays free to watch the
            ' download and abort it.
            Dim running As Task = Task.Run(Sub() Batch(Sub() frm.multiXceed.DownloadFiles(col, New Dictionary(Of String, String), local)))
            ' Waits up to 30 seconds for the first bytes of the large file, so the abort comes
            ' while that transfer is under way.
            Assert.True(TestSupport.WaitUntil(Function() File.Exists(local & "huge.bin") AndAlso New FileInfo(local & "huge.bin").Length > 0, 30000))
            Assert.True(TestSupport.OnUi(frm, Function() frm.AbortFtpOperation(False)))
            Assert.True(running.Wait(15000))
            ' The partial file is shorter than the server's copy, and small.txt, queued after it,
            ' was never fetched.
            Assert.True(New FileInfo(local & "huge.bin").Length < 4L * 1024 * 1024 * 1024)
            Assert.False(File.Exists(local & "small.txt"))

            Assert.True(frm.multiXceed.IsConnected)
            ' With an empty path, GetFolderContents lists the site's current folder, here the test
            ' folder, over the same connection after the abort.
            Assert.Contains("small.txt", frm.multiXceed.GetFolderContents("").Select(Function(r) r.Name))
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Remote(name), True)
            Directory.Delete(local, True)
        End Try
    End Sub

    <Fact>
    Public Sub DisconnectClosesEveryConnection()
        Dim frm As FormMain = Nothing
        Try
            frm = Start()
            ' Set after Start and before Connect, so the pool opened by Connect has three clients.
            g_ftpConfig.nbTransferString = "3"
            Connect(frm, Site(AuthenticationType.NONE))
            Dim ftp As MultiXceedFtp = CType(frm.multiXceed, MultiXceedFtp)
            Dim clients = Field(Of Xceed.Ftp.AsyncFtpClient())(ftp, "_xceedDic")
            ' Waits until all three clients report connected, since they may come up after Connect
            ' returns.
            Assert.True(TestSupport.WaitUntil(Function() clients.Count(Function(c) c.Connected) = 3))
            TestSupport.OnUi(frm, Sub() Invoke(frm, "contextualBoutonDisconnectServer_Click", Nothing, EventArgs.Empty))
            Assert.False(ftp.IsConnected)
            ' The clients array was read before the disconnect, so the same client objects are
            ' checked.
            Assert.All(clients, Sub(c) Assert.False(c.Connected))
        Finally
            TestSupport.StopProgram(frm)
        End Try
    End Sub

    ' A remote file the server refuses is logged and the batch goes on; a local file that can't be read ends it.
    <Fact>
    Public Sub ARefusedFileIsLoggedAndALocalFileErrorEndsTheBatch()
        Dim name As String = RemoteTree("one.txt")
        Dim local As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(local)
        Dim frm As FormMain = Nothing
        Try
            frm = Start()
            Connect(frm, Site(AuthenticationType.NONE, "/" & name))
            Dim col As New Collection From {FileEntry("missing.txt", Nothing), FileEntry("one.txt", Nothing)}
            ' missing.txt is not on the server, while one.txt follows it in the same batch.
            Batch(Sub() frm.multiXceed.DownloadFiles(col, New Dictionary(Of String, String), local))
            Assert.True(File.Exists(local & "one.txt"))
            Assert.False(frm.multiXceed.Aborted)
            ' The refused file's name shows in the log window's list.
            Assert.Contains("missing.txt", TestSupport.OnUi(frm, Function() frm.m_frmLog.lvwLog.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()))

            ' The first file to send is gone: the batch ends and the second is not sent.
            File.WriteAllText(local & "three.txt", "three")
            col = New Collection From {FileEntry("gone.txt", local & "gone.txt"), FileEntry("three.txt", local & "three.txt")}
            Batch(Sub() frm.multiXceed.UploadFiles(col, New Dictionary(Of String, String)))
            ' Unlike the refused download, a local file that can't be read sets Aborted.
            Assert.True(frm.multiXceed.Aborted)
            Assert.False(File.Exists(Remote(name, "three.txt")))
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Remote(name), True)
            Directory.Delete(local, True)
        End Try
    End Sub
End Class
