Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Threading.Tasks

' The program's SFTP jobs, through FormMain and MultiXceedSFtp as the program joins them, on the local sshd that
' servers/start.sh starts: FTPSM_SFTP_HOST (127.0.0.1), FTPSM_SFTP_PORT (2222), user FTPSM_USER / FTPSM_PASSWORD
' whose login folder, which the program shows as "/", is FTPSM_HOME (/srv/ftpsm).
Public Class SftpJobsTests

    ''' <summary>
    ''' An unset or empty variable falls back to the default, so the tests run against the server's
    ''' defaults with no configuration.
    ''' </summary>
    Private Shared Function Env(name As String, fallback As String) As String
        Dim v As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(v), fallback, v)
    End Function

    Private Shared ReadOnly Host As String = Env("FTPSM_SFTP_HOST", "127.0.0.1")
    ''' <summary>
    ''' CInt throws on a non-numeric FTPSM_SFTP_PORT, which stops the class's shared initialization
    ''' before any test runs.
    ''' </summary>
    Private Shared ReadOnly Port As Integer = CInt(Env("FTPSM_SFTP_PORT", "2222"))
    Private Shared ReadOnly User As String = Env("FTPSM_USER", "ftpsm")
    Private Shared ReadOnly Password As String = Env("FTPSM_PASSWORD", "ftpsm-pass")
    Private Shared ReadOnly Home As String = Env("FTPSM_HOME", "/srv/ftpsm")

    ''' <summary>
    ''' sitePort 0 means the configured port; the lost-link test passes the relay's listening port
    ''' instead.
    ''' </summary>
    Private Shared Function Site(Optional remoteDir As String = "/", Optional sitePort As Integer = 0) As DALSATIXHostingServer
        Return New DALSATIXHostingServer With {.displayName = "SFTP test", .host = Host, .port = If(sitePort = 0, Port, sitePort),
                                               .username = User, .password = Password, .authType = AuthenticationType.SFTP,
                                               .remoteDir = remoteDir, .useFirewall = 0}
    End Function

    ''' <summary>A fresh folder in the login folder holding the given files ("a/b.txt"); its name is returned.</summary>
    Private Shared Function RemoteTree(ParamArray files As String()) As String
        ' Eight hex digits of a new GUID give a short, unique folder name, so repeated runs do not
        ' collide in the shared login folder.
        Dim name As String = "s" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Directory.CreateDirectory(Path.Combine(Home, name))
        For Each f In files
            Dim full As String = Path.Combine(Home, name, f)
            ' Creating each file's parent lets entries such as "a/b/deep.txt" build their
            ' intermediate folders; the call does nothing when the folder already exists.
            Directory.CreateDirectory(Path.GetDirectoryName(full))
            File.WriteAllText(full, "content of " & f)
        Next
        ' The server writes as the SFTP user.
        Using p As Process = Process.Start(New ProcessStartInfo("chown", "-R " & User & " " & Path.Combine(Home, name)) With {.UseShellExecute = False})
            ' Waiting means ownership is handed over before any test step writes, renames or
            ' deletes in the tree; the exit code is not checked.
            p.WaitForExit()
        End Using
        Return name
    End Function

    Private Shared Function Remote(name As String, Optional sub_ As String = "") As String
        ' With the default empty sub_ this is the test folder itself, which the tests delete
        ' recursively in their Finally blocks.
        Return Path.Combine(Home, name, sub_)
    End Function

    Private Shared Function LocalDir() As String
        ' A trailing "/" is added because the tests build local paths by plain concatenation, such
        ' as local & name.
        Dim d As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(d)
        Return d
    End Function

    Private Shared Function Invoke(frm As FormMain, method As String, ParamArray args As Object()) As Object
        ' Handlers and helpers of FormMain are reached by name through reflection, public or not;
        ' a misspelled name makes GetMethod return Nothing, and the Invoke call then throws.
        Return GetType(FormMain).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(frm, args)
    End Function

    Private Shared Function Field(Of T)(o As Object, name As String) As T
        ' Reads a non-public instance field of the object's runtime type by name, to look at
        ' connection, slot and progress state the classes do not expose.
        Return CType(o.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(o), T)
    End Function

    Private Shared Function RemoteNames(frm As FormMain) As String()
        ' The list view is read through OnUi, on the thread that owns the control.
        Return TestSupport.OnUi(frm, Function() frm.listServer.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
    End Function

    Private Shared Function RemoteDir(frm As FormMain) As String
        Return TestSupport.OnUi(frm, Function() frm.cboRemoteDir.Text)
    End Function

    ''' <summary>Connects as EstablishConnection does and waits for the sessions SetConnectionAmount opens.</summary>
    Private Shared Function Connect(frm As FormMain, con As DALSATIXHostingServer) As MultiXceedSFtp
        ' EstablishConnection runs through OnUi because it updates the form's controls; it must
        ' return True.
        Assert.True(TestSupport.OnUi(frm, Function() frm.EstablishConnection(con)))
        Dim sftp As MultiXceedSFtp = Assert.IsType(Of MultiXceedSFtp)(frm.multiXceed)
        Assert.True(sftp.IsConnected)
        ' nbTransferString holds the connections per site as text, set by Start; the extra
        ' sessions come up after EstablishConnection returns, so the connected flags are polled
        ' until that many are True, three after Start(3).
        Dim wanted As Integer = CInt(g_ftpConfig.nbTransferString)
        Assert.True(TestSupport.WaitUntil(Function() Field(Of Boolean())(sftp, "connected").Count(Function(c) c) = wanted), "sessions")
        Return sftp
    End Function

    Private Shared Sub SelectRemote(frm As FormMain, ParamArray names As String())
        TestSupport.OnUi(frm, Sub()
                                  ' MultiSelect is turned on so several names can be selected at
                                  ' once; Focused marks the item the rename step reads through
                                  ' FocusedItem.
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
        ' The handler is called directly, as a double click raises ItemActivate, so it acts on the
        ' selection just made.
        TestSupport.OnUi(frm, Sub() Invoke(frm, "listServer_ItemActivate", frm.listServer, EventArgs.Empty))
    End Sub

    ''' <summary>Runs a batch as TransferUpload/TransferDownload do: the transfers are attached children of one task.</summary>
    Private Shared Sub Batch(work As Action)
        ' StartNew with TaskCreationOptions.None, unlike Task.Run, lets tasks the transfer code
        ' starts as attached children join this one, so Wait returns only after every transfer has
        ' ended; three minutes bound a hung batch.
        Assert.True(Task.Factory.StartNew(work, CancellationToken.None, TaskCreationOptions.None, TaskScheduler.Default).Wait(TimeSpan.FromMinutes(3)))
    End Sub

    Private Shared Function FileEntry(filename As String, fullpath As String) As DirEntry
        Return New DirEntry With {.dType = DirEntryType.DET_FILE, .filename = filename, .fullpath = fullpath}
    End Function

    ''' <summary>Starts the program with the number of connections per site set (the options' transfers at once).</summary>
    Private Shared Function Start(Optional connections As Integer = 1) As FormMain
        Dim frm As FormMain = TestSupport.StartProgram()
        ' The setting is changed after the program starts but before any connection, so the
        ' connection made later opens this many sessions.
        g_ftpConfig.nbTransferString = CStr(connections)
        Return frm
    End Function

    <Fact>
    Public Sub ConnectsAndRefusesAWrongPassword()
        Dim name As String = RemoteTree("index.html")
        Dim frm As FormMain = Start()
        Try
            ' The site's remote folder "/name" makes the program open there, shown relative to the
            ' login folder.
            Connect(frm, Site("/" & name))
            Assert.Equal("/" & name, RemoteDir(frm))
            Assert.Contains("index.html", RemoteNames(frm))

            ' As EstablishConnection does, short of its message box.
            Dim sftp As New MultiXceedSFtp(frm)
            Dim wrong As DALSATIXHostingServer = Site()
            wrong.password = "not-" & Password
            ' A separate MultiXceedSFtp tries the wrong login, so the program's open connection is
            ' left alone.
            sftp.SetConnection(wrong)
            Dim result = sftp.Connect()
            ' Connect reports its outcome as a pair; a refused login gives key 2 and the server's
            ' refusal text in Value.
            Assert.Equal(2, result.Key)
            Assert.Contains("Permission denied", result.Value)
            Assert.False(sftp.IsConnected)
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Remote(name), True)
        End Try
    End Sub

    ' A saved site's properties show its own port, not the default port the security choice puts in the box.
    <Fact>
    Public Sub ASitesPropertiesKeepItsPort()
        Dim frm As FormMain = Start()
        Try
            Dim shown As String = TestSupport.OnUi(frm, Function()
                                                            ' The dialog is never shown, so its Activated
                                                            ' handler never fires; FillControls is invoked
                                                            ' directly before the boxes are read.
                                                            Using dlg As New FormConnection(Site())
                                                                ' What its Activated handler does.
                                                                GetType(FormConnection).GetMethod("FillControls", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(dlg, Nothing)
                                                                Return dlg.cbAuthType.Text & " " & dlg.txtPort.Text
                                                            End Using
                                                        End Function)
            Assert.EndsWith(" " & Port, shown)
            Assert.Contains("SFTP", shown)
        Finally
            TestSupport.StopProgram(frm)
        End Try
    End Sub

    <Fact>
    Public Sub BrowsesByEnteringGoingUpTheFolderComboAndBack()
        Dim name As String = RemoteTree("a/b/deep.txt", "a/top.txt")
        Dim frm As FormMain = Start()
        Try
            ' Site() opens at the login folder, where the fresh test folder is one of the entries.
            Connect(frm, Site())
            Activate(frm, name)
            Assert.Equal("/" & name, RemoteDir(frm))
            Activate(frm, "a")
            Assert.Equal("/" & name & "/a", RemoteDir(frm))
            Assert.Contains("top.txt", RemoteNames(frm))
            Activate(frm, "b")
            Assert.Contains("deep.txt", RemoteNames(frm))
            ' ".." leaves b and returns to a, its parent.
            Activate(frm, "..")
            Assert.Equal("/" & name & "/a", RemoteDir(frm))

            TestSupport.OnUi(frm, Sub()
                                      ' Selecting "/name" and calling the commit handler, as a
                                      ' user's choice would, jumps from /name/a up to /name.
                                      frm.cboRemoteDir.SelectedItem = "/" & name
                                      Invoke(frm, "cboRemoteDir_SelectionChangeCommitted", frm.cboRemoteDir, EventArgs.Empty)
                                  End Sub)
            Assert.Equal("/" & name, RemoteDir(frm))
            Assert.Contains("a", RemoteNames(frm))

            ' This button goes back to the folder shown before the combo jump, /name/a, rather
            ' than up from /name.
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
        Dim frm As FormMain = Start()
        Try
            Connect(frm, Site("/" & name))
            Assert.DoesNotContain("new.txt", RemoteNames(frm))
            ' The file is written straight into the served folder, outside the program, so only a
            ' refresh can list it.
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
        Dim frm As FormMain = Start()
        Try
            Connect(frm, Site("/" & name))
            ' newFolderServer creates "New folder" in the current remote folder; the check reads
            ' the served folder on disk.
            TestSupport.OnUi(frm, Sub() Invoke(frm, "newFolderServer"))
            Assert.True(Directory.Exists(Remote(name, "New folder")))

            ' Each pair is old name then new name; the folder is renamed first, while the list
            ' still shows it as "New folder".
            For Each pair In {({"New folder", "renamed"}), ({"file.txt", "renamed.txt"})}
                SelectRemote(frm, pair(0))
                TestSupport.OnUi(frm, Sub()
                                          ' The label-edit handler locates the item by index from
                                          ' the event args, so the focused item's index goes in
                                          ' with the new text.
                                          Dim index As Integer = frm.listServer.FocusedItem.Index
                                          Invoke(frm, "listServer_AfterLabelEdit", frm.listServer, New LabelEditEventArgs(index, pair(1)))
                                      End Sub)
            Next
            Assert.True(Directory.Exists(Remote(name, "renamed")))
            Assert.True(File.Exists(Remote(name, "renamed.txt")))
            Assert.False(File.Exists(Remote(name, "file.txt")))

            ' The delete button's work once confirmed: a folder with contents goes deepest first.
            TestSupport.OnUi(frm, Sub() Invoke(frm, "RefreshRemoteFiles"))
            ' RefreshRemoteFiles has just reloaded the list, so the renamed entries are found
            ' under their new names; of the three selected, "full" holds files and a subfolder.
            SelectRemote(frm, "renamed", "renamed.txt", "full")
            ' Post queues the delete without waiting for it, so the test polls the served folder
            ' until it is empty, then the list until only ".." is left.
            TestSupport.Post(frm, Sub() Invoke(frm, "DeleteRemoteFiles", New Object() {Nothing}))
            Assert.True(TestSupport.WaitUntil(Function() Directory.GetFileSystemEntries(Remote(name)).Length = 0, 30000))
            Assert.True(TestSupport.WaitUntil(Function() RemoteNames(frm).All(Function(n) n = ".."), 10000))
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Remote(name), True)
        End Try
    End Sub

    ' Before any browsing the current folder is "/", the login folder: a new folder and its files land there.
    <Fact>
    Public Sub UploadsAndDownloadsFilesAndFoldersOnSeveralSessionsWithProgress()
        ' The folder name is only made up here; the upload itself must create the folder on the
        ' server.
        Dim name As String = "s" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim local As String = LocalDir()
        ' Files of 6,000,000, 3,000,000 and 2,000,000 bytes are filled from a Random seeded with
        ' 5, so their contents repeat on every run and are compared byte for byte after each
        ' direction.
        Dim sizes As Integer() = {6000000, 3000000, 2000000}
        Dim rnd As New Random(5)
        Dim content As New List(Of Byte())
        ' The folder entry comes first, then its files, each with a relative name using a
        ' backslash ("name\f0.bin") and a full local path using "/".
        Dim up As New Collection From {New DirEntry With {.dType = DirEntryType.DET_DIRECTORY, .filename = name, .fullpath = local & name}}
        Directory.CreateDirectory(local & name)
        For i = 0 To sizes.Length - 1
            Dim bytes(sizes(i) - 1) As Byte
            rnd.NextBytes(bytes)
            content.Add(bytes)
            File.WriteAllBytes(local & name & "/f" & i & ".bin", bytes)
            up.Add(FileEntry(name & "\f" & i & ".bin", local & name & "/f" & i & ".bin"))
        Next
        Dim frm As FormMain = Start(3)
        Try
            Connect(frm, Site())
            ' Batch waits for every attached transfer, so the served files can be read right
            ' after.
            Batch(Sub() frm.multiXceed.UploadFiles(up, New Dictionary(Of String, String)))
            For i = 0 To sizes.Length - 1
                Assert.Equal(content(i), File.ReadAllBytes(Remote(name, "f" & i & ".bin")))
            Next
            ' m_totalTransfered adds up the bytes reported as progress; here it must reach at
            ' least 11,000,000, the three sizes summed.
            Assert.True(Field(Of Long)(frm, "m_totalTransfered") >= sizes.Sum())
            ' More than one entry in _speeds shows that progress came from more than one session.
            Assert.True(Field(Of Dictionary(Of Integer, Long))(frm, "_speeds").Count >= 2, "progress from one session only")

            Dim down As String = LocalDir()
            ' On the way back the entries carry only relative remote names with "/" and no full
            ' path; DownloadFiles places them under down, such as down & name & "/f0.bin".
            Dim back As New Collection From {New DirEntry With {.dType = DirEntryType.DET_DIRECTORY, .filename = name}}
            For i = 0 To sizes.Length - 1
                back.Add(FileEntry(name & "/f" & i & ".bin", Nothing))
            Next
            Batch(Sub() frm.multiXceed.DownloadFiles(back, New Dictionary(Of String, String), down))
            For i = 0 To sizes.Length - 1
                Assert.Equal(content(i), File.ReadAllBytes(down & name & "/f" & i & ".bin"))
            Next
            Directory.Delete(down, True)
        Finally
            TestSupport.StopProgram(frm)
            ' The remote folder is removed only if the upload got far enough to create it.
            If Directory.Exists(Remote(name)) Then Directory.Delete(Remote(name), True)
            Directory.Delete(local, True)
        End Try
    End Sub

    ' The folder checks before a transfer (CheckOverwrites, CheckOverwritesDownload) name folders relative to the
    ' current remote folder.
    <Fact>
    Public Sub FolderContentsAreReadRelativeToTheCurrentFolder()
        Dim name As String = RemoteTree("site/index.html", "site/img/a.png")
        Dim frm As FormMain = Start()
        Try
            Connect(frm, Site("/" & name))
            ' "site" is resolved against the current remote folder "/name", so this lists
            ' FTPSM_HOME/name/site.
            Dim contents As List(Of LMRemoteFile) = frm.multiXceed.GetFolderContents("site")
            Assert.NotNull(contents)
            ' The expected order puts the folder img before index.html.
            Assert.Equal({"img", "index.html"}, contents.Select(Function(c) c.Name).ToArray())
            ' A backslash in the relative path works as a separator too.
            Assert.Equal({"a.png"}, frm.multiXceed.GetFolderContents("site\img").Select(Function(c) c.Name).ToArray())
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Remote(name), True)
        End Try
    End Sub

    <Fact>
    Public Sub OpensARemoteFileByDownloadingItFirst()
        Dim name As String = RemoteTree("readme.txt")
        Dim target As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        Dim frm As FormMain = Start()
        Try
            Connect(frm, Site("/" & name))
            ' As StartExecute does with the entry ExecuteShellAction queued.
            Assert.True(frm.multiXceed.ExecuteFile(FileEntry("readme.txt", target)).Result)
            ' ExecuteFile took the remote name from the entry's filename and downloaded it to its
            ' fullpath, target, before reporting True.
            Assert.Equal("content of readme.txt", File.ReadAllText(target))
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Remote(name), True)
            File.Delete(target)
        End Try
    End Sub

    ' A slot claimed for a copy loses its session before the copy runs (the options lowered the connections): the copy
    ' gets a new session, succeeds, and leaves the slot free once.
    <Fact>
    Public Sub ACopyWhoseSlotWasRemovedBeforeItRanSucceeds()
        Dim name As String = RemoteTree("readme.txt")
        Dim target As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        Dim frm As FormMain = Start(2)
        Try
            Dim sftp As MultiXceedSFtp = Connect(frm, Site("/" & name))
            ' Claimed as ReceiveFile claims it, then removed.
            Assert.True(Field(Of Semaphore())(sftp, "semaphores")(1).WaitOne(0))
            ' Lowering to one connection drops session 1 while its slot is still claimed.
            sftp.SetConnectionAmount(1).Wait()
            ' TransferFile is called directly, with slot 1 as the fourth argument, so the copy
            ' runs on the slot whose session is gone.
            Dim copy As Task(Of Boolean) = CType(GetType(MultiXceedSFtp).GetMethod("TransferFile", BindingFlags.Instance Or BindingFlags.NonPublic).
                Invoke(sftp, New Object() {target, "readme.txt", FileEntry("readme.txt", target), 1, False, 0}), Task(Of Boolean))
            Assert.True(copy.Result)
            Assert.Equal("content of readme.txt", File.ReadAllText(target))
            ' The first claim succeeding and the second failing show that the slot ended free,
            ' with room for exactly one claim.
            Assert.True(Field(Of Semaphore())(sftp, "semaphores")(1).WaitOne(0))
            Assert.False(Field(Of Semaphore())(sftp, "semaphores")(1).WaitOne(0))
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Remote(name), True)
            File.Delete(target)
        End Try
    End Sub

    ' SFTP's abort lets the running copy end and starts no other.
    <Fact>
    Public Sub AbortEndsTheBatchAndTheSiteStaysUsable()
        Dim name As String = RemoteTree("small.txt")
        ' SetLength gives each file 100 MB (104,857,600 bytes) of zeros without the test writing
        ' them, so one download lasts long enough to abort during it.
        For i = 1 To 4
            Using f As New FileStream(Remote(name, "big" & i & ".bin"), FileMode.Create)
                f.SetLength(100L * 1024 * 1024)
            End Using
        Next
        Dim local As String = LocalDir()
        Dim frm As FormMain = Start()
        Try
            Connect(frm, Site("/" & name))
            Dim col As New Collection
            For i = 1 To 4
                col.Add(FileEntry("big" & i & ".bin", Nothing))
            Next
            ' Task.Run around Batch keeps the test thread free to abort while Batch waits for the
            ' downloads.
            Dim running As Task = Task.Run(Sub() Batch(Sub() frm.multiXceed.DownloadFiles(col, New Dictionary(Of String, String), local)))
            ' The first local file appearing shows a copy is under way; the abort comes then.
            Assert.True(TestSupport.WaitUntil(Function() File.Exists(local & "big1.bin"), 30000))
            ' The abort runs through OnUi, and its result must be True.
            Assert.True(TestSupport.OnUi(frm, Function() frm.AbortFtpOperation(False)))
            Assert.True(running.Wait(60000))
            ' With Start's single connection the files come one at a time, so a missing big4.bin
            ' shows no further copy started after the abort.
            Assert.False(File.Exists(local & "big4.bin"))

            Assert.True(frm.multiXceed.IsConnected)
            ' An empty path lists the current folder; getting small.txt back proves the session
            ' still answers after the abort.
            Assert.Contains("small.txt", frm.multiXceed.GetFolderContents("").Select(Function(r) r.Name))
        Finally
            TestSupport.StopProgram(frm)
            Directory.Delete(Remote(name), True)
            Directory.Delete(local, True)
        End Try
    End Sub

    <Fact>
    Public Sub DisconnectClosesTheSite()
        Dim frm As FormMain = Start(3)
        Try
            Dim sftp As MultiXceedSFtp = Connect(frm, Site())
            ' A WithEvents field is a property over a field of its own.
            Dim ssh = CType(GetType(MultiXceedSFtp).GetProperty("_sshClient", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(sftp), Xceed.SSH.Client.SSHClient)
            ' Not waited for: a failed disconnect shows a message box.
            TestSupport.Post(frm, Sub() Invoke(frm, "contextualBoutonDisconnectServer_Click", Nothing, EventArgs.Empty))
            ' The state is polled because the disconnect was only posted; the client is the one
            ' read before the click.
            Assert.True(TestSupport.WaitUntil(Function() ssh.State = Xceed.SSH.Core.SSHConnectionManager.States.Closed))
            Assert.False(sftp.IsConnected)
            ' None of the connected flags of the three sessions opened by Start(3) may be left
            ' True.
            Assert.DoesNotContain(True, Field(Of Boolean())(sftp, "connected"))
            ' After disconnecting, the folder box shows the ConnectionList text instead of a path.
            Assert.Equal(ResMan.GetString("ConnectionList"), RemoteDir(frm))
        Finally
            TestSupport.StopProgram(frm)
        End Try
    End Sub

    ' The link is cut under the program (a relay between it and sshd drops every connection): it tells the user and
    ' goes back to the site list.
    <Fact>
    Public Sub ALostLinkIsReportedAndTheSiteDisconnected()
        ' The Using block disposes the relay after the program stops, closing its listener and any
        ' connection left open.
        Using relay As New Relay(Host, Port)
            Dim frm As FormMain = Start(2)
            Try
                ' The site connects through the relay's port, so every session passes through it.
                Dim sftp As MultiXceedSFtp = Connect(frm, Site(sitePort:=relay.Port))
                relay.Cut()
                ' AnswerMessageBox waits for the program's message box, answers OK and returns its
                ' text, which must be the ConnectionLost message.
                Assert.Equal(ResMan.GetString("ConnectionLost"), TestSupport.AnswerMessageBox(DialogResult.OK))
                Assert.True(TestSupport.WaitUntil(Function() Not sftp.IsConnected))
                Assert.True(TestSupport.WaitUntil(Function() RemoteDir(frm) = ResMan.GetString("ConnectionList")))
            Finally
                TestSupport.StopProgram(frm)
            End Try
        End Using
    End Sub

    ''' <summary>Passes TCP connections on to host:port until Cut closes them all.</summary>
    Private NotInheritable Class Relay
        Implements IDisposable
        ''' <summary>
        ''' Port 0 lets the system pick a free port, read back once the listener has started.
        ''' </summary>
        Private ReadOnly _listener As New TcpListener(IPAddress.Loopback, 0)
        ''' <summary>
        ''' Both ends of every relayed connection are kept here for Cut to close; the accept loop
        ''' and Cut share the list, hence the lock.
        ''' </summary>
        Private ReadOnly _open As New List(Of TcpClient)
        Public ReadOnly Port As Integer

        Public Sub New(host As String, targetPort As Integer)
            _listener.Start()
            Port = CType(_listener.LocalEndpoint, IPEndPoint).Port
            Task.Run(Sub()
                         Try
                             Do
                                 ' AcceptTcpClient throws once Dispose stops the listener, and the
                                 ' empty Catch then ends the loop.
                                 Dim inner As TcpClient = _listener.AcceptTcpClient()
                                 ' Each accepted client gets its own connection to the target, and
                                 ' two pipes copy bytes in each direction.
                                 Dim outer As New TcpClient(host, targetPort)
                                 SyncLock _open
                                     _open.Add(inner)
                                     _open.Add(outer)
                                 End SyncLock
                                 Pipe(inner, outer)
                                 Pipe(outer, inner)
                             Loop
                         Catch
                         End Try
                     End Sub)
        End Sub

        ''' <summary>
        ''' Copies until the source ends or fails, then closes the target, so closing either side
        ''' ends the other direction as well.
        ''' </summary>
        Private Shared Sub Pipe(source As TcpClient, target As TcpClient)
            Task.Run(Sub()
                         Try
                             source.GetStream().CopyTo(target.GetStream())
                         Catch
                         End Try
                         target.Close()
                     End Sub)
        End Sub

        Public Sub Cut()
            SyncLock _open
                ' Closing every client makes each pending copy fail, so the pipes end; the
                ' listener still accepts, so later connections are relayed again.
                _open.ForEach(Sub(c) c.Close())
                _open.Clear()
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The listener is stopped first, so no new connection is accepted while Cut closes the
            ' open ones.
            _listener.Stop()
            Cut()
        End Sub
    End Class
End Class
