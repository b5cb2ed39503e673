' Runs a pool of up to ten SFTP sessions, all opened over one shared SSH client, behind the
' IMultiXceedFtp interface used by the main form. Each slot index 0 to 9 has a session, a progress
' event sink, an open flag and a semaphore of count 0 or 1 that is signaled while the slot is
' free. A caller claims a slot by waiting on its semaphore and hands it back through Release.
' Browsing, renaming, deleting and usually folder creation use slot 0, while file transfers take
' whichever slot is free and run on background tasks. SetConnection must supply the server before
' Connect opens slot 0; SetConnectionAmount then adds or removes the other slots, and a lost SSH
' link tears down every slot and reports the drop to the form.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Threading.Semaphore
Imports Xceed.FileSystem
Imports Xceed.SSH.Client
Imports Xceed.SSH.Core

Public Class MultiXceedSFtp
    Implements IMultiXceedFtp

    ' Private Members
    Private Const MAX_RETRIES As Integer = 1
    ''' <summary>
    ''' Number of attempts AddSession makes to open a session before giving up; RECONNECT_DELAY is
    ''' the wait in milliseconds between attempts.
    ''' </summary>
    Private Const MAX_RECONNECTS = 3
    Private Const RECONNECT_DELAY = 1500
    ''' <summary>
    ''' Assigned to the Timeout of each new session in NewSession.
    ''' </summary>
    Private Const TIMEOUT = 15

    Private ReadOnly _frmMain As FormMain
    ''' <summary>
    ''' Session per slot, Nothing while the slot is not open; the array index is the slot key used
    ''' throughout this class.
    ''' </summary>
    Private ReadOnly _xceedDic(9) As SFtpSession
    ''' <summary>
    ''' One event sink per slot, passed to every copy and rename on that slot so that progress
    ''' reaches events_ByteProgression.
    ''' </summary>
    Private ReadOnly _xceedEvents(9) As FileSystemEvents
    ''' <summary>
    ''' Reverse map from session to slot. The progress handler reads it on transfer threads, so
    ''' every access takes a lock on it.
    ''' </summary>
    Private ReadOnly _keyDic As New Dictionary(Of SFtpSession, Integer)
    ''' <summary>
    ''' Per-slot open flag. Release signals a slot only while this is True, so a removed slot cannot
    ''' be claimed.
    ''' </summary>
    Private ReadOnly connected(9) As Boolean
    ''' <summary>
    ''' Free-slot signals: each holds at most one count, present only while its slot is open and
    ''' idle. Each wait that claims a slot must be matched by exactly one Release.
    ''' </summary>
    Private semaphores(9) As Semaphore

    ''' <summary>
    ''' Whole-connection state, separate from the per-slot flags: True from a successful Connect
    ''' until Disconnect.
    ''' </summary>
    Private _connected As Boolean = False
    Private _connection As DALSATIXHostingServer
    Private _abort As Boolean = False
    ''' <summary>
    ''' Set by Dropped so that operations failing after the link is lost do not report their
    ''' exceptions to the form.
    ''' </summary>
    Private _dropped As Boolean = False
    ''' <summary>
    ''' Joined to names with "/" for every remote operation; Connect sets it to "/" and the folder
    ''' methods keep it starting with "/" or ".".
    ''' </summary>
    Private _currentFolder As String = "."      ' Current folder
    Private _sshServerEndpoint As IPEndPoint

    Private _logPath As String
    Private WithEvents _sshClient As SSHClient
    Private ReadOnly _connectionMutex As New System.Threading.Semaphore(1, 1)
    Private ReadOnly _timeoutMutex As New System.Threading.Semaphore(1, 1)

    ''' <summary>
    ''' Every slot gets an event sink and a semaphore created with zero count, so no slot can be
    ''' claimed until a session is added to it.
    ''' </summary>
    Public Sub New(ByRef frmMain As FormMain)
        Xceed.SSH.Client.Licenser.LicenseKey = "YOUR-XCEED-SSH-LICENSE-KEY"
        _frmMain = frmMain
        _sshClient = New SSHClient

        ' Create folder in appdata
        _logPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        ' The log folder is built in two levels under the user's roaming application-data folder,
        ' each created if missing, and keeps a trailing backslash for the file names NewSession
        ' appends.
        _logPath = _logPath & "\DALSATIX\"
        If Not Directory.Exists(_logPath) Then
            Directory.CreateDirectory(_logPath)
        End If
        _logPath = _logPath & "FTPSiteManager3\"
        If Not Directory.Exists(_logPath) Then
            Directory.CreateDirectory(_logPath)
        End If

        For i = 0 To 9
            _xceedEvents(i) = New FileSystemEvents
            semaphores(i) = New Semaphore(0, 1)
            connected(i) = False
            AddHandler _xceedEvents(i).ByteProgression, AddressOf events_ByteProgression
        Next
        AddHandler _sshClient.Disconnected, AddressOf Disconnected
    End Sub

    ''' <summary>
    ''' Any session still in the slot is cleared first so its map entry and log are released. This
    ''' does not mark the slot open or signal it; callers do that once it returns without throwing.
    ''' </summary>
    Private Sub NewSession(key As Integer)
        If _xceedDic(key) IsNot Nothing Then
            RemoveSession(key)
        End If
        _xceedDic(key) = New SFtpSession(_sshClient)
        SyncLock _keyDic
            _keyDic.Add(_xceedDic(key), key)
        End SyncLock

        ' Attempt to enable trace logging of FTP commands
        Try
            ' The & operator binds looser than +, so slot 0 writes FtpLog1.log and slot 9
            ' FtpLog10.log. If the file cannot be opened, the session runs without a log.
            _xceedDic(key).TraceWriter = New StreamWriter(_logPath & "FtpLog" & key + 1 & ".log")
        Catch
        End Try

        _xceedDic(key).Timeout = TIMEOUT
    End Sub

    ''' <summary>
    ''' Handles the SSH client losing its link: every open slot is torn down, and unless Disconnect
    ''' was asked for, CheckConnection then finds no live slot and reports the drop.
    ''' </summary>
    Private Sub Disconnected(sender As Object, e As EventArgs)
        For i = 0 To 9
            If connected(i) Then
                RemoveSession(i)
            End If
        Next
        If _connected Then
            CheckConnection()
        End If
    End Sub

    Public Property Aborted As Boolean Implements IMultiXceedFtp.Aborted
        Get
            Return _abort
        End Get
        Set(value As Boolean)
            _abort = value
        End Set
    End Property

    ''' <summary>
    ''' A slot removed while in use is not signaled here, so it stays out of GetAvailableXceed until
    ''' AddSession reopens it.
    ''' </summary>
    Private Sub Release(key As Integer)
        If connected(key) Then
            semaphores(key).Release()
        End If
    End Sub

    ''' <summary>
    ''' Also called on empty slots, as Disconnect does for all ten. Replacing the semaphore with a
    ''' new zero-count one discards any count left on the old one, so the slot cannot be claimed.
    ''' </summary>
    Private Sub RemoveSession(key As Integer)
        SyncLock _keyDic
            If _xceedDic(key) IsNot Nothing AndAlso _keyDic.ContainsKey(_xceedDic(key)) Then
                _keyDic.Remove(_xceedDic(key))
            End If
        End SyncLock
        ' The log is closed so that the slot's next session can open it again.
        If _xceedDic(key) IsNot Nothing AndAlso _xceedDic(key).TraceWriter IsNot Nothing Then
            _xceedDic(key).TraceWriter.Close()
        End If
        semaphores(key).Dispose()
        semaphores(key) = New Semaphore(0, 1)
        _xceedDic(key) = Nothing
        connected(key) = False
    End Sub

    ''' <summary>
    ''' SetConnectionAmount compares this count with the requested number of sessions.
    ''' </summary>
    Private Function GetConnectionCount() As Integer
        Dim count As Integer = 0
        For i = 0 To 9
            If connected(i) Then
                count = count + 1
            End If
        Next
        Return count
    End Function

    Public Function GetCurrentFolder() As String Implements IMultiXceedFtp.GetCurrentFolder
        Return _currentFolder
    End Function

    Public Function SetCurrentFolder(folder As String) As Boolean Implements IMultiXceedFtp.SetCurrentFolder
        If _connected Then
            ' Slot 0 is held during the existence check so no browse, rename or delete uses that
            ' session at the same time.
            semaphores(0).WaitOne()
            Try
                ' An absolute path is stored under ".", so "/www" becomes "./www". A relative name
                ' is appended, so "./www" plus "img" gives "./www/img". An empty name, or a folder
                ' the server lacks, throws and shows the failure message.
                Dim newFolder As String = If(folder(0) = "/", "." & folder, _currentFolder & "/" & folder)
                If Not New SFtpFolder(_xceedDic(0), newFolder).Exists Then Throw New DirectoryNotFoundException(newFolder)
                _currentFolder = newFolder
                Return True
            Catch ex As Exception
                MsgBox(ResMan.GetString("ChrDirFailed"), MsgBoxStyle.Exclamation, "")
            Finally
                Release(0)
            End Try
        End If
        Return False
    End Function

    Public Function ChangeToParentFolder() As Boolean Implements IMultiXceedFtp.ChangeToParentFolder
        If _connected Then
            ' The root is "/" as Connect sets it, or "." as going up from "./www" leaves it.
            If _currentFolder = "/" OrElse _currentFolder = "." Then
                Return False
            End If
            semaphores(0).WaitOne()
            Try
                ' Cuts at the last slash: "./www/img" becomes "./www", and "./www" leaves ".". An
                ' empty result is reset to ".".
                _currentFolder = _currentFolder.Remove(_currentFolder.LastIndexOf("/", StringComparison.Ordinal))
                If _currentFolder = "" Then
                    _currentFolder = "."
                End If
                Return True
            Catch ex As Exception
                MsgBox(ResMan.GetString("ChrDirFailed"), MsgBoxStyle.Exclamation, "")
            Finally
                Release(0)
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Always False; transfers wait in GetAvailableXceed for a free slot instead of being refused.
    ''' </summary>
    Public ReadOnly Property IsBusy As Boolean Implements IMultiXceedFtp.IsBusy
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Lowest open slot index, or 0 when no slot is open.
    ''' </summary>
    Public ReadOnly Property GetMainConnection As Integer Implements IMultiXceedFtp.GetMainConnection
        Get
            For i = 0 To 9
                If connected(i) Then
                    Return i
                End If
            Next
            Return 0
        End Get
    End Property

    Public ReadOnly Property IsConnected As Boolean Implements IMultiXceedFtp.IsConnected
        Get
            Return _connected
        End Get
    End Property

    Public ReadOnly Property ServerAddress As String Implements IMultiXceedFtp.ServerAddress
        Get
            ' The endpoint is set only by a successful Connect.
            Return _sshServerEndpoint.Address.ToString
        End Get
    End Property

    Private Sub ChangeToCurrentFolder()

    End Sub

    Private Sub SendFile(localFileName As String, remoteFileName As String, entry As DirEntry)
        ' The slot is claimed here on the caller's thread, so UploadFiles blocks until one is
        ' free; the task then owns the slot and TransferFile releases it.
        Dim key As Integer = GetAvailableXceed()
        ' This task attaches to the current task.
        Task.Factory.StartNew(Of Task(Of Boolean))(
            Async Function()
                Return Await TransferFile(localFileName, remoteFileName, entry, key, True, 0)
            End Function, CancellationToken.None, TaskCreationOptions.AttachedToParent, TaskScheduler.Default)
    End Sub

    Public Sub ReceiveFile(remoteFileName As String, localFileName As String, entry As DirEntry) Implements IMultiXceedFtp.ReceiveFile
        ' Based on what is free, so don't need to pass in
        Dim key As Integer = GetAvailableXceed()
        ' This task attaches to the current task.
        Task.Factory.StartNew(Of Task(Of Boolean))(
            Async Function()
                Return Await TransferFile(localFileName, remoteFileName, entry, key, False, 0)
            End Function, CancellationToken.None, TaskCreationOptions.AttachedToParent, TaskScheduler.Default)
    End Sub

    Public Function RenameFile(fileName As String, newFileName As String) As Boolean Implements IMultiXceedFtp.RenameFile

        ' Slot 0 is held for the lookup and rename; any failure returns False and is reported
        ' unless the link was dropped.
        semaphores(0).WaitOne()
        Try
            Dim folder As SFtpFolder = New SFtpFolder(_xceedDic(0), _currentFolder)
            Dim item As AbstractFile = folder.GetFile(fileName)
            item.SetName(_xceedEvents(0), Nothing, newFileName)
        Catch ex As Exception
            If Not _dropped Then
                _frmMain.Exception(ex)
            End If
            Return False
        Finally
            Release(0)
        End Try
        Return True
    End Function

    Public Function RenameFolder(fileName As String, newFileName As String) As Boolean Implements IMultiXceedFtp.RenameFolder

        ' Same as RenameFile, except the name is looked up among folders.
        semaphores(0).WaitOne()
        Try
            Dim folder As SFtpFolder = New SFtpFolder(_xceedDic(0), _currentFolder)
            Dim item As AbstractFolder = folder.GetFolder(fileName)
            item.SetName(_xceedEvents(0), Nothing, newFileName)
        Catch ex As Exception
            If Not _dropped Then
                _frmMain.Exception(ex)
            End If
            Return False
        Finally
            Release(0)
        End Try
        Return True
    End Function

    Public Sub ListFolderContents(folderMask As String) Implements IMultiXceedFtp.ListFolderContents
        ' folderMask is listed as given, without the current folder in front, and the result goes
        ' straight to the form.
        semaphores(0).WaitOne()
        Try
            _frmMain.SetRemoteFiles(GetFolderContentsInner(folderMask))
        Catch ex As Exception
            If Not _dropped Then
                _frmMain.Exception(ex)
            End If
        Finally
            Release(0)
        End Try
    End Sub

    ' Get the directory listing
    Public Function GetFolderContents(folderMask As String) As List(Of LMRemoteFile) Implements IMultiXceedFtp.GetFolderContents
        ' Any failure returns Nothing instead of being reported.
        semaphores(0).WaitOne()
        Try
            ' Callers name the folder relative to the current one, as an FTP listing is.
            Return GetFolderContentsInner(_currentFolder & "/" & folderMask)
        Catch
            Return Nothing
        Finally
            Release(0)
        End Try
    End Function

    ''' <summary>
    ''' The caller must already hold slot 0. A leading "/" is cut, so "/www" is opened as "www".
    ''' Folders come first, sorted by name, then files sorted by name; folders get size 0 and are
    ''' never marked empty, and files are marked empty when their size is 0.
    ''' </summary>
    Private Function GetFolderContentsInner(folderMask As String) As List(Of LMRemoteFile)
        If folderMask.StartsWith("/") Then
            folderMask = folderMask.Substring(1)
        End If
        Dim folder As SFtpFolder = New SFtpFolder(_xceedDic(0), folderMask)
        Dim list As New List(Of LMRemoteFile)
        list.AddRange(folder.GetFolders(False).OrderBy(Function(item) item.Name).Select(Function(item) New LMRemoteFile With {
                                                                                .DateTime = item.LastWriteDateTime,
                                                                                .IsEmpty = False,
                                                                                .Name = item.Name,
                                                                                .Size = 0,
                                                                                .Type = LMFtpItemType.Folder}))
        list.AddRange(folder.GetFiles(False).OrderBy(Function(item) item.Name).Select(Function(item) New LMRemoteFile With {
                                                                            .DateTime = item.LastWriteDateTime,
                                                                            .IsEmpty = item.Size = 0,
                                                                            .Name = item.Name,
                                                                            .Size = item.Size,
                                                                            .Type = LMFtpItemType.File}))
        Return list
    End Function

    Public Sub Abort() Implements IMultiXceedFtp.Abort
        ' Only sets the flag. Loops and TransferFile check it before each item, so a copy already
        ' running still finishes.
        _abort = True
    End Sub

    Public Function CreateFolder(newFolder As String) As Boolean Implements IMultiXceedFtp.CreateFolder
        ' During a transfer slot 0 may itself be transferring, so any free slot is taken instead;
        ' otherwise slot 0 is waited for. An existing folder counts as success, and a failure
        ' during a transfer aborts the whole batch.
        Dim key As Integer = 0
        If _frmMain.TransferInProgress Then
            key = GetAvailableXceed()
        Else
            semaphores(key).WaitOne()
        End If

        Try
            Dim folder = New SFtpFolder(_xceedDic(key), _currentFolder & "/" & newFolder)
            If Not folder.Exists Then
                folder.Create()
            End If
        Catch ex As Exception
            If _frmMain.TransferInProgress Then
                Abort()
            End If

            If Not _dropped Then
                _frmMain.Exception(ex)
            End If
            Return False
        Finally
            Release(key)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Slot 0 is held through every retry. The loop ends on success, once abort is set, or when the
    ''' user picks anything but Retry in the failure dialog.
    ''' </summary>
    Private Sub Delete(fileName As String, folder As Boolean)
        _frmMain.SetLabelText(_frmMain.m_frmDeleteProgress.lblFile, ResMan.GetString("Deleting") & " " & fileName & "...")
        semaphores(0).WaitOne()
        Dim success As Boolean = False
        While Not success
            Try
                If (folder) Then
                    Dim item As AbstractFolder = New SFtpFolder(_xceedDic(0), _currentFolder).GetFolder(fileName)
                    item.Delete()
                Else
                    Dim item As AbstractFile = New SFtpFolder(_xceedDic(0), _currentFolder).GetFile(fileName)
                    item.Delete()
                End If
                success = True
            Catch ex As Exception
                If _abort Then
                    success = True
                Else
                    ' The dialog runs on the UI thread. Retry retries the delete, Abort stops the
                    ' whole batch, and any other result skips this item.
                    Dim action As Integer = CInt(_frmMain.Invoke(Function() _frmMain.DeleteFailure(fileName)))
                    If action <> DialogResult.Retry Then
                        If action = DialogResult.Abort Then
                            _abort = True
                        End If
                        success = True
                    End If
                End If
            End Try
        End While
        Release(0)
    End Sub


    ' Drop the connection if all sessions are gone or no transfer is in progress
    Private Sub CheckConnection()
        Dim live As Boolean = False
        For i = 0 To 9
            If connected(i) Then
                live = True
                Exit For
            End If
        Next
        ' With a slot still open and a transfer running, the connection is kept so the transfer
        ' can go on.
        If Not live OrElse Not _frmMain.TransferInProgress Then
            Dropped()
        End If
    End Sub

    ' We have lost all connections and have not started a new transfer
    Public Sub Dropped() Implements IMultiXceedFtp.Dropped
        ' Acts only while connected and only once slot 0 is gone; losing another slot while slot 0
        ' stays open leaves the connection up.
        If _connected Then
            If Not connected(0) Then
                _dropped = True
                Disconnect()
                ' The form's handler runs on its UI thread, since this can be reached from the SSH
                ' client's event or from a transfer task.
                If _frmMain.InvokeRequired Then
                    _frmMain.Invoke(Sub() _frmMain.Disconnected())
                Else
                    _frmMain.Disconnected()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns a code and message: 0 with an empty message on success, 1 when the socket connect
    ''' fails, and 2 when authentication or the first session fails, preferring the inner
    ''' exception's message. SetConnection must run first.
    ''' </summary>
    Public Function Connect() As KeyValuePair(Of Integer, String) Implements IMultiXceedFtp.Connect
        Try
            _sshClient.Connect(_connection.host, _connection.port)
        Catch ex As Exception
            Return New KeyValuePair(Of Integer, String)(1, ex.Message)
        End Try

        Try
            _sshClient.Authenticate(_connection.username, _connection.password)
            NewSession(0)
        Catch ex As Exception
            ' The socket is already open, so it is closed before the failure is returned.
            Disconnect()
            If ex.InnerException IsNot Nothing Then
                ex = ex.InnerException
            End If
            Return New KeyValuePair(Of Integer, String)(2, ex.Message)
        End Try


        ' Slot 0 is marked open before Release, because Release signals only open slots; this
        ' makes slot 0 claimable for browsing.
        connected(0) = True
        Release(0)

        ' Set up for connected state
        _abort = False
        _currentFolder = "/"
        _connected = True
        _dropped = False

        'get the ip address of the server
        _sshServerEndpoint = New IPEndPoint(Dns.GetHostAddresses(_connection.host).First(), _connection.port)

        Return New KeyValuePair(Of Integer, String)(0, "")
    End Function

    Public Sub Disconnect() Implements IMultiXceedFtp.Disconnect
        ' Cleared first so GetAvailableXceed stops waiting, AddSession refuses and the
        ' Disconnected handler does not report a drop. Every slot is then cleared, open or not,
        ' and the SSH link is closed if not already closed.
        _connected = False
        Abort()
        For i = 0 To 9
            RemoveSession(i)
        Next
        If _sshClient.State <> SSHConnectionManager.States.Closed Then
            _sshClient.Disconnect()
        End If
    End Sub

    Public Sub SetConnection(connection As DALSATIXHostingServer) Implements IMultiXceedFtp.SetConnection
        _connection = connection
        Dim proxy As HttpProxyClient = Nothing
        ' A proxy is used only when both the global setting and this server's flag enable the
        ' firewall; otherwise the proxy is set to Nothing, clearing any proxy left from an earlier
        ' server.
        If g_ftpConfig.useFirewall AndAlso connection.useFirewall <> 0 Then
            proxy = New HttpProxyClient(g_ftpConfig.firewallAddress, g_ftpConfig.firewallPort, g_ftpConfig.firewallUsername, g_ftpConfig.firewallPassword)
        End If
        _sshClient.ProxyClient = proxy
    End Sub

    ''' <summary>
    ''' Blocks until an open slot is free and claims it, checking every 5000 ms whether the
    ''' connection is still up. WaitAny takes the count from the semaphore it returns and gives the
    ''' lowest index when several are free. After a disconnect it returns 0 without claiming
    ''' anything.
    ''' </summary>
    Private Function GetAvailableXceed() As Integer
        While _connected
            Dim key As Integer = System.Threading.WaitHandle.WaitAny(semaphores, 5000)
            If key <> System.Threading.WaitHandle.WaitTimeout Then
                Return key
            End If
        End While
        Return 0
    End Function

    Public Sub DeleteFiles(col As Microsoft.VisualBasic.Collection, olderThan As String) Implements IMultiXceedFtp.DeleteFiles
        ' The thread takes the form's culture so resource strings and comparisons match the UI.
        Thread.CurrentThread.CurrentCulture = _frmMain.m_cultureInfo
        Thread.CurrentThread.CurrentUICulture = _frmMain.m_cultureInfo

        _abort = False

        ' Loop through files
        For i As Integer = 1 To col.Count
            If _abort Then
                Exit For
            End If
            Dim entry As DirEntry = CType(col.Item(i).Tag, DirEntry)
            If (entry.dType = DirEntryType.DET_FILE) Then
                ' In VB an empty string equals Nothing, so "" also means no filter. Otherwise only
                ' files whose sDate string compares below olderThan are deleted, and folders are
                ' kept.
                If (olderThan = Nothing Or entry.sDate < olderThan) Then
                    Delete(entry.filename, False)
                End If
            ElseIf (entry.dType = DirEntryType.DET_DIRECTORY) Then
                _frmMain.SetLabelText(_frmMain.m_frmDeleteProgress.lblFile, ResMan.GetString("FtpRemoteListing"))
                Dim remoteFiles As Microsoft.VisualBasic.Collection
                Try
                    Dim remotePath As String = _currentFolder & "/" & entry.filename
                    ' If the branch cannot be listed, the whole batch stops, not just this folder.
                    remoteFiles = _frmMain.GetRemoteBranch(remotePath)
                Catch ex As Exception
                    Exit For
                End Try

                ' The branch is walked from last entry to first, and each path is built relative
                ' to the current folder. Abort here ends the whole call.
                For j As Integer = remoteFiles.Count To 1 Step -1
                    If _abort Then
                        Exit Sub
                    End If
                    Dim subItem As DirEntry = CType(remoteFiles.Item(j), DirEntry)
                    If (subItem.dType = DirEntryType.DET_FILE) Then
                        If (olderThan = Nothing Or subItem.sDate < olderThan) Then
                            Delete(entry.filename & "/" & subItem.filename, False)
                        End If
                    ElseIf (subItem.dType = DirEntryType.DET_DIRECTORY) Then
                        If (olderThan = Nothing) Then
                            Delete(entry.filename & "/" & subItem.filename, True)
                        End If
                    End If
                Next

                ' The folder itself is deleted last, after its contents, and only when no date
                ' filter is set.
                If (olderThan = Nothing) Then
                    Delete(entry.filename, True)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Files are sent under their renamed name when the map has one, and folders are created in the
    ''' current folder. SendFile waits for a free slot, so the loop moves only as slots come free
    ''' and returns before the last transfers finish.
    ''' </summary>
    Public Sub UploadFiles(col As Collection, renames As Dictionary(Of String, String)) Implements IMultiXceedFtp.UploadFiles
        _abort = False
        ChangeToCurrentFolder()

        For Each item As DirEntry In col
            If _abort Then
                Exit For
            End If
            If item.dType = DirEntryType.DET_FILE Then
                Dim newName As String = item.filename
                If renames.ContainsKey(newName) Then
                    newName = renames(newName)
                End If
                SendFile(item.fullpath, newName, item)
            ElseIf item.dType = DirEntryType.DET_DIRECTORY Then
                CreateFolder(item.filename)
            End If
        Next item
    End Sub

    ''' <summary>
    ''' Same as UploadFiles in the other direction. localDir is joined by plain concatenation, so it
    ''' must end in a separator. A local folder that cannot be created for lack of access aborts the
    ''' batch.
    ''' </summary>
    Public Sub DownloadFiles(col As Collection, renames As Dictionary(Of String, String), localDir As String) Implements IMultiXceedFtp.DownloadFiles
        _abort = False
        ChangeToCurrentFolder()
        For Each item As DirEntry In col
            If _abort Then
                Exit For
            End If
            If item.dType = DirEntryType.DET_FILE Then
                Dim newName As String = item.filename
                If renames.ContainsKey(newName) Then
                    newName = renames(newName)
                End If
                ReceiveFile(item.filename, localDir & newName, item)
            ElseIf (item.dType = DirEntryType.DET_DIRECTORY) Then
                Try
                    My.Computer.FileSystem.CreateDirectory(localDir & item.filename)
                Catch ex As UnauthorizedAccessException
                    Abort()
                    _frmMain.Exception(ex)
                End Try
            End If
        Next item
    End Sub

    Private Sub printException(ex As Exception)
        Do While (Not (ex.InnerException Is Nothing))
            ex = ex.InnerException
        Loop
    End Sub

    ''' <summary>
    ''' Converts copy progress into the form's status args and finds the slot that raised it. When
    ''' the sender is a local DiskFile, the target item is used instead, so both directions resolve
    ''' to the remote item and its session. A session missing from the map is reported as slot 0.
    ''' </summary>
    Private Sub events_ByteProgression(sender As Object, e As ByteProgressionEventArgs)
        Dim args = New LMFileTransferStatusEventArgs With {.BytesTransferred = e.CurrentFileBytes.Processed, .BytesPercent = e.CurrentFileBytes.Percent, .BytesTotal = e.CurrentFileBytes.Total, .RemoteFileName = e.CurrentItem.Name}
        Dim _sftpSession As SFtpSession = Nothing
        Dim obj = If(TypeOf sender Is DiskFile, e.TargetItem, sender)
        If TypeOf obj Is SFtpFolder Then
            _sftpSession = CType(obj, SFtpFolder).Session
        ElseIf TypeOf obj Is SFtpFile Then
            _sftpSession = CType(obj, SFtpFile).Session
        End If
        Dim key As Integer = 0
        If _sftpSession IsNot Nothing Then
            SyncLock _keyDic
                _keyDic.TryGetValue(_sftpSession, key)
            End SyncLock
        End If
        _frmMain.FileTransfer(key, args)
    End Sub

    ''' <summary>
    ''' Grows or shrinks the pool to count open slots. _connectionMutex serializes calls, and every
    ''' exit releases it. The call stops early if the connection drops, abort is set or a slot
    ''' cannot be opened.
    ''' </summary>
    Public Async Function SetConnectionAmount(count As Integer) As Task Implements IMultiXceedFtp.SetConnectionAmount
        If Not _connected Then
            Exit Function
        End If
        _connectionMutex.WaitOne()
        Dim i As Integer = 0
        ' Growing scans upward for closed slots. With only slot 0 open and count 3, slot 1 is
        ' added, i restarts and moves to 1, then slot 2 is added, and the loop ends with slots 0
        ' to 2 open.
        While count > GetConnectionCount()
            If Not _connected OrElse _abort Then
                _connectionMutex.Release()
                Exit Function
            End If
            If Not connected(i) Then
                If Await AddSession(i) Then
                    i = 0
                Else
                    _connectionMutex.Release()
                    Exit Function
                End If
            End If
            i += 1
        End While
        ' If we are trying to reduce amount of connections, work backwards down the list and release them
        i = 9
        ' With slots 0 to 2 open and count 1, slots 9 to 3 are skipped and slot 2 is removed. The
        ' scan restarts at 8, slot 1 is removed, and slot 0 is left.
        While count < GetConnectionCount()
            If Not _connected OrElse _abort Then
                _connectionMutex.Release()
                Exit Function
            End If
            If connected(i) Then
                RemoveSession(i)
                i = 9
            End If
            i -= 1
        End While
        _connectionMutex.Release()
    End Function

    ''' <summary>
    ''' The caller has already claimed the slot. The copy overwrites the destination, and every path
    ''' out of the function calls Release for the slot. A True result follows telling the form the
    ''' file was transferred.
    ''' </summary>
    Private Async Function TransferFile(localFileName As String, remoteFileName As String, entry As DirEntry, key As Integer, upload As Boolean, tries As Integer) As Task(Of Boolean)
        ' If we've been deleting files and we hit a directory, then we will shortly abort
        If _abort Then
            Release(key)
            Return False
        End If

        ' If the session was removed after this slot was claimed, it is re-added before use. AddSession hands the slot
        ' to the pool, so it is claimed back.
        If Not connected(key) Then
            If Await AddSession(key) Then
                semaphores(key).WaitOne()
            End If
        End If

        Dim ex As Exception = Nothing
        ' No matter what when we exit this function we want to release the semaphore
        Try
            If upload Then
                CType(New DiskFile(localFileName), AbstractFile). _
                    CopyTo(_xceedEvents(key), Nothing, New SFtpFolder(_xceedDic(key), _currentFolder).GetFile(remoteFileName), True)
            Else
                CType(New SFtpFolder(_xceedDic(key), _currentFolder).GetFile(remoteFileName), AbstractFile). _
                    CopyTo(_xceedEvents(key), Nothing, New DiskFile(localFileName), True)
            End If
            _frmMain.FileTransfered()
            Release(key)
            Return True
        Catch ex2 As Exception
            ' A failed copy is logged against its entry; control falls through to the Release
            ' below and False is returned.
            _frmMain.m_frmLog.PushDirEntry(entry, ex2.Message)
        End Try
        Dim retry As Integer = 0
        If Not (ex Is Nothing) Then
            If (Not (ex.InnerException Is Nothing)) Then
                If (TypeOf ex.InnerException.InnerException Is IO.IOException) Then
                    Abort()
                End If
                _frmMain.m_frmLog.PushDirEntry(entry, ex.InnerException.Message)
            Else
                _frmMain.m_frmLog.PushDirEntry(entry, ex.Message)
            End If
        End If
        If retry = 0 Then
            Release(key)
        End If
        Return False
    End Function

    ''' <summary>
    ''' The slot is claimed on the caller's thread. The entry's remote filename is then downloaded
    ''' to its fullpath on a pool thread, and the result of that copy is returned.
    ''' </summary>
    Public Async Function ExecuteFile(entry As DirEntry) As Task(Of Boolean) Implements IMultiXceedFtp.ExecuteFile
        Dim key As Integer = GetAvailableXceed()
        Return Await Task.Run(Async Function()
                                  Return Await TransferFile(entry.fullpath, entry.filename, entry, key, False, 0)
                              End Function)
    End Function

    ' Add a new session under the given key
    Private Async Function AddSession(key As Integer) As Task(Of Boolean)
        ' Refused after Disconnect, so a late retry cannot reopen slots.
        If Not _connected Then
            Return False
        End If
        Dim reconnect As Integer = 1
        ' After the last failed attempt, CheckConnection decides whether the whole connection is
        ' dropped.
        While reconnect <= MAX_RECONNECTS
            Try
                NewSession(key)
                Exit While
            Catch ex As Exception
                If reconnect = MAX_RECONNECTS Then
                    CheckConnection()
                    Return False
                End If
            End Try
            Await Task.Delay(RECONNECT_DELAY)
            reconnect += 1
        End While

        ' The slot is marked open and signaled, so it joins the pool and any waiter in
        ' GetAvailableXceed can take it.
        connected(key) = True
        Release(key)
        Return True
    End Function
End Class
