' Gives the main form its file commands for the local and server lists: compare colouring,
' classifying the selection, delete, open, create folder, rename on the server, and checking for
' overwrites before a download. Each ListViewItem carries a DirEntry in its Tag, and every routine
' reads its type, name, path, size and date from there. Local actions work directly on the file
' system. Server actions go through multiXceed and the shared FtpOperationInProgress flag.
' Downloads and remote opens fill the shared colFilestoTransfer queue, which is read elsewhere
' once the progress flags are set.
Imports FTPSiteManager3.LMFTPUtilWRP.IMultiXceedFtp
Imports Xceed.Ftp
Imports System.Runtime.InteropServices
Imports FTPSiteManager3.Globals.SpecialFolders
Imports Xceed.Compression


Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Private Sub Compare()

        ' Does nothing unless compare mode is on. Server items start yellow, and only local files
        ' and folders that find a server item with the same name are recoloured. For example, if
        ' both lists hold "a.txt" and the local date is later, the local row turns green and the
        ' server row pink. Items with no match stay yellow.
        If compareBool Then
            For Each ListItem As ListViewItem In listServer.Items
                ' The ".." parent entry is never compared.
                If Not ListItem.Text = ".." Then
                    ListItem.BackColor = Color.LightGoldenrodYellow
                End If
            Next

            For Each ListItem As ListViewItem In listLocal.Items
                If Not ListItem.Text = ".." Then
                    Dim Local As DirEntry = ListItem.Tag
                    ' Local items that are neither a file nor a directory keep their current
                    ' colour.
                    If Local.dType = DirEntryType.DET_DIRECTORY OrElse Local.dType = DirEntryType.DET_FILE Then
                        ListItem.BackColor = Color.LightGoldenrodYellow
                        'attempt to match
                        For Each ListItem2 As ListViewItem In listServer.Items
                            If ListItem.Text = ListItem2.Text Then
                                Dim Remote As DirEntry = ListItem2.Tag
                                If Local.sDate = Remote.sDate Then
                                    ListItem.BackColor = Color.LightGreen
                                    ListItem2.BackColor = Color.LightGreen
                                ElseIf Local.sDate > Remote.sDate Then
                                    ListItem.BackColor = Color.LightGreen
                                    ListItem2.BackColor = Color.LightPink

                                Else
                                    ListItem.BackColor = Color.LightPink
                                    ListItem2.BackColor = Color.LightGreen

                                End If
                                ' Only the first server item with the same name is paired with
                                ' each local item.
                                Exit For
                            End If
                        Next
                    End If
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Describes what kind of selection a list holds, so commands can check whether they apply
    ''' before they act.
    ''' </summary>
    Private Enum LMFTP_SELECTION_TYPE
        NONE
        SINGLE_FILE
        SINGLE_DIR
        MULTIPLE_FILE
        MULTIPLE_FILE_AND_DIR
        MULTIPLE_DIR
    End Enum

    ''' <summary>
    ''' Counts only selected entries whose DirEntry is a file or a directory; other selected types
    ''' are ignored. So 2 files and 0 folders gives MULTIPLE_FILE, 1 file and 1 folder gives
    ''' MULTIPLE_FILE_AND_DIR, and a selection with no file or folder in it gives NONE even though
    ''' items are selected.
    ''' </summary>
    Private Function LocalSelection() As LMFTP_SELECTION_TYPE

        If listLocal.SelectedIndices.Count = 0 Then
            LocalSelection = LMFTP_SELECTION_TYPE.NONE
            Exit Function
        End If


        Dim nSelectedFiles As Integer
        Dim nSelectedFolders As Integer
        Dim de As DirEntry
        For i As Integer = 0 To listLocal.SelectedIndices.Count - 1
            de = listLocal.Items(listLocal.SelectedIndices(i)).Tag
            If de.dType = DirEntryType.DET_FILE Then
                nSelectedFiles += 1
            ElseIf de.dType = DirEntryType.DET_DIRECTORY Then
                nSelectedFolders += 1
            End If
        Next
        If nSelectedFiles = 1 And nSelectedFolders = 0 Then
            LocalSelection = LMFTP_SELECTION_TYPE.SINGLE_FILE
        ElseIf nSelectedFiles = 0 And nSelectedFolders = 1 Then
            LocalSelection = LMFTP_SELECTION_TYPE.SINGLE_DIR
        ElseIf nSelectedFiles > 1 And nSelectedFolders = 0 Then
            LocalSelection = LMFTP_SELECTION_TYPE.MULTIPLE_FILE
        ElseIf nSelectedFiles = 0 And nSelectedFolders > 1 Then
            LocalSelection = LMFTP_SELECTION_TYPE.MULTIPLE_DIR
        ElseIf nSelectedFiles >= 1 And nSelectedFolders >= 1 Then
            LocalSelection = LMFTP_SELECTION_TYPE.MULTIPLE_FILE_AND_DIR
        Else
            LocalSelection = LMFTP_SELECTION_TYPE.NONE
        End If
    End Function
    ''' <summary>
    ''' Same classification as LocalSelection, applied to the server list.
    ''' </summary>
    Private Function RemoteSelection() As LMFTP_SELECTION_TYPE

        If listServer.SelectedIndices.Count = 0 Then
            RemoteSelection = LMFTP_SELECTION_TYPE.NONE
            Exit Function
        End If


        Dim nSelectedFiles As Integer
        Dim nSelectedFolders As Integer
        Dim de As DirEntry
        For i As Integer = 0 To listServer.SelectedIndices.Count - 1
            de = listServer.Items(listServer.SelectedIndices(i)).Tag
            If de.dType = DirEntryType.DET_FILE Then
                nSelectedFiles += 1
            ElseIf de.dType = DirEntryType.DET_DIRECTORY Then
                nSelectedFolders += 1

            End If
        Next
        If nSelectedFiles = 1 And nSelectedFolders = 0 Then
            RemoteSelection = LMFTP_SELECTION_TYPE.SINGLE_FILE
        ElseIf nSelectedFiles = 0 And nSelectedFolders = 1 Then
            RemoteSelection = LMFTP_SELECTION_TYPE.SINGLE_DIR
        ElseIf nSelectedFiles > 1 And nSelectedFolders = 0 Then
            RemoteSelection = LMFTP_SELECTION_TYPE.MULTIPLE_FILE
        ElseIf nSelectedFiles = 0 And nSelectedFolders > 1 Then
            RemoteSelection = LMFTP_SELECTION_TYPE.MULTIPLE_DIR
        ElseIf nSelectedFiles >= 1 And nSelectedFolders >= 1 Then
            RemoteSelection = LMFTP_SELECTION_TYPE.MULTIPLE_FILE_AND_DIR
        Else
            RemoteSelection = LMFTP_SELECTION_TYPE.NONE
        End If
    End Function
    ''' <summary>
    ''' showMsgs controls only the yes/no confirmation; the warning for an empty selection always
    ''' appears.
    ''' </summary>
    Private Sub DeleteLocal(Optional ByVal showMsgs As Boolean = True)
        If LocalSelection() = LMFTP_SELECTION_TYPE.NONE Then
            MsgBox(ResMan.GetString("OneOrMoreItemRequired"), vbExclamation, "")
            Exit Sub
        End If

        Dim i As Integer
        Dim message As String

        If showMsgs Then
            If LocalSelection() = LMFTP_SELECTION_TYPE.SINGLE_FILE Then
                message = ResMan.GetString("ConfirmDeleteSingleFile") & " " & listLocal.SelectedItems(0).Text & " ?"
            Else
                message = ResMan.GetString("ConfirmDeleteMultipleFiles")
            End If

            If MsgBox(message, vbQuestion Or vbYesNo, "") <> vbYes Then
                Exit Sub
            End If
        End If

        Dim oldIndexCollection As Collection
        ' Selected indices are gathered into a VB Collection, so the loop below reads them with
        ' 1-based positions.
        oldIndexCollection = CopySelectedIndexCollection(listLocal.SelectedIndices)

        Dim de As DirEntry
        For i = 1 To oldIndexCollection.Count
            de = listLocal.Items(oldIndexCollection(i)).Tag
            Select Case de.dType

                Case DirEntryType.DET_FILE
                    Dim f As IO.FileInfo
                    f = New IO.FileInfo(de.fullpath)
                    f.Delete()

                Case DirEntryType.DET_DIRECTORY
                    Dim branchCollection As New Collection
                    Dim j As Integer
                    ' relativeLocalPath is shared form state, assigned just before GetLocalBranch
                    ' collects the folder's contents.
                    relativeLocalPath = de.filename
                    GetLocalBranch(branchCollection, de.fullpath)

                    'read from end of branch collection to beginning --> no selected items are lost, because I delete from the end
                    For j = branchCollection.Count To 1 Step -1

                        Dim branchEntry As DirEntry

                        branchEntry = branchCollection(j)

                        If branchEntry.dType = DirEntryType.DET_DIRECTORY Then
                            Try
                                ' RmDir fails on a folder that still holds something, such as a
                                ' hidden file that was not listed; the user is warned and the loop
                                ' carries on.
                                RmDir(branchEntry.fullpath)
                            Catch
                                MsgBox(ResMan.GetString("deldirhiddenfile"), MsgBoxStyle.Exclamation, "")
                            End Try

                        Else
                            Dim f As IO.FileInfo
                            f = New IO.FileInfo(branchEntry.fullpath)
                            f.Delete()

                        End If
                    Next


                    ' The selected folder itself is removed last, after everything inside it has
                    ' been deleted.
                    Try
                        RmDir(de.fullpath)
                    Catch
                        MsgBox(ResMan.GetString("deldirhiddenfile"), MsgBoxStyle.Exclamation, "")
                    End Try
            End Select
        Next
        ' The local list is rebuilt from disk, so deleted rows disappear and any folder that could
        ' not be removed shows up again.
        RefreshLocalFiles()
        GiveLocalFocus()
    End Sub
    Private Sub contextualBoutonDeleteLocal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles contextualBoutonDeleteLocal.Click
        DeleteLocal()
    End Sub

    ''' <summary>
    ''' Acts on the focused item rather than the selection, and does nothing when no item has focus.
    ''' </summary>
    Private Sub ExecuteLocal()
        Dim li As ListViewItem
        Dim de As DirEntry

        li = listLocal.FocusedItem

        If li IsNot Nothing Then
            de = li.Tag
            ResolveDe(de)
            ExecuteShellAction(de, "", True)
        End If

    End Sub

    Private Sub contextualBoutonExecuteLocal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles contextualBoutonExecuteLocal.Click
        ExecuteLocal()
    End Sub


    ''' <summary>
    ''' For a remote entry this only queues a download and returns; the local branch below runs only
    ''' when local is True. m_abortBatch is cleared first so an earlier abort does not stop this
    ''' transfer.
    ''' </summary>
    Private Sub ExecuteShellAction(ByVal de As DirEntry, ByVal action As String, ByVal local As Boolean)
        'Download file to temporary file
        m_abortBatch = False
        Dim file_full As String

        If Not local Then
            ClearTransferData()

            ' Remote files are queued for download into the temporary folder under their own name.
            ' fullpath is redirected there.
            file_full = IO.Path.GetTempPath() & de.filename
            ' Because the temp path is built from the bare filename, two remote files with the
            ' same name share one temporary file.
            de.fullpath = file_full

            ' Any pending transfer list is replaced: the queue holds only this entry, which is
            ' also kept in executeDE.
            colFilestoTransfer.Clear()
            colFilestoTransfer.Add(de)
            executeDE = de
            m_frmProgress.action = FormProgress.Actions.Execute
            m_frmProgress.chkCloseWhenDone.Visible = False
            FtpOperationInProgress = True
            TransferInProgress = True
            ' StartExecute opens the file once its download has succeeded.
            Exit Sub
        Else
            file_full = de.fullpath
        End If

        ' "<EDIT>" is a special action that opens the file in Notepad. The path is wrapped in
        ' quotes so names with spaces reach it as one argument. Any other action is passed to
        ' ShellExecuteA as the verb.
        If action = "<EDIT>" Then
            Process.Start("notepad.exe", """" & file_full & """")
        Else
            m_util.ShellExecuteA(action, file_full)
        End If

    End Sub

    Private Sub newFolderLocal()
        Dim localFolder As String
        ' "<DESKTOP>" is a special directory value that is turned into the real desktop path. Any
        ' other CurrentDir is joined directly to the folder name, so it must already end with a
        ' separator.
        If LmSystemCombo1.CurrentDir = "<DESKTOP>" Then
            localFolder = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\"
        Else
            localFolder = LmSystemCombo1.CurrentDir
        End If
        Dim newFolderName As String
        Dim nCount As Integer = 1

        Dim dirInfo As IO.DirectoryInfo
        ' Tries names until none exists on disk. The first try uses count 1 with no suffix, the
        ' second try uses "(2)", then "(3)", and so on. For example, if "New Folder" and "New
        ' Folder (2)" both exist, "New Folder (3)" is chosen.
        Do
            If nCount = 1 Then
                newFolderName = ResMan.GetString("NewFolder")
            Else
                newFolderName = ResMan.GetString("NewFolder") & " (" & nCount & ")"
            End If
            nCount += 1

            dirInfo = New IO.DirectoryInfo(localFolder & newFolderName)
        Loop While dirInfo.Exists

        Try
            MkDir(localFolder & newFolderName)
        Catch
            MsgBox(ResMan.GetString("MkDirFailed"), MsgBoxStyle.Exclamation, "")
            Exit Sub
        End Try

        ' A row is added by hand instead of reloading the list, so it can go straight into label
        ' edit. Its columns and DirEntry copy the layout of the other rows.
        Dim li As ListViewItem
        li = listLocal.Items.Add(newFolderName)
        li.ImageIndex = IMAGE_INDEXES.IMG_FOLDER
        li.SubItems.Add("")
        li.SubItems.Add(ResMan.GetString("FileFolder"))
        li.SubItems.Add(Format(Now, "yyyy-MM-dd HH:mm:ss"))

        Dim fe As New DirEntry
        With fe
            .dType = DirEntryType.DET_DIRECTORY
            .filename = newFolderName
            .fullpath = localFolder & newFolderName & "\"
            .lSize = 0
            ' The date stored in the DirEntry is the same text shown in the date column, so
            ' Compare sees the new folder's date in that form.
            .sDate = li.SubItems(3).Text
        End With
        li.Tag = fe

        ' Opens the name for editing at once, so the user can replace the generated name.
        li.BeginEdit()
        CheckControlContext()
    End Sub
    Private Sub contextualBoutonCreateNewFolderLocal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles contextualBoutonCreateNewFolderLocal.Click
        newFolderLocal()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Polled on each timer tick. When Ctrl and F are both reported by key state, it shows and
        ' enables the Tools tab and clears and focuses the search box.
        If FormMain.GetAsyncKeyState(Keys.F) And FormMain.GetAsyncKeyState(Keys.ControlKey) Then
            RibbonTabTools.Enabled = True
            RibbonTabTools.Visible = True
            searchText.Focus()
            searchText.Text = ""
            searchText.SelectAll()

        End If
    End Sub

    Private Sub listServer_BeforeLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles listServer.BeforeLabelEdit
        ' Renaming is blocked at the remote root.
        If m_atRootRemote Then
            e.CancelEdit = True
        End If
    End Sub


    ''' <summary>
    ''' Renames on the server through multiXceed, using the focused item's text as the old name and
    ''' the edited label as the new one. A failed server call cancels the edit, so the row keeps its
    ''' old text.
    ''' </summary>
    Private Sub listServer_AfterLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles listServer.AfterLabelEdit
        'rename server file
        Dim li As ListViewItem

        li = listServer.Items(e.Item)
        listServer.SelectedItems.Clear()
        listServer.Items(e.Item).Selected = True


        ' In VB, a label of Nothing (an edit the user cancelled) equals "", so a cancelled edit,
        ' an empty name or an unchanged name all end here without a server call.
        If e.Label = "" Or li.Text = e.Label Then
            e.CancelEdit = True
            Exit Sub
        Else

            'compare label to other filenames
            Dim i As Integer
            Dim li2 As ListViewItem

            For i = 0 To listServer.Items.Count - 1
                li2 = listServer.Items(i)
                ' Any other row with the same name blocks the rename. The focused row is the one
                ' being edited, so it is skipped.
                If li2.Text = e.Label And Not li2.Focused Then
                    MsgBox(ResMan.GetString("fileExists"), MsgBoxStyle.Exclamation, "")
                    e.CancelEdit = True
                    Exit Sub
                End If

            Next
        End If
        Try
            Dim extOld As String
            Dim extNew As String
            Dim changeExtension As Boolean = False

            ' Marks an FTP operation as running. The Finally block clears the flag on every path,
            ' including the early Exit Sub paths after a failed rename.
            FtpOperationInProgress = True

            ' A name containing a slash or backslash also sets changeExtension, which later
            ' enables Timer1.
            If InStr(e.Label, "\") <> 0 Or InStr(e.Label, "/") <> 0 Then
                changeExtension = True
            End If
            Dim de As DirEntry
            de = li.Tag
            If de.dType = DirEntryType.DET_FILE Then
                If Not multiXceed.RenameFile(listServer.FocusedItem.Text, e.Label) Then
                    e.CancelEdit = True
                    Exit Sub
                End If
            Else
                If Not multiXceed.RenameFolder(listServer.FocusedItem.Text, e.Label) Then
                    e.CancelEdit = True
                    Exit Sub
                End If
            End If

            If Not de.dType = DirEntryType.DET_FILE Then
                extOld = ""
                extNew = ""
            Else
                ' Works out the old and new extensions from the last dot. For example, "a.txt"
                ' renamed to "a.csv" gives ".txt" and ".csv", which differ and set
                ' changeExtension.
                Dim pointPosOld As Integer = InStrRev(listServer.FocusedItem.Text, ".")
                Dim pointPosNew As Integer = InStrRev(e.Label, ".")

                ' If only one of the two names has a dot, the two values are set to differ, so the
                ' comparison below marks the extension as changed.
                If (pointPosOld = 0 Or pointPosNew = 0) And (Not pointPosOld = 0 Or Not pointPosNew = 0) Then
                    extOld = "z"
                    extNew = "zzz"
                ElseIf pointPosOld > 0 And pointPosNew > 0 Then
                    extOld = Mid(listServer.FocusedItem.Text, pointPosOld)
                    extNew = Mid(e.Label, pointPosNew)
                Else
                    extOld = ""
                    extNew = ""
                End If
            End If

            'update file name in dir entry

            de.filename = e.Label
            ' Server entries hold a bare name in fullpath, the same form that GetServerSelection
            ' uses.
            de.fullpath = e.Label
            li.Tag = de

            If Not extNew = extOld Then
                changeExtension = True
            End If
            If changeExtension Then
                Timer1.Enabled = True
            End If
        Catch ex As Exception
            MsgBox(ResMan.GetString("RenameFailed"), MsgBoxStyle.Exclamation, "")
            e.CancelEdit = True
        Finally
            FtpOperationInProgress = False
        End Try

        li.Selected = True
        listServer.Focus()
    End Sub
    ''' <summary>
    ''' If the listing fails, the session is closed without the usual prompts rather than leaving a
    ''' list that may be out of date.
    ''' </summary>
    Private Sub contextualBoutonRefreshServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles contextualBoutonRefreshServer.Click
        Try
            RefreshRemoteFiles()
        Catch
            MsgBox(ResMan.GetString("RemoteListingFailed"), MsgBoxStyle.Critical, "")

            Disconnect(False, False)
        End Try
    End Sub


    Private Sub RenameServer()
        ' Label edit starts only when exactly one file or one folder is selected. That edit is
        ' then finished by listServer_AfterLabelEdit.
        If RemoteSelection() = LMFTP_SELECTION_TYPE.SINGLE_DIR Or RemoteSelection() = LMFTP_SELECTION_TYPE.SINGLE_FILE Then
            listServer.SelectedItems(0).BeginEdit()
        End If

    End Sub

    Private Sub contextualBoutonRenameServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles contextualBoutonRenameServer.Click
        RenameServer()
    End Sub


    ''' <summary>
    ''' Unlike DeleteLocal, the server delete always asks for confirmation before it calls
    ''' DeleteRemoteFiles.
    ''' </summary>
    Private Sub DeleteServer()
        If RemoteSelection() = LMFTP_SELECTION_TYPE.NONE Then
            MsgBox(ResMan.GetString("OneOrMoreItemRequired"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Dim message As String

        If RemoteSelection() = LMFTP_SELECTION_TYPE.SINGLE_FILE Then
            message = ResMan.GetString("ConfirmDeleteSingleFile") & " " & listServer.SelectedItems(0).Text & " ?"
        Else
            message = ResMan.GetString("ConfirmDeleteMultipleFiles")
        End If

        If MsgBox(message, vbQuestion Or vbYesNo, "") = vbYes Then
            DeleteRemoteFiles(Nothing)
        End If
    End Sub

    Private Sub contextualBoutonDeleteServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles contextualBoutonDeleteServer.Click
        DeleteServer()
    End Sub

    Private Sub newFolderServer()
        Dim i As Integer
        Dim newFolderName As String

        Cursor = Cursors.WaitCursor

        ' The folder icon index is only valid once the image list has been filled, so the bitmaps
        ' are loaded first if needed.
        If imgIconsSmall.Images.Count = 0 Then
            InitBitmaps()
        End If

        'create unique name
        Dim nCount As Integer = 1
        Dim de As DirEntry
        Dim fileExists As Boolean
        ' The new name is checked against the current server listing only, not by asking the
        ' server. It uses the same naming sequence as newFolderLocal.
        Do

            If nCount = 1 Then
                newFolderName = ResMan.GetString("NewFolder")
            Else
                newFolderName = ResMan.GetString("NewFolder") & " (" & nCount & ")"
            End If
            nCount += 1
            fileExists = False


            For i = 0 To listServer.Items.Count - 1
                de = listServer.Items(i).Tag
                If de.filename = newFolderName Then
                    fileExists = True
                    Exit For
                End If
            Next
        Loop While fileExists

        ' If the server refuses to create the folder, the cursor is restored and no row is added.
        If Not multiXceed.CreateFolder(newFolderName) Then
            Cursor = DefaultCursor
            Exit Sub
        End If

        Cursor = DefaultCursor
        Dim li As ListViewItem
        li = listServer.Items.Add(newFolderName)
        li.ImageIndex = IMAGE_INDEXES.IMG_FOLDER
        li.SubItems.Add("")
        li.SubItems.Add(ResMan.GetString("FileFolder"))
        li.SubItems.Add(Format(Now, "yyyy-MM-dd HH:mm:ss"))

        de = New DirEntry
        With de
            .dType = DirEntryType.DET_DIRECTORY
            .filename = newFolderName
            .fullpath = newFolderName
            .lSize = 0
            .sDate = li.SubItems(3).Text
        End With
        li.Tag = de

        ' The rename reads the focused item; Windows' edit focuses it, Mono's does not.
        li.Focused = True
        ' Starting the edit sends the chosen name through listServer_AfterLabelEdit, which renames
        ' the folder just created on the server.
        li.BeginEdit()

    End Sub
    Private Sub contextualBoutonCreateNewFolderServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles contextualBoutonCreateNewFolderServer.Click
        newFolderServer()
    End Sub
    ''' <summary>
    ''' Returns the DirEntry of each selected server row. fullpath and filename are both set to the
    ''' row's text, and rows with empty text are left out.
    ''' </summary>
    Private Function GetServerSelection() As Collection
        Dim retCollection As New Collection
        Dim selCollection As Collection = CopySelectedIndexCollection(listServer.SelectedIndices)
        For i As Integer = 1 To selCollection.Count
            Dim selection As String
            selection = listServer.Items(selCollection.Item(i)).Text

            'ignore parent dir
            If selection <> "" Then
                Dim de As DirEntry = listServer.Items(selCollection.Item(i)).Tag
                de.fullpath = selection
                de.filename = selection
                retCollection.Add(de)
            End If
        Next
        Return retCollection
    End Function

    ''' <summary>
    ''' Decides what the download queue holds, asking the user about each local name clash. It
    ''' returns False if the user cancels, and the caller should then drop the transfer. On success,
    ''' colFilestoTransfer holds whatever the directory handling queued, followed by every file
    ''' still left in transfer. renames maps each source name to a new local name chosen by the
    ''' user.
    ''' </summary>
    Private Function CheckOverwritesDownload(ByVal transfer As Collection, ByRef renames As Dictionary(Of String, String)) As Boolean
        colFilestoTransfer.Clear()
        Dim i As Integer
        Dim de_source As DirEntry
        ' Goes backwards so that transfer.Remove(i) never moves an entry that has not been visited
        ' yet.
        For i = transfer.Count To 1 Step -1
            de_source = transfer.Item(i)
            If de_source.dType = DirEntryType.DET_FILE Then


                Dim fileExists As Boolean = True
                ' Repeats until the target name no longer clashes. Choosing rename sets fileExists
                ' again, so the new name is checked against the local list too.
                While fileExists
                    fileExists = False
                    Dim targetFile As String = de_source.filename
                    If renames.ContainsKey(de_source.filename) Then
                        targetFile = renames(de_source.filename)
                    End If

                    For Each li As ListViewItem In listLocal.Items

                        If li.Text = targetFile Then
                            Dim de_target As DirEntry = li.Tag
                            ' When action is already set, the dialog is not shown again and its
                            ' previous choice is reused for this clash.
                            If Not m_frmFileAlreadyExists.action Then
                                m_frmFileAlreadyExists.sourceNameLabel.Text = de_source.fullpath
                                m_frmFileAlreadyExists.targetNameLabel.Text = li.Text
                                m_frmFileAlreadyExists.sourceSizeLabel.Text = de_source.lSize & " Bytes"
                                m_frmFileAlreadyExists.targetSizeLabel.Text = de_target.lSize & " Bytes"
                                m_frmFileAlreadyExists.ShowDialog()
                            End If

                            If m_frmFileAlreadyExists.canceled Then
                                Return False
                            ElseIf m_frmFileAlreadyExists.overwriteNewer Then
                                ' Overwrite-newer keeps the source only when the local copy is not
                                ' newer than the source. Otherwise the file is dropped.
                                If de_target.sDate > de_source.sDate Then
                                    transfer.Remove(i)
                                End If
                            ElseIf m_frmFileAlreadyExists.rename Then
                                m_frmTextPopup.newFileName.Text = IO.Path.GetFileNameWithoutExtension(targetFile)
                                m_frmTextPopup.textName.Text = IO.Path.GetFileNameWithoutExtension(targetFile)
                                m_frmTextPopup.ShowDialog()

                                If m_frmTextPopup.canceled Then
                                    transfer.Remove(i)

                                Else
                                    Dim extension As String
                                    extension = IO.Path.GetExtension(de_source.filename)
                                    ' The source extension is kept. For example, "report.txt"
                                    ' renamed to "report2" maps to "report2.txt", and the next
                                    ' pass checks "report2.txt".
                                    renames(de_source.filename) = m_frmTextPopup.getnameText() & extension
                                    fileExists = True
                                End If
                            ElseIf m_frmFileAlreadyExists.skip Then
                                ' If no option flag is set, the entry stays in transfer and the
                                ' local file is overwritten.
                                transfer.Remove(i)
                            End If

                            Cursor = Cursors.WaitCursor

                            Exit For
                        End If

                    Next
                End While
            ElseIf de_source.dType = DirEntryType.DET_DIRECTORY Then

                'check if a directory with same name exists in target. If so: exclude from listing
                Dim targetExists As Boolean = False
                ' A same-named local item counts only if it is a directory. A file with that name
                ' still lets the folder be queued for creation.
                For Each li As ListViewItem In listLocal.Items
                    If li.Text = de_source.filename Then
                        Dim de_target As DirEntry = li.Tag
                        If de_target.dType = DirEntryType.DET_DIRECTORY Then
                            targetExists = True
                        End If
                        Exit For
                    End If
                Next

                If Not targetExists Then
                    colFilestoTransfer.Add(de_source)

                End If

                Dim targetdir As String
                targetdir = GetLocalDirectory()
                ' Resolves the "<DESKTOP>" special value to a real path, in the same way as
                ' newFolderLocal.
                If targetdir = "<DESKTOP>" Then
                    targetdir = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\"
                End If

                ' The folder's contents are checked by the four-argument overload. It is passed
                ' whether the folder already exists locally and shares the same renames map, and a
                ' False result aborts the whole download.
                If Not CheckOverwritesDownload(targetdir, de_source.filename, renames, targetExists) Then
                    Return False
                End If

            End If

        Next
        ' Files are added only after the loop, so the ones removed above never reach the queue.
        For Each de_temp As DirEntry In transfer
            If de_temp.dType = DirEntryType.DET_FILE Then
                colFilestoTransfer.Add(de_temp)
            End If

        Next
        Return True
    End Function


End Class
