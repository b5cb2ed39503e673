' Prepares and runs FTP batches from the main form: uploads of selected local items, downloads of
' a collection, and a single file fetched and then opened. The preparation methods reset the batch
' with ClearTransferData and run the overwrite check, which takes the caller's collection and
' leaves colFilestoTransfer and renames for the rest of the method. They then count files and
' bytes into the shared totals the progress form shows, and set TransferInProgress and
' FtpOperationInProgress. StartUpload runs the upload on a pool task, then clears those flags and
' the abort state and refreshes the remote listing. When the log form returns entries to retry,
' the preparation method calls itself with only those entries.
Imports System.Threading
Imports Elegant.Ui
Imports Microsoft.VisualBasic.FileIO
Imports Xceed.SecureFtp
Imports Xceed.Ftp.Licensing
Imports Xceed.SSH

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' An action of 0 leaves conflicts to the dialog, 1 presets overwrite and any other nonzero
    ''' value presets overwrite-newer; a non-empty siteUploadDate keeps only entries whose sDate is
    ''' not below it.
    ''' </summary>
    Private Async Function RemoteUploadFiles(colde As Collection, Optional siteUploadDate As String = "", Optional action As Integer = 0) As Task

        If CurrentlyConnected() Then

            Cursor = Cursors.WaitCursor

            ClearTransferData()

            m_abortBatch = False

            Try

                m_failSafeTransferActive = True

                ' All four dialog choices are cleared before one is set, so a choice left over
                ' from an earlier batch cannot combine with the preset.
                If action <> 0 Then

                    m_frmFileAlreadyExists.action = True

                    m_frmFileAlreadyExists.overwriteNewer = False
                    m_frmFileAlreadyExists.overwrite = False
                    m_frmFileAlreadyExists.rename = False
                    m_frmFileAlreadyExists.skip = False

                    If action = 1 Then
                        m_frmFileAlreadyExists.overwrite = True
                    Else
                        m_frmFileAlreadyExists.overwriteNewer = True
                    End If
                End If

                ' A False result ends the batch with the cursor restored; everything after this
                ' point works on colFilestoTransfer.
                If CheckOverwrites(colde, renames) = False Then
                    Cursor = DefaultCursor
                    Exit Function
                End If

                Dim fileIndex As Integer

                If siteUploadDate <> "" Then

                    Dim n As Integer = 0

                    ' The loop walks backwards so that Remove by index never shifts an entry not
                    ' yet visited: with three entries, removing entry 3 leaves entries 1 and 2
                    ' where they were. Dates are compared as strings, so the filter follows text
                    ' order. Folders are kept but not counted in n.
                    For fileIndex = colFilestoTransfer.Count To 1 Step -1

                        Dim DE As DirEntry = colFilestoTransfer.Item(fileIndex)

                        If DE.sDate < siteUploadDate Then
                            colFilestoTransfer.Remove(fileIndex)
                        Else
                            If DE.dType = DirEntryType.DET_FILE Then n = n + 1
                        End If
                    Next

                    ' n counts files only, so a batch that holds only folders after the filter
                    ' ends here.
                    If n = 0 Then
                        MsgBox(ResMan.GetString("SiteUploadNoFiles"), MsgBoxStyle.Exclamation, "")
                        Cursor = DefaultCursor
                        Exit Function
                    End If

                    If MsgBox(n & " " & ResMan.GetString("SiteUploadNbFiles"), MsgBoxStyle.YesNo + MsgBoxStyle.Question, "") <> vbYes Then
                        Cursor = DefaultCursor
                        Exit Function
                    End If

                End If

                Dim totalSize As Long = 0
                Dim MaxSize As Long = 0

                ' Folder sizes are summed too; MaxSize only feeds the big-file warning below.
                For fileIndex = 1 To colFilestoTransfer.Count
                    Dim DE As DirEntry = colFilestoTransfer.Item(fileIndex)
                    totalSize = totalSize + DE.lSize
                    If DE.lSize > MaxSize Then
                        MaxSize = DE.lSize
                    End If
                Next

                ' The match ignores case and compares the bare filename, not the path. If the user
                ' declines, the empty exception jumps to the Catch, which shows the generic error
                ' box.
                If m_checkForStartPage And m_currentCon.startPage <> "" Then

                    Dim startPageFound As Boolean = False

                    For fileIndex = 1 To colFilestoTransfer.Count
                        Dim DE As DirEntry = colFilestoTransfer.Item(fileIndex)
                        If UCase(m_currentCon.startPage) = UCase(DE.filename) Then startPageFound = True
                    Next

                    If startPageFound = False Then

                        If MsgBox(ResMan.GetString("StartPageNotFound1") & vbCrLf & ResMan.GetString("StartPageNotFound2") & vbCrLf & ResMan.GetString("StartPageNotFound3"), MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.Critical, "") <> vbYes Then
                            m_abortBatch = True
                            m_frmProgress.Visible = False
                            Throw New Exception
                        End If

                    End If

                End If

                ' m_nbTotalFiles was zeroed by ClearTransferData, so this counts the current batch
                ' only.
                For fileIndex = 1 To colFilestoTransfer.Count
                    Dim DE As DirEntry = colFilestoTransfer.Item(fileIndex)
                    If DE.dType = DirEntryType.DET_FILE Then m_nbTotalFiles = m_nbTotalFiles + 1
                Next

                m_frmProgress.pbAll.Minimum = 0
                m_frmProgress.pbAll.Maximum = 100
                m_frmProgress.pbAll.Value = 0

                m_totalSize = totalSize

                ' warningFileSize is in KB, and 0 turns the check off: a value of 500 warns once
                ' any file exceeds 512000 bytes.
                If g_ftpConfig.warningFileSize <> 0 And MaxSize > g_ftpConfig.warningFileSize * 1024 Then
                    If MsgBox(ResMan.GetString("BigFiles"), MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.Critical, "") = MsgBoxResult.No Then
                        Me.Cursor = DefaultCursor
                        Exit Function
                    End If
                End If

                If colFilestoTransfer.Count = 0 Then
                    MsgBox(ResMan.GetString("NoFiles"))
                    Cursor = DefaultCursor
                    Exit Function
                End If

                m_frmProgress.action = FormProgress.Actions.Upload

                FtpOperationInProgress = True

                SetLabelText(m_frmProgress.lblAllFiles, "0 / " & m_nbTotalFiles & " (0%)")

                Cursor = DefaultCursor

                TransferInProgress = True

                ' The retry call runs ClearTransferData again, so its counters and log start over
                ' for just the retried entries.
                If m_frmLog.ShowRequired Then

                    m_frmLog.ShowDialog()

                    If m_frmLog.RetriesCollection.Count > 0 Then

                        Dim newColle As New Collection

                        For Each DE As DirEntry In m_frmLog.RetriesCollection
                            newColle.Add(DE)
                        Next

                        Await RemoteUploadFiles(newColle)

                    End If

                End If

            Catch ex As Exception
                Cursor = DefaultCursor
                MsgBox(ResMan.GetString("ExceptionMsg") & vbCrLf & ex.Message, MsgBoxStyle.Critical, "")
            End Try

        End If

    End Function

    ''' <summary>
    ''' Starts a batch afresh: its totals and speeds, the transfer log, the renames and the choices
    ''' the conflict dialogs kept from the previous batch.
    ''' </summary>
    Private Sub ClearTransferData()
        m_nbTotalFiles = 0
        m_nbTransfered = 0
        m_totalSize = 0
        m_totalTransfered = 0
        m_currentFileSize = 0
        statuses.Clear()
        ' Each collection is locked on itself, the object that other threads touching it must lock
        ' on as well.
        SyncLock _speeds
            _speeds.Clear()
        End SyncLock
        SyncLock _avgSpeed
            _avgSpeed.Clear()
        End SyncLock
        renames.Clear()
        m_frmLog.clear()
        m_frmFileAlreadyExists.action = False
        m_frmFileAlreadyExists.canceled = False
        m_frmTextPopup.canceled = False
    End Sub

    ''' <summary>
    ''' Runs on the task StartUpload starts. The transfers UploadFiles starts are attached children
    ''' of that task, so this stays synchronous and StartUpload's Await ends when they are done.
    ''' </summary>
    Private Sub TransferUpload()
        ' Each pool thread gets m_cultureInfo here so that resource lookups and formatting during
        ' the transfer match the form.
        Thread.CurrentThread.CurrentCulture = m_cultureInfo
        Thread.CurrentThread.CurrentUICulture = m_cultureInfo
        multiXceed.UploadFiles(colFilestoTransfer, renames)
    End Sub

    Async Function StartUpload() As Task
        ' TaskScheduler.Default keeps the upload off the UI thread; with CancellationToken.None it
        ' can only be stopped through multiXceed.Aborted.
        Await Threading.Tasks.Task.Factory.StartNew(AddressOf TransferUpload _
             , CancellationToken.None, TaskCreationOptions.None, TaskScheduler.Default)

        ' The Await resumes on the form's context, so the resets and RefreshRemoteFiles run on the
        ' UI thread. Clearing m_checkForStartPage makes the start-page check apply to one batch
        ' only.
        multiXceed.Dropped()

        multiXceed.Aborted = False
        m_failSafeTransferActive = False
        m_abortBatch = False
        TransferInProgress = False
        FtpOperationInProgress = False
        m_checkForStartPage = False

        Me.RefreshRemoteFiles()

    End Function

    Private Async Function upload() As Task

        If CurrentlyConnected() Then


            ' Clearing m_checkForStartPage here too keeps a pending start-page check from carrying
            ' over to a later upload.
            If LocalSelection() = LMFTP_SELECTION_TYPE.NONE Then
                MsgBox(ResMan.GetString("OneOrMoreItemRequired"), MsgBoxStyle.Exclamation, "")
                m_checkForStartPage = False
                Exit Function
            End If

            ' The selected indices are copied first and then used to read each item's Tag, which
            ' holds the DirEntry to send.
            Dim selectedItems As Collection = CopySelectedIndexCollection(listLocal.SelectedIndices)
            Dim uploadItems As New Collection
            Dim DE As DirEntry
            Dim i As Integer

            For i = 1 To selectedItems.Count
                DE = listLocal.Items(selectedItems(i)).Tag
                uploadItems.Add(DE)
            Next

            Await RemoteUploadFiles(uploadItems)

        End If

    End Function

    Private Async Sub contextualBoutonUploadLocal_Click(sender As Object, e As EventArgs)
        Await upload()
    End Sub

    ''' <summary>
    ''' Handles one file, executeDE, with progress shown as 0 / 1 and then 1 / 1; execServer is True
    ''' only while ExecuteFile runs.
    ''' </summary>
    Async Function StartExecute() As Task

        m_frmProgress.pbAll.Minimum = 0
        m_frmProgress.pbAll.Maximum = 100
        m_frmProgress.pbAll.Value = 0

        m_totalTransfered = 0
        m_totalSize = executeDE.lSize

        m_frmProgress.lblAllFiles.Text = "0 / 1"
        m_frmProgress.lblFilename.Text = Replace(executeDE.filename, "\", "/")
        m_currentFileSize = executeDE.lSize


        m_frmProgress.pbCurrent.Value = 0
        multiXceed.Aborted = False

        execServer = True

        Dim result As Boolean = Await multiXceed.ExecuteFile(executeDE)

        execServer = False

        ' The bar is filled and the totals are set to completion even after a failure, so the
        ' progress form always ends in a finished state.
        m_frmProgress.pbCurrent.Value = m_frmProgress.pbCurrent.Maximum
        m_totalTransfered = executeDE.lSize
        m_frmProgress.lblAllFiles.Text = "1 / 1"
        TransferInProgress = False
        FtpOperationInProgress = False

        m_frmProgress.chkCloseWhenDone.Visible = True

        ' An abort counts as a failure but shows no message; only a real failure is reported.
        If result = False And multiXceed.Aborted = False Then MsgBox(ResMan.GetString("DownloadFailed") & " " & executeDE.filename, MsgBoxStyle.Exclamation, "")
        ' Only a downloaded file is opened: a failed or aborted one would open a missing or stale copy.
        If result Then m_util.ShellExecuteA("", executeDE.fullpath)

        ' After this line Aborted is always False, ready for the next operation.
        If multiXceed.Aborted Or result = False Then multiXceed.Aborted = False

    End Function

    ''' <summary>
    ''' Prepares a download the same way as an upload but with no date filter, start-page check or
    ''' big-file warning.
    ''' </summary>
    Private Async Function DownloadServer(colde As Collection) As Task

        Cursor = Cursors.WaitCursor

        ClearTransferData()

        m_abortBatch = False
        m_failSafeTransferActive = True

        Dim itemIndex As Integer

        ' The download variant of the overwrite check; False ends the batch before anything is
        ' counted.
        If CheckOverwritesDownload(colde, renames) = False Then
            Cursor = DefaultCursor
            Exit Function
        End If

        If colFilestoTransfer.Count = 0 Then
            MsgBox(ResMan.GetString("NoFiles"))
            Cursor = DefaultCursor
            Exit Function
        End If

        ' Files and bytes are counted in one pass straight into the shared totals, which
        ' ClearTransferData had zeroed.
        For itemIndex = 1 To colFilestoTransfer.Count
            Dim DE As DirEntry = colFilestoTransfer.Item(itemIndex)
            If DE.dType = DirEntryType.DET_FILE Then m_nbTotalFiles += 1
            m_totalSize += DE.lSize
        Next

        m_frmProgress.pbAll.Minimum = 0
        m_frmProgress.pbAll.Maximum = 100
        m_frmProgress.pbAll.Value = 0

        m_frmProgress.action = FormProgress.Actions.Download


        FtpOperationInProgress = True

        SetLabelText(m_frmProgress.lblAllFiles, "0 / " & m_nbTotalFiles & " (0%)")

        Cursor = DefaultCursor

        TransferInProgress = True

        ' As in the upload, each retry is a fresh batch made of only the entries the log returned.
        If m_frmLog.ShowRequired Then

            m_frmLog.ShowDialog()

            If m_frmLog.RetriesCollection.Count > 0 Then

                Dim newColle As New Collection

                For Each DE As DirEntry In m_frmLog.RetriesCollection
                    newColle.Add(DE)
                Next

                Await DownloadServer(newColle)

            End If

        End If

    End Function

End Class
