' Reports transfer progress to the progress window and handles the main form's local and server
' list activation, the options dialog and the opening of a connection. FileTransfer and
' FileTransfered run on the transfer threads. They keep batch totals under mutexes and per-slot
' speeds under SyncLock, then post their text to the window through BeginInvoke, so a transfer
' thread is never held up by the window. EstablishConnection picks the SFTP or FTP
' multi-connection object from the site's authentication type and connects. It then starts the
' connection-count change in the background and shows the site's remote and local folders.
Imports System.IO
Imports System.Text
Imports System.Drawing.Imaging
Imports Xceed.Ftp

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Choices for a target file that already exists: ask each time (0), replace all (1) or skip
    ''' all (2).
    ''' </summary>
    Private Enum EXISTING_FILE_ACTIONS As Integer
        ASK = 0
        REPLACE_ALL = 1
        SKIP_ALL = 2
    End Enum

    ''' <summary>
    ''' Positions of the images in the list the form uses for desktop, documents, computer, folder
    ''' and connection entries.
    ''' </summary>
    Private Enum IMAGE_INDEXES As Integer
        IMG_DESKTOP = 0
        IMG_MY_DOCUMENTS = 1
        IMG_MY_COMPUTER = 2
        IMG_FOLDER = 3
        IMG_CONNECTION = 4
    End Enum

    ''' <summary>
    ''' Signatures used to marshal control updates onto the control's own thread through Invoke or
    ''' BeginInvoke.
    ''' </summary>
    Public Delegate Sub RefreshProgressBarValueDelegate(ByVal progressBarObject As System.Windows.Forms.ProgressBar)
    Public Delegate Sub SetLabelTextDelegate(ByVal LabelObject As System.Windows.Forms.Label, ByVal Value As String)
    Public Delegate Sub SetProgressBarValueDelegate(ByVal progressBarObject As System.Windows.Forms.ProgressBar, ByVal value As Integer)

    ''' <summary>
    ''' Sets a label from any thread; Invoke blocks the caller until the label's thread has set it.
    ''' </summary>
    Public Sub SetLabelText(ByVal LabelObject As System.Windows.Forms.Label, ByVal Value As String)
        If LabelObject.InvokeRequired() Then
            ' The delegate points back at this method, so the marshalled call finds InvokeRequired
            ' false and takes the Else branch.
            Dim d As New SetLabelTextDelegate(AddressOf SetLabelText)
            LabelObject.Invoke(d, New Object() {LabelObject, Value})
        Else
            LabelObject.Text = Value
        End If
    End Sub

    ''' <summary>
    ''' Progress of the file on transfer slot key (0 to 9), raised on the transfer threads. The
    ''' batch totals are kept on every call; the progress window is updated at most every 500 ms,
    ''' through BeginInvoke so that a transfer thread never waits for the window.
    ''' </summary>
    Public Sub FileTransfer(ByVal key As Integer, ByVal e As LMFileTransferStatusEventArgs)
        ' A null remote name maps to "", so every nameless report shares one statuses entry.
        Dim name As String = If(e.RemoteFileName, "")
        Dim previous As Long = 0
        Dim tick As Long = GetTickCount()
        Dim update As Boolean
        Dim total As Long
        Dim speed As Long = 0
        Dim slots As Integer

        ' The lock covers statuses, m_totalTransfered and m_lastUpdate across all transfer
        ' threads; the results are copied to locals so the rest runs without it.
        _totalTransferedLock.WaitOne()
        ' statuses holds the bytes already counted for each file; a count lower than the last one
        ' is a new file of the same name.
        If statuses.TryGetValue(name, previous) AndAlso previous > e.BytesTransferred Then previous = 0
        statuses(name) = e.BytesTransferred
        ' Only the growth since the last report is added: a previous 4000 and a current 6000 add
        ' 2000. If a new file of that name then reports 500, previous was reset to 0, so 500 is
        ' added.
        m_totalTransfered += e.BytesTransferred - previous
        total = m_totalTransfered
        ' The final report of a file always passes the 500 ms throttle, so its completed state
        ' reaches the window.
        update = tick - m_lastUpdate >= 500 OrElse e.BytesTransferred = e.BytesTotal
        If update Then m_lastUpdate = tick
        _totalTransferedLock.ReleaseMutex()

        ' _speeds holds the last reported speed of each slot; their sum is the batch speed, and
        ' slots counts only slots that have reported.
        SyncLock _speeds
            _speeds(key) = e.BytesPerSecond
            For Each s As Long In _speeds.Values
                speed += s
            Next
            slots = _speeds.Count
        End SyncLock
        ' The window has no handle once its dialog has ended (after an abort).
        If Not update OrElse Not m_frmProgress.IsHandleCreated Then Exit Sub

        ' _avgSpeed keeps the last ten (time, total bytes) samples; the speed over them stands in
        ' when the protocol reports none (SFTP).
        SyncLock _avgSpeed
            _avgSpeed.Add(New Long() {tick, total})
            ' Index 1 is the oldest sample, so dropping it once there are more than ten keeps a
            ' sliding window.
            If _avgSpeed.Count > 10 Then _avgSpeed.Remove(1)
            Dim first As Long() = _avgSpeed(1)
            ' Example: 3,000,000 bytes now against 1,000,000 bytes 4000 ms earlier gives 500,000
            ' B/s. The tick test avoids dividing by zero when the only sample is the current one.
            If speed = 0 AndAlso tick > first(0) Then speed = (total - first(1)) * 1000 \ (tick - first(0))
        End SyncLock

        ' Average since m_transferStart; Math.Max(1, …) prevents a division by zero in the first
        ' millisecond.
        Dim avg As Long = total * 1000 \ Math.Max(1, tick - m_transferStart)
        ' With no speed reported for this slot, the batch speed is split evenly: 600,000 B/s over
        ' 3 slots gives 200,000.
        Dim slotSpeed As Long = If(e.BytesPerSecond > 0, e.BytesPerSecond, speed \ Math.Max(1, slots))
        ' Bytes become KB rounded half up: 1500 / 1024 + 0.5 = 1.96, which converts to 2.
        Dim currentText As String = FormatBigNum(CLng(e.BytesTransferred / 1024 + 0.5)) & " / " & FormatBigNum(CLng(e.BytesTotal / 1024 + 0.5)) & " " & ResMan.GetString("KB")
        Dim allText As String = FormatBigNum(CLng(total / 1024 + 0.5)) & " / " & FormatBigNum(CLng(m_totalSize / 1024 + 0.5)) & " " & ResMan.GetString("KB")
        Dim currentTime As String = TimeText(If(slotSpeed > 0, (e.BytesTotal - e.BytesTransferred) \ slotSpeed, 0))
        ' Math.Max clamps the remaining bytes at 0 when the counted total passes m_totalSize; a
        ' zero speed shows zero time.
        Dim allTime As String = TimeText(If(speed > 0, Math.Max(0, m_totalSize - total) \ speed, 0))
        ' Kept within 0 to 100 before it is assigned to the progress bar.
        Dim percent As Integer = CInt(Math.Max(0, Math.Min(100, e.BytesPercent)))
        ' Example: 250 of 1000 bytes gives 25; an unknown batch size shows 0.
        Dim allPercent As Integer = If(m_totalSize > 0, CInt(Math.Min(100, total * 100 \ m_totalSize)), 0)

        ' Every value was computed on the transfer thread and is captured here; the lambda itself
        ' runs on the window's thread.
        m_frmProgress.BeginInvoke(New Action(Sub()
                                                 ' A late update must not overwrite the finished state.
                                                 If m_frmProgress.TransferComplete Then Exit Sub
                                                 m_frmProgress.lblFilename.Text = name
                                                 m_frmProgress.lblCurrentBytes.Text = currentText
                                                 m_frmProgress.lblCurrentTime.Text = currentTime
                                                 m_frmProgress.lblCurrentSpeed.Text = FormatBigNum(CLng(slotSpeed / 1024 + 0.5)) & " " & ResMan.GetString("KBS")
                                                 m_frmProgress.lblAvgSpeed.Text = FormatBigNum(CLng(avg / 1024 + 0.5)) & " " & ResMan.GetString("KBS")
                                                 m_frmProgress.lblAllBytes.Text = allText
                                                 m_frmProgress.lblAllTime.Text = allTime
                                                 m_frmProgress.pbCurrent.Value = percent
                                                 m_frmProgress.pbAll.Value = allPercent
                                                 ' The file's row: the remote name may be a rename or
                                                 ' carry no folder (SFTP), so last parts are compared.
                                                 Dim shortName As String = name.Substring(name.Replace("\", "/").LastIndexOf("/") + 1)
                                                 For Each de As DirEntry In colFilestoTransfer
                                                     Dim target As String = If(renames.ContainsKey(de.filename), renames(de.filename), de.filename).Replace("\", "/")
                                                     ' The row matches on its renamed target's last part,
                                                     ' on its own path's last part, or on its whole name;
                                                     ' only the first match is updated.
                                                     If target.Substring(target.LastIndexOf("/") + 1) = shortName OrElse de.filename.Replace("\", "/").EndsWith("/" & shortName) OrElse de.filename = shortName Then
                                                         m_frmProgress.updateProgressBar(CShort(percent), de.filename)
                                                         Exit For
                                                     End If
                                                 Next
                                             End Sub))
    End Sub

    ''' <summary>
    ''' Seconds as "h Hours  m Minutes  s Seconds", as the progress window writes them.
    ''' </summary>
    Private Function TimeText(ByVal seconds As Long) As String
        ' Example: 3725 seconds gives 1 hour, 2 minutes (62 Mod 60) and 5 seconds; \ binds tighter
        ' than Mod.
        Return (seconds \ 3600) & " " & ResMan.GetString("Hours") & "  " & (seconds \ 60 Mod 60) & " " & ResMan.GetString("Minutes") & "  " & (seconds Mod 60) & " " & ResMan.GetString("Seconds")
    End Function

    ''' <summary>
    ''' One more file of the batch is done; called on the transfer threads. Shows "n / total (p%)".
    ''' </summary>
    Public Sub FileTransfered()
        Dim n As UInt32
        ' A separate mutex guards the finished-file count; n keeps this call's value for the text.
        _nbTransferedLock.WaitOne()
        m_nbTransfered += 1UI
        n = m_nbTransfered
        _nbTransferedLock.ReleaseMutex()

        ' An empty batch shows 100%; 3 of 12 shows "3 / 12 (25%)".
        Dim text As String = n & " / " & m_nbTotalFiles & " (" & If(m_nbTotalFiles > 0, n * 100UI \ m_nbTotalFiles, 100UI) & "%)"
        ' The handle check skips windows whose dialog has already ended; SetLabelText then runs on
        ' the window's thread and sets the label directly.
        If m_frmProgress.IsHandleCreated Then m_frmProgress.BeginInvoke(New SetLabelTextDelegate(AddressOf SetLabelText), m_frmProgress.lblAllFiles, text)
    End Sub

    Private Async Sub TimerRemoteDrop_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRemoteDrop.Tick
        ' Disabled first, so one tick starts one upload.
        TimerRemoteDrop.Enabled = False
        Await RemoteUploadFiles(TimerRemoteDropColde, "", 0)
    End Sub

    Private Async Sub listLocal_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles listLocal.ItemActivate

        If listLocal.FocusedItem.Text = ".." Then

            Dim objDir As DirectoryInfo
            Try
                objDir = New DirectoryInfo(LmSystemCombo1.CurrentDir)
                ' At a drive root Parent is Nothing, which throws; the empty Catch then leaves the
                ' folder unchanged.
                If objDir.Exists AndAlso objDir.Parent.Exists Then
                    LmSystemCombo1.CurrentDir = objDir.Parent.FullName
                    ' Synchronised browsing makes the same move on the server.
                    If butToggleSynchBrowsing.Pressed Then AttemptRemoteDirChange("<CDUP>")
                End If
            Catch
            End Try
            Exit Sub
        End If

        Dim de As Globals.DirEntry
        ' Each row's Tag holds its DirEntry.
        de = listLocal.FocusedItem.Tag

        If de.dType = DirEntryType.DET_FILE Then
            ' A setting of 0 uploads the file; any other value opens it locally.
            If g_ftpConfig.openOnLocalDblClick = 0 Then
                Await upload()
            Else
                ExecuteLocal()
            End If
        ElseIf de.dType = DirEntryType.DET_MY_COMPUTER Then
            LmSystemCombo1.CurrentDir = "<MY.COMPUTER>"
        Else
            LmSystemCombo1.CurrentDir = de.fullpath
            ' Only plain directories trigger the synchronised remote move, and they pass their
            ' name rather than the full path.
            If de.dType = DirEntryType.DET_DIRECTORY AndAlso butToggleSynchBrowsing.Pressed Then AttemptRemoteDirChange(de.filename)
        End If
    End Sub

    Private Sub Options()


        Dim formCfg As FormConfig = New FormConfig(Me)
        formCfg.ShowDialog()
        If formCfg.blnOkPressed Then
            ' An empty field becomes 1 connection; otherwise the text is stored and converted
            ' later with CInt.
            If formCfg.txtMaxTransfer.Text.Equals("") Then
                g_ftpConfig.nbTransferString = 1
            Else
                g_ftpConfig.nbTransferString = formCfg.txtMaxTransfer.Text
            End If

            ' The connection count is changed in the background without waiting; the settings are
            ' saved at once.
            Task.Run(Async Function()
                         Await multiXceed.SetConnectionAmount(CInt(g_ftpConfig.nbTransferString))
                     End Function)

            g_ftpConfig.Save()

        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' after its fields have been read.
        formCfg.Dispose()
    End Sub

    ''' <summary>
    ''' Returns True once connected; with showMsgs False, the UI refreshes and the exception message
    ''' are skipped, but a failed connect still shows its message.
    ''' </summary>
    Public Function EstablishConnection(ByRef con As DALSATIXHostingServer, Optional ByVal showMsgs As Boolean = True) As Boolean

        Cursor = Cursors.WaitCursor

        ' Cleared so that an earlier abort does not let the Catch When filter end this attempt
        ' silently.
        m_abortBatch = False
        EstablishConnection = False
        Try

            If showMsgs Then FtpOperationInProgress = True
            If showMsgs Then Me.cboRemoteDir.Refresh()
            If showMsgs Then Me.listLocal.Refresh()
            If showMsgs Then Me.listServer.Refresh()
            ' Only SFTP sites get the SFTP implementation; every other authentication type uses
            ' FTP.
            If con.authType = AuthenticationType.SFTP Then
                multiXceed = New MultiXceedSFtp(Me)
            Else
                multiXceed = New MultiXceedFtp(Me)
            End If
            multiXceed.SetConnection(con)
            Dim outVal As KeyValuePair(Of Integer, String) = multiXceed.Connect()
            ' A key of 0 is success; any other key shows the server text and returns False.
            If outVal.Key <> 0 Then
                If outVal.Key = 1 Then
                    MsgBox(ResMan.GetString("ConnectionFailed") & vbCrLf & vbCrLf & ResMan.GetString("ServerMsg") & vbCrLf & outVal.Value, MsgBoxStyle.Exclamation, "")
                Else
                    MsgBox(ResMan.GetString("ConnectionFailed") & vbCrLf & vbCrLf & ResMan.GetString("ServerMsg") & vbCrLf & outVal.Value, MsgBoxStyle.Exclamation, "")
                End If
                Cursor = Me.DefaultCursor
                EstablishConnection = False
                Exit Function
            Else

                Task.Run(Async Function()
                             Await multiXceed.SetConnectionAmount(CInt(g_ftpConfig.nbTransferString))
                         End Function)
            End If

            m_currentCon = con
            m_atRootRemote = False
            EstablishConnection = True

            If showMsgs Then Me.listServer.Items.Clear()
            ' The site's folder is used unless it is "/" or the change fails; in both of those
            ' cases the root is shown.
            If con.remoteDir <> "/" AndAlso multiXceed.SetCurrentFolder(con.remoteDir) Then
                UpdateRemoteBar(con.remoteDir)
            Else
                UpdateRemoteBar("/")
            End If

            Me.listServer.Focus()
            Me.RibbonFile.CurrentTabPage = Me.RibbonTabPage2
            ' The local folder is applied only if it exists and showMsgs is set.
            If con.localDir <> "" AndAlso New System.IO.DirectoryInfo(con.localDir).Exists Then
                If showMsgs Then LmSystemCombo1.CurrentDir = con.localDir

            End If

            If Not currentProject Is Nothing Then
                ' The file name is appended directly to currentProject.
                WritePrivateProfileString("Connection", "DisplayName", con.displayName, currentProject & "lmftp.ini")
                WritePrivateProfileString("Connection", "RemoteFolder", con.remoteDir, currentProject & "lmftp.ini")
            End If

        Catch When m_abortBatch
            ' A failure leaves with the value set so far: False until the connection is made.
            Exit Function
        Catch ex As Exception
            If showMsgs Then MsgBox(ResMan.GetString("ExceptionMsg") & vbCrLf & ex.Message, MsgBoxStyle.Critical, "")
            Exit Function
        Finally

            Cursor = Me.DefaultCursor
            If showMsgs Then Me.FtpOperationInProgress = False
            If showMsgs Then CheckControlContext()
        End Try
        ' Reached only when the Try block finishes; each Catch leaves earlier.
        EstablishConnection = True
    End Function


    Private Async Sub listServer_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles listServer.ItemActivate

        If Not CurrentlyConnected() Then
            ' While disconnected, the selected row's text is looked up as a connection display
            ' name and then connected.
            EstablishConnection(getConnectionFromDisplayName(listServer.SelectedItems(0).Text))
            Exit Sub
        End If
        If listServer.FocusedItem Is Nothing Then Exit Sub
        If listServer.FocusedItem.Text = ".." Then
            Me.Cursor = Cursors.WaitCursor
            If multiXceed.ChangeToParentFolder Then
                ' The folder shown before the move is pushed, but only when the move succeeded.
                _lastServerFolder.Push(cboRemoteDir.Text)

                UpdateRemoteBar(multiXceed.GetCurrentFolder)
            End If
            Me.Cursor = Me.DefaultCursor
        Else
            Dim de As Globals.DirEntry
            de = listServer.FocusedItem.Tag

            ' Any entry that is not a file is entered as a folder.
            If de.dType <> DirEntryType.DET_FILE Then
                Me.Cursor = Cursors.WaitCursor
                If multiXceed.SetCurrentFolder(de.filename) Then
                    _lastServerFolder.Push(cboRemoteDir.Text)

                    UpdateRemoteBar(multiXceed.GetCurrentFolder)
                End If
                Me.Cursor = Me.DefaultCursor
            Else
                ' The same setting as for local files: 0 downloads the selection, and any other
                ' value opens it.
                If g_ftpConfig.openOnLocalDblClick = 0 Then
                    Await DownloadServer(GetServerSelection)
                Else
                    ExecuteServer()
                End If
            End If
        End If
    End Sub

End Class
