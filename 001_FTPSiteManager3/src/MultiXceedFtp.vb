Imports FTPSiteManager3.Globals

Imports Xceed.Ftp
Imports Xceed.Ftp.Licenser
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Linq

Public Class MultiXceedFtp
	Implements IMultiXceedFtp

	''' <summary>
	''' Number of retries after a timed-out transfer: a transfer starting with tries 0 gets one more
	''' attempt on a freshly acquired client before it is logged as failed.
	''' </summary>
	Const MAX_RETRIES As Integer = 1
	''' <summary>
	''' Connect(key) tries at most this many times, with RECONNECT_DELAY milliseconds between tries,
	''' before giving up and calling CheckConnection.
	''' </summary>
	Const MAX_RECONNECTS As Integer = 3
	Const RECONNECT_DELAY As Integer = 1500
	''' <summary>
	''' Passed directly to each client's Timeout property, in whatever unit the library uses.
	''' </summary>
	Const TIMEOUT As Integer = 15
	Private ReadOnly _frmMain As FormMain

	''' <summary>
	''' Amount of concurrent FTP clients. Limited to 10.
	''' </summary>
	Private ReadOnly _xceedDic(9) As AsyncFtpClient
	''' <summary>
	''' Reverse lookup from a client to its slot index, so the shared event handlers can tell which
	''' of the ten clients raised an event.
	''' </summary>
	Private ReadOnly _keyDic As Dictionary(Of AsyncFtpClient, Integer) = New Dictionary(Of AsyncFtpClient, Integer)
	''' <summary>
	''' Per-slot flag that Release honours: a slot's semaphore is only signalled while its flag is
	''' True, so a signalled semaphore means the client is connected and idle.
	''' </summary>
	Private ReadOnly connected(9) As Boolean
	''' <summary>
	''' Array of semaphores allowing connection reuse. Each semaphore corresponds to a connection.
	''' </summary>
	Private semaphores(9) As Semaphore
	''' <summary>
	''' Indicates if the multi FTP client is connected.
	''' </summary>
	Private _connected As Boolean = False
	''' <summary>
	''' The connection info class, containing the server url, username and authentication type.
	''' </summary>
	Private _connection As DALSATIXHostingServer
	''' <summary>
	''' Indicates if the current file transfer has been aborted.
	''' </summary>
	Private _abort As Boolean = False
	''' <summary>
	''' Set when the whole session has dropped; it suppresses error dialogs from operations that
	''' fail because of the drop, and Connect() clears it again.
	''' </summary>
	Private _dropped As Boolean = False
	''' <summary>
	''' The main folder of the multi FTP client.
	''' </summary>
	Private _currentFolder As String = "/"
	''' <summary>
	''' Serialises SetConnectionAmount so two resizes cannot connect or disconnect the same slots at
	''' once.
	''' </summary>
	Private ReadOnly _connectionMutex As Semaphore = New Semaphore(1, 1)
	''' <summary>
	''' Serialises TimedOut so overlapping 421 replies are handled one at a time.
	''' </summary>
	Private ReadOnly _timeoutMutex As Semaphore = New Semaphore(1, 1)

	Sub New(ByRef frmMain As FormMain)
		' The key is assigned once, before any client is created.
		Licenser.LicenseKey = "XXXXX-XXXXX-XXXXX-XXXX"
		_frmMain = frmMain
		' Setup the xceed objects
		Dim logPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
		' Trace logs go into a nested folder under the user's application data directory, and each
		' level is created if it is missing.
		logPath &= "\DALSATIX\"
		If Not System.IO.Directory.Exists(logPath) Then
			System.IO.Directory.CreateDirectory(logPath)
		End If
		logPath &= "FTPSiteManager3\"
		If Not System.IO.Directory.Exists(logPath) Then
			System.IO.Directory.CreateDirectory(logPath)
		End If

		For i As Integer = 0 To 9
			_xceedDic(i) = New AsyncFtpClient
			_keyDic.Add(_xceedDic(i), i)
			' Each semaphore starts at zero, so no slot can be acquired until Connect or
			' Connect(key) marks it connected and releases it.
			semaphores(i) = New Semaphore(0, 1)
			connected(i) = False
			Try
				' Slot i writes to FtpLog(i+1).log; if the file cannot be opened, the client
				' simply runs without a trace writer.
				_xceedDic(i).TraceWriter = New IO.StreamWriter(logPath & "FtpLog" & CStr(i + 1) & ".log")
			Catch
			End Try

			_xceedDic(i).Timeout = TIMEOUT
			_xceedDic(i).KeepAliveInterval = 0
			AddHandler _xceedDic(i).FileTransferStatus, AddressOf FileTransferStatus
			AddHandler _xceedDic(i).Disconnected, AddressOf Disconnected
			AddHandler _xceedDic(i).ReplyReceived, AddressOf ReplyReceived
		Next
	End Sub

	Private Sub ReplyReceived(sender As Object, e As ReplyReceivedEventArgs)
		Dim client As AsyncFtpClient = CType(sender, AsyncFtpClient)
		Dim index As Integer = _keyDic(client)
		' FTP reply 421 means the server is closing the control connection. The handling runs on a
		' pool thread so the library's event thread is not blocked by the disconnect and
		' reconnect.
		If e.Reply.ReplyCode = 421 Then
			Task.Run(Sub()
				         TimedOut(index)
			         End Sub)
		End If
	End Sub

	Private Sub FileTransferStatus(sender As Object, e As Xceed.Ftp.FileTransferStatusEventArgs)
		Dim xArgs As New LMFileTransferStatusEventArgs With {
			.BytesPerSecond = e.BytesPerSecond, .BytesTransferred = e.BytesTransferred, .BytesPercent = e.BytesPercent, .BytesTotal = e.BytesTotal, .RemoteFileName = e.RemoteFilename
		}
		Dim client As AsyncFtpClient = CType(sender, AsyncFtpClient)
		' Progress is forwarded to the form together with the slot index, so the form can show one
		' progress line per connection.
		_frmMain.FileTransfer(_keyDic(client), xArgs)
	End Sub

	Private Sub Disconnected(sender As Object, e As EventArgs)
		Dim client As AsyncFtpClient = CType(sender, AsyncFtpClient)
		Dim key As Integer = _keyDic(client)
		' The slot is only handled once. WaitOne(0) takes the semaphore only if the client is
		' idle; a busy slot keeps its count until its operation releases it.
		If connected(key) Then
			semaphores(key).WaitOne(0)
			connected(key) = False
			' When the whole session is being shut down on purpose, _connected is already False
			' and no drop check is made.
			If _connected Then
				CheckConnection()
			End If
		End If
	End Sub

	''' <summary>Gets or sets if the client has been aborted. If set to true it will stop transfering files.</summary>
	Public Property Aborted As Boolean Implements IMultiXceedFtp.Aborted
		Set(value As Boolean)
			_abort = value
		End Set
		Get
			Return _abort
		End Get
	End Property

	Private Sub Release(key As Integer)
		' A disconnected slot is never signalled, so GetAvailableXceed cannot hand it out.
		If connected(key) Then semaphores(key).Release()
	End Sub

	Private Function GetConnectionCount() As Integer
		Dim _connectionCount As Integer = 0
		For i As Integer = 0 To 9
			If connected(i) Then _connectionCount += 1
		Next
		Return _connectionCount
	End Function

	Public Function GetCurrentFolder() As String Implements IMultiXceedFtp.GetCurrentFolder
		Return _currentFolder
	End Function

	''' <summary>
	''' Only client 0 is moved here; the other clients are synced later by ChangeToCurrentFolder
	''' before a transfer. _currentFolder is tracked as a string: "/pub" plus "docs" gives
	''' "/pub/docs", while "/x" replaces it outright.
	''' </summary>
	Public Function SetCurrentFolder(folder As String) As Boolean Implements IMultiXceedFtp.SetCurrentFolder
		If _connected Then
			semaphores(0).WaitOne()
			Try
				_xceedDic(0).ChangeCurrentFolder(folder)
				If folder(0) = "/" Then
					_currentFolder = folder
				Else
					If _currentFolder <> "/" Then
						_currentFolder &= "/"
					End If
					_currentFolder &= folder
				End If
				Return True
			Catch ex As Exception
				MsgBox(ResMan.GetString("ChrDirFailed"), vbExclamation)
			Finally
				' Runs after Return True as well, so client 0 is always handed back.
				Release(0)
			End Try
		End If
		Return False
	End Function

	Public Function ChangeToParentFolder() As Boolean Implements IMultiXceedFtp.ChangeToParentFolder
		If _connected Then
			If _currentFolder = "/" Then Return False
			semaphores(0).WaitOne()
			Try
				_xceedDic(0).ChangeToParentFolder()
				' The path is cut at its last slash: "/pub/docs" becomes "/pub", and "/pub"
				' becomes "", which the next line turns back into "/".
				_currentFolder = _currentFolder.Remove(_currentFolder.LastIndexOf("/", StringComparison.Ordinal))
				If _currentFolder = "" Then _currentFolder = "/"
				Return True
			Catch ex As Exception
				MsgBox(ResMan.GetString("ChrDirFailed"), vbExclamation)
			Finally
				Release(0)
			End Try
		End If
		Return False
	End Function

	Public ReadOnly Property IsBusy As Boolean Implements IMultiXceedFtp.IsBusy
		Get
			Return _xceedDic.Any(Function(x) x.Busy)
		End Get
	End Property

	''' <summary>
	''' Returns the lowest-numbered slot that is connected and busy, or 0 when none is busy.
	''' </summary>
	Public ReadOnly Property GetMainConnection As Integer Implements IMultiXceedFtp.GetMainConnection
		Get
			For i As Integer = 0 To 9
				If connected(i) Then If _xceedDic(i).Busy Then Return i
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
			If _xceedDic(0).ServerAddress Is Nothing Then
				Return Nothing
			Else
				Return _xceedDic(0).ServerAddress.Address.ToString()
			End If
		End Get
	End Property

	''' <summary>
	''' Slot 0 is skipped because SetCurrentFolder and ChangeToParentFolder already keep it in
	''' _currentFolder. Each other connected client is taken, moved, and released in turn. The first
	''' failure aborts the batch and stops the loop.
	''' </summary>
	Private Sub ChangeToCurrentFolder()
		For i As Integer = 1 To 9
			If connected(i) Then
				semaphores(i).WaitOne()
				Try
					_xceedDic(i).ChangeCurrentFolder(_currentFolder)
				Catch ex As Exception
					Abort()
					_frmMain.Exception(ex)
					Exit For
				Finally
					Release(i)
				End Try
			End If
		Next
	End Sub

	''' <summary>
	''' The slot is acquired on the caller's thread and blocks until a client is free. This
	''' throttles the loop in UploadFiles to the number of connected clients. The started task then
	''' owns the slot, and TransferFile releases it.
	''' </summary>
	Private Sub SendFile(localFileName As String, remoteFileName As String, entry As DirEntry)
		Dim key As Integer = GetAvailableXceed()
		_xceedDic(key).RepresentationType = GetRepresentationType(localFileName)
		Task.Factory.StartNew(Function() TransferFile(localFileName, remoteFileName, entry, key, True, 0),
		                      CancellationToken.None, TaskCreationOptions.AttachedToParent, TaskScheduler.Default)
	End Sub

	Public Sub ReceiveFile(remoteFileName As String, localFileName As String, entry As DirEntry) Implements IMultiXceedFtp.ReceiveFile
		Dim key As Integer = GetAvailableXceed()
		_xceedDic(key).RepresentationType = GetRepresentationType(remoteFileName)
		Task.Factory.StartNew(Function() TransferFile(localFileName, remoteFileName, entry, key, False, 0),
		                      CancellationToken.None, TaskCreationOptions.AttachedToParent, TaskScheduler.Default)
	End Sub

	''' <summary>
	''' Runs on the main client 0 and blocks until it is idle. Failures return False and are only
	''' shown while the session has not dropped.
	''' </summary>
	Public Function RenameFile(fileName As String, newFileName As String) As Boolean Implements IMultiXceedFtp.RenameFile
		semaphores(0).WaitOne()
		Try
			_xceedDic(0).RenameFile(fileName, newFileName)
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

	''' <summary>
	''' Uses the same client call as RenameFile; only the name of the interface member differs.
	''' </summary>
	Public Function RenameFolder(fileName As String, newFileName As String) As Boolean Implements IMultiXceedFtp.RenameFolder
		semaphores(0).WaitOne()
		Try
			_xceedDic(0).RenameFile(fileName, newFileName)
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
		' The listing is pushed to the form while client 0 is still held, and errors are reported
		' unless the session has dropped.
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

	''' <summary>
	''' Callers get Nothing instead of an exception when the listing fails.
	''' </summary>
	Public Function GetFolderContents(folderMask As String) As List(Of LMRemoteFile) Implements IMultiXceedFtp.GetFolderContents
		semaphores(0).WaitOne()
		Try
			Return GetFolderContentsInner(folderMask)
		Catch
			Return Nothing
		Finally
			Release(0)
		End Try
	End Function

	''' <summary>
	''' The caller must already hold semaphore 0. Items are mapped to the app's own file type, with
	''' their kind converted by ToType.
	''' </summary>
	Private Function GetFolderContentsInner(folderMask As String) As List(Of LMRemoteFile)
		Return _xceedDic(0).GetFolderContents(folderMask).OfType(Of FtpItemInfo)().Select(Function(item As FtpItemInfo) New LMRemoteFile _
			With {.DateTime = item.DateTime, .IsEmpty = item.IsEmpty, .Name = item.Name, .Size = item.Size, .Type = ToType(item.Type)}).ToList()
	End Function

	''' <summary>
	''' Safely aborts the file transfer.
	''' </summary>
	Public Sub Abort() Implements IMultiXceedFtp.Abort
		' The flag is set first so queued TransferFile calls and loops stop. Only clients that are
		' currently busy get a library Abort, and any error from that is swallowed.
		_abort = True
		For Each xclient As AsyncFtpClient In _xceedDic
			If xclient.Busy Then
				Try
					xclient.Abort()
				Catch ex As Exception
					printException(ex)
				End Try
			End If
		Next
	End Sub

	Public Function CreateFolder(newFolder As String) As Boolean Implements IMultiXceedFtp.CreateFolder
		Dim connection As Integer = 0
		' During a transfer client 0 may be busy sending, so any free slot is used instead. A
		' failure in that case also aborts the whole batch.
		If _frmMain.TransferInProgress Then
			connection = GetAvailableXceed()
		Else
			semaphores(0).WaitOne()
		End If
		Try
			_xceedDic(connection).CreateFolder(newFolder)
		Catch ex As Exception
			If _frmMain.TransferInProgress Then Abort()
			If Not _dropped Then
				_frmMain.Exception(ex)
			End If
			Return False
		Finally
			Release(connection)
		End Try
		Return True
	End Function

	Private Sub Delete(fileName As String, folder As Boolean)
		_frmMain.SetLabelText(_frmMain.m_frmDeleteProgress.lblFile, ResMan.GetString("Deleting") & " " & fileName & "...")

		' Deletes always run on client 0, which is held for the whole retry loop.
		semaphores(0).WaitOne()
		Dim done As Boolean = False
		While Not done
			Try
				If folder Then
					_xceedDic(0).DeleteFolder(fileName)
				Else
					_xceedDic(0).DeleteFile(fileName)
				End If
				done = True
			Catch ex As Exception
				If _abort Then
					done = True
				Else
					' The failure dialog must run on the form's UI thread, so it is invoked. Retry
					' loops again, Abort sets the batch abort flag, and any other answer skips
					' this item.
					Dim result As Integer = _frmMain.Invoke(New Func(Of Integer)(Function()
						                                                             Return _frmMain.DeleteFailure(fileName)
					                                                             End Function))
					If result <> DialogResult.Retry Then
						If result = DialogResult.Abort Then
							_abort = True
						End If
						done = True
					End If
				End If
			End Try
		End While

		Release(0)
	End Sub

	''' <summary>
	''' Treats the session as dropped when no slot is connected, or when some are connected but no
	''' transfer is running. Dropped itself only acts if client 0 is the one that is lost.
	''' </summary>
	Private Sub CheckConnection()
		Dim live As Boolean = False
		For i As Integer = 0 To 9
			If connected(i) Then
				live = True
				Exit For
			End If
		Next
		If live Then
			If Not _frmMain.TransferInProgress Then
				Dropped()
			End If
		Else
			Dropped()
		End If
	End Sub

	Public Sub Dropped() Implements IMultiXceedFtp.Dropped
		If _connected Then
			' Losing extra connections alone never ends the session; only the loss of main client
			' 0 does.
			If Not connected(0) Then
				_dropped = True
				Disconnect()
				If _frmMain.InvokeRequired = True Then
					' Disconnected on the form is marshalled to the UI thread when called from a
					' worker or event thread.
					_frmMain.Invoke(New MethodInvoker(AddressOf _frmMain.Disconnected))
				Else
					_frmMain.Disconnected()
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Connects to the MultiXceedFtp.
	''' </summary>
	''' <returns>Either a succes result with 0 as returned Integer and an empty string, or a failed result with a non-zero return code and an error message.</returns>
	Public Function Connect() As KeyValuePair(Of Integer, String) Implements IMultiXceedFtp.Connect
		Try
			' Only client 0 is connected here; the others are added later by SetConnectionAmount
			' through Connect(key). Return code 1 means the connect or TLS/SSL handshake failed,
			' and 2 means the login failed.
			Select Case _connection.authType
				Case AuthenticationType.NONE
					_xceedDic(0).Connect(_connection.host, _connection.port)
				Case AuthenticationType.TLS_EXPLICIT
					_xceedDic(0).Connect(_connection.host, _connection.port)
					_xceedDic(0).Authenticate(AuthenticationMethod.Tls, VerificationFlags.VerifyServer, Nothing)
				Case AuthenticationType.TLS_IMPLICIT
					_xceedDic(0).Connect(_connection.host, _connection.port, AuthenticationMethod.Tls, VerificationFlags.VerifyServer, Nothing)
				Case AuthenticationType.SSL_EXPLICIT
					_xceedDic(0).Connect(_connection.host, _connection.port)
					_xceedDic(0).Authenticate(AuthenticationMethod.Ssl, VerificationFlags.VerifyServer, Nothing)
				Case AuthenticationType.SSL_IMPLICIT
					_xceedDic(0).Connect(_connection.host, _connection.port, AuthenticationMethod.Ssl, VerificationFlags.VerifyServer, Nothing)
			End Select
		Catch ex As Exception
			Return New KeyValuePair(Of Integer, String)(1, ex.Message)
		End Try

		Try
			If _connection.username <> "" Then
				_xceedDic(0).Login(_connection.username, _connection.password)
			Else
				_xceedDic(0).Login()
			End If
		Catch ex As Exception
			' After a failed login the socket is closed, and the inner exception's message is
			' preferred because it usually carries the server's reason.
			_xceedDic(0).Disconnect()
			If ex.InnerException IsNot Nothing Then
				ex = ex.InnerException
			End If
			Return New KeyValuePair(Of Integer, String)(2, ex.Message)
		End Try
		connected(0) = True
		' Client 0 becomes acquirable only once its state is marked connected; the session-wide
		' flags are reset after that.
		Release(0)
		_abort = False
		_currentFolder = "/"
		_connected = True
		_dropped = False
		Return New KeyValuePair(Of Integer, String)(0, "")
	End Function

	Private Sub Disconnect(key As Integer)
		' Blocks until the slot is idle, then keeps its semaphore taken, so the slot stays
		' unavailable until Connect(key) releases it again.
		semaphores(key).WaitOne()
		connected(key) = False
		Try
			_xceedDic(key).Disconnect()
		Catch
		End Try
	End Sub

	''' <summary>
	''' Disconnects the MultiXceedFtp.
	''' </summary>
	Public Sub Disconnect() Implements IMultiXceedFtp.Disconnect
		' _connected is cleared first so GetAvailableXceed loops exit and the Disconnected handler
		' skips CheckConnection. Abort then frees busy clients so Disconnect(i) does not wait
		' forever on a running transfer.
		_connected = False
		Abort()
		For i As Integer = 0 To 9
			If connected(i) Then
				Disconnect(i)
			End If
			' Also closes clients the library still reports as connected even though their slot
			' flag is already False.
			If _xceedDic(i).Connected Then
				Try
					_xceedDic(i).Disconnect()
				Catch
				End Try
			End If
		Next
	End Sub

	Public Sub SetConnection(ByVal c As DALSATIXHostingServer) Implements IMultiXceedFtp.SetConnection
		_connection = c

		Dim proxy As HttpProxyClient = Nothing

		' A proxy is used only when both the global config and this server enable the firewall. It
		' is assigned only to clients not currently connected, while passive mode is set on all of
		' them.
		If g_ftpConfig.useFirewall AndAlso c.useFirewall Then
			proxy = New HttpProxyClient(g_ftpConfig.firewallAddress, CInt(g_ftpConfig.firewallPort), g_ftpConfig.firewallUsername, g_ftpConfig.firewallPassword)
		End If
		For Each ftp In _xceedDic
			ftp.PassiveTransfer = c.passiveMode
			If Not ftp.Connected Then ftp.Proxy = proxy
		Next
	End Sub


	Private Function GetAvailableXceed() As Integer
		While _connected
			' WaitAny takes the lowest-indexed signalled semaphore, so lower slots are preferred.
			' It retries every five seconds while connected; after a disconnect it returns 0
			' without holding any semaphore.
			Dim key As Integer = WaitHandle.WaitAny(semaphores, 5000)
			If key <> WaitHandle.WaitTimeout Then
				Return key
			End If
		End While
		Return 0
	End Function

	Public Sub DeleteFiles(ByVal col As Collection, ByVal olderThan As String) Implements IMultiXceedFtp.DeleteFiles
		' Sets the worker thread's culture to the form's culture so resource strings and dialogs
		' are localised.
		Thread.CurrentThread.CurrentCulture = _frmMain.m_cultureInfo
		Thread.CurrentThread.CurrentUICulture = _frmMain.m_cultureInfo
		_abort = False
		For k As Integer = 1 To col.Count
			If _abort Then Exit For
			Dim entry As DirEntry = CType(col(k).Tag, DirEntry)
			If entry.dType = DirEntryType.DET_FILE Then
				'Checking if the file is too young to delete
				If olderThan = vbNullString Or entry.sDate < olderThan Then
					Delete(entry.filename, False)
				End If
			ElseIf entry.dType = DirEntryType.DET_DIRECTORY Then
				_frmMain.SetLabelText(_frmMain.m_frmDeleteProgress.lblFile, ResMan.GetString("FtpRemoteListing"))
				Dim col2 As Collection
				Try
					' If the remote branch cannot be listed, the whole delete run stops, including
					' any later items.
					col2 = _frmMain.GetRemoteBranch(entry.filename)
				Catch ex As Exception
					Exit Sub
				End Try

				' The branch is walked from its last entry to its first, and the folder itself is
				' removed only after its contents.
				For l As Integer = col2.Count To 1 Step -1
					If _abort Then Exit Sub
					Dim entry2 As DirEntry = CType(col2(l), DirEntry)
					If entry2.dType = DirEntryType.DET_FILE Then
						'Checking if the file is too young to delete
						If olderThan = vbNullString Or entry2.sDate < olderThan Then
							Delete(entry.filename & "/" & entry2.filename, False)
						End If
					ElseIf entry2.dType = DirEntryType.DET_DIRECTORY Then
						' Subfolders and the folder itself are removed only when there is no age
						' filter, since they may still hold files that are too young to delete.
						If olderThan = vbNullString Then
							Delete(entry.filename & "/" & entry2.filename, True)
						End If
					End If
				Next

				If olderThan = vbNullString Then
					Delete(entry.filename, True)
				End If
			End If
		Next
	End Sub

	Public Sub UploadFiles(ByVal col As Collection, ByVal renames As Dictionary(Of String, String)) Implements IMultiXceedFtp.UploadFiles
		_abort = False
		' Helper clients must be in the same remote folder as client 0 before files are sent with
		' relative names.
		ChangeToCurrentFolder()
		For i As Integer = 1 To col.Count
			If _abort Then Exit For
			Dim entry As DirEntry = CType(col(i), DirEntry)
			If entry.dType = DirEntryType.DET_FILE Then
				Dim s As String = entry.filename
				' The renames map is keyed by the original file name and gives the remote name to
				' use.
				If renames.ContainsKey(s) Then s = renames(s)
				SendFile(entry.fullpath, s, entry)
			ElseIf entry.dType = DirEntryType.DET_DIRECTORY Then
				' Folders are created in the current remote folder, in the same order as the
				' collection.
				CreateFolder(entry.filename)
			End If
		Next

	End Sub

	Public Sub DownloadFiles(ByVal col As Collection, ByVal renames As Dictionary(Of String, String), ByVal localDir As String) Implements IMultiXceedFtp.DownloadFiles
		_abort = False
		ChangeToCurrentFolder()
		For i As Integer = 1 To col.Count
			If _abort Then Exit For
			Dim entry As DirEntry = CType(col(i), DirEntry)
			If entry.dType = DirEntryType.DET_FILE Then
				Dim s As String = entry.filename
				If renames.ContainsKey(s) Then s = renames(s)
				' The local path is built by plain concatenation, so localDir must already end
				' with a path separator.
				ReceiveFile(entry.filename, localDir & s, entry)
			ElseIf entry.dType = DirEntryType.DET_DIRECTORY Then
				Try
					' Only an access-denied error aborts the batch; other exceptions from creating
					' the directory are not caught here.
					My.Computer.FileSystem.CreateDirectory(localDir & entry.filename)
				Catch ex As UnauthorizedAccessException
					Abort()
					_frmMain.Exception(ex)
				End Try
			End If
		Next
	End Sub

	Private Sub printException(ex As Exception)
		ex = ex.InnerException
		While (Not ex Is Nothing)
			ex = ex.InnerException
		End While
	End Sub


	Private Function ToType(type As FtpItemType) As LMFtpItemType
		Select Case type
			Case Xceed.Ftp.FtpItemType.File
				Return LMFtpItemType.File
			Case Xceed.Ftp.FtpItemType.Folder
				Return LMFtpItemType.Folder
			Case Xceed.Ftp.FtpItemType.Link
				Return LMFtpItemType.Link
			Case Else
				Return LMFtpItemType.Unknown
		End Select
	End Function

	''' <summary>
	''' Grows first by scanning up from slot 0 and connecting the first disconnected slot; after
	''' each success the scan restarts near the start. It then shrinks from slot 9 downward. For
	''' example, with slots 0 to 4 connected and count 3, slot 4 and then slot 3 are disconnected.
	''' </summary>
	Public Async Function SetConnectionAmount(ByVal count As Integer) As Task Implements IMultiXceedFtp.SetConnectionAmount
		If _connected Then
			_connectionMutex.WaitOne()

			Dim index As Integer = 0
			While count > GetConnectionCount()
				If _connected AndAlso Not _abort Then
					If Not connected(index) Then
						Dim done As Boolean = Await Connect(index)
						If done Then
							index = 0
						Else
							_connectionMutex.Release()
							Return
						End If
					End If
				Else
					_connectionMutex.Release()
					Return
				End If
				index += 1
			End While

			'Disconnect the clients until we reached the desired amount
			index = 9
			While count < GetConnectionCount()
				If _connected AndAlso Not _abort Then
					If connected(index) Then
						' Waits for the slot to go idle, so shrinking can block until that
						' client's current operation ends.
						Disconnect(index)
						index = 9
					End If
				Else
					_connectionMutex.Release()
					Return
				End If
				index -= 1
			End While
			_connectionMutex.Release()
		End If
	End Function

	Private Async Sub TimedOut(key As Integer)
		_timeoutMutex.WaitOne()

		' Acts only if the slot's semaphore can be taken at once, meaning the client is idle. A
		' busy client's timeout surfaces in TransferFile instead.
		If _connected AndAlso semaphores(key).WaitOne(0) Then
			connected(key) = False
			Try
				_xceedDic(key).Disconnect()
			Catch : End Try
			'Attempt reconnect
			If key = 0 Then
				CheckConnection()
			Else
				Await Connect(key)
			End If
		End If

		_timeoutMutex.Release()
	End Sub

	Private Async Function TransferFile(localFileName As String, remoteFileName As String, entry As DirEntry, key As Integer, upload As Boolean, tries As Integer) As Task(Of Boolean)
		' A transfer queued before an abort still owns its slot, so it must release the slot
		' before returning.
		If _abort Then
			Release(key)
			Return False
		End If
		Dim ftpEx As FtpException = Nothing
		Try
			If upload Then
				_xceedDic(key).SendFile(localFileName, remoteFileName, False)
			Else
				_xceedDic(key).ReceiveFile(remoteFileName, localFileName)
			End If
			_frmMain.FileTransfered()

			'no crash
			Release(key)
			Return True

		Catch ex As FtpAbortException

		Catch ex As FtpException
			ftpEx = ex
		Catch ex As Exception
			_frmMain.m_frmLog.PushDirEntry(entry, ex.Message)
		End Try

		Dim manualDispose As Boolean = False

		If ftpEx IsNot Nothing Then
			'timeout
			If TypeOf ftpEx.InnerException Is FtpTimeoutException Then
				' On a timeout the slot is marked down and reconnected. Connect(key) releases the
				' slot itself on success, so manualDispose stops a second Release at the end.
				connected(key) = False
				Try
					_xceedDic(key).Abort()
				Catch : End Try
				Try
					_xceedDic(key).Disconnect()
				Catch : End Try
				Dim done As Boolean = Await Connect(key)
				If done Then manualDispose = True
				' The retry takes whichever slot is free next, which may be a different client,
				' and passes tries+1, so only MAX_RETRIES retries happen.
				If _connected AndAlso tries < MAX_RETRIES Then
					key = GetAvailableXceed()
					_xceedDic(key).RepresentationType = GetRepresentationType(localFileName)
					Return Await TransferFile(localFileName, remoteFileName, entry, key, upload, tries + 1)
				End If
			End If

			'IOException (no permission)
			If ftpEx.InnerException IsNot Nothing Then
				' An IOException two levels deep aborts the whole batch, not just this file.
				If TypeOf ftpEx.InnerException.InnerException Is IO.IOException Then Abort()
				_frmMain.m_frmLog.PushDirEntry(entry, ftpEx.InnerException.Message)
			Else
				_frmMain.m_frmLog.PushDirEntry(entry, ftpEx.Message)
			End If
		End If
		If Not manualDispose Then Release(key)
		Return False
	End Function

	''' <summary>
	''' Downloads the entry's remote name to its full local path and awaits the result, so the
	''' caller learns whether the file arrived.
	''' </summary>
	Public Async Function ExecuteFile(ByVal entry As DirEntry) As Task(Of Boolean) Implements IMultiXceedFtp.ExecuteFile
		Dim key As Integer = GetAvailableXceed()
		_xceedDic(key).RepresentationType = GetRepresentationType(entry.filename)
		Return Await Task.Run(Async Function()
			                      Return Await TransferFile(entry.fullpath, entry.filename, entry, key, False, 0)
		                      End Function)
	End Function

	' !!!!!!!!! MAKE SURE TO CHANGE THE "REGION" IF CHANGES ARE MADE TO CONNECT() !!!!!!!!! 

	'Connecting a specific ftp client
	Private Async Function Connect(key As Integer) As Task(Of Boolean)
		' Never reconnects after the session has been closed, because Disconnect() clears
		' _connected first.
		If Not _connected Then Return False
		Dim reconnect As Integer = 1
		Do
			Try
				Select Case _connection.authType
					Case AuthenticationType.NONE
						_xceedDic(key).Connect(_connection.host, _connection.port)
					Case AuthenticationType.TLS_EXPLICIT
						_xceedDic(key).Connect(_connection.host, _connection.port)
						_xceedDic(key).Authenticate(AuthenticationMethod.Tls, VerificationFlags.VerifyServer, Nothing)
					Case AuthenticationType.TLS_IMPLICIT
						_xceedDic(key).Connect(_connection.host, _connection.port, AuthenticationMethod.Tls, VerificationFlags.VerifyServer, Nothing)
					Case AuthenticationType.SSL_EXPLICIT
						_xceedDic(key).Connect(_connection.host, _connection.port)
						_xceedDic(key).Authenticate(AuthenticationMethod.Ssl, VerificationFlags.VerifyServer, Nothing)
					Case AuthenticationType.SSL_IMPLICIT
						_xceedDic(key).Connect(_connection.host, _connection.port, AuthenticationMethod.Ssl, VerificationFlags.VerifyServer, Nothing)
				End Select
				Exit Do
			Catch ex As Exception
				' The third failed attempt returns here before any further delay, so the loop can
				' only fall through via Exit Do.
				If reconnect = MAX_RECONNECTS Then
					CheckConnection()
					Return False
				End If
			End Try
			Await Task.Delay(RECONNECT_DELAY)
			reconnect += 1
		Loop While reconnect <= MAX_RECONNECTS

		Try
			If _connection.username <> "" Then
				_xceedDic(key).Login(_connection.username, _connection.password)
			Else
				_xceedDic(key).Login()
			End If
		Catch ex As Exception
			_xceedDic(key).Disconnect()
			CheckConnection()
			Return False
		End Try

		' A new client starts in the server's default folder, so it is moved to the session's
		' current folder before it is offered for transfers.
		If _currentFolder <> "/" Then
			Try
				_xceedDic(key).ChangeCurrentFolder(_currentFolder)
			Catch ex As Exception
				_xceedDic(key).Disconnect()
				CheckConnection()
				Return False
			End Try
		End If
		' The flag must be set before Release, because Release only signals connected slots.
		connected(key) = True
		Release(key)
		Return True
	End Function
	' !!!!!!!!! ATTENTION !!!!!!!!! 
End Class
