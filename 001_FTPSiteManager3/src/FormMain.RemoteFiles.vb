' Handles the remote pane of the main window and a few local-pane controls. The remote pane shows
' either the saved connections or the current server folder. GetRemoteFiles resets colRemoteFiles
' and relativeRemotePath and asks multiXceed to list a folder. SetRemoteFiles turns listed items
' into DirEntry records in colRemoteFiles. RefreshRemoteFiles and GetRemoteBranch read that
' collection back, the first to fill listServer and the second to walk subfolders.
' FtpOperationInProgress, DeleteInProgress and m_abortBatch are raised around server calls, and an
' exception thrown while m_abortBatch is set counts as a user abort rather than an error.
Imports System.Text
Imports System.Runtime.InteropServices
Imports Xceed.SSH.Client
Imports Xceed.Ftp
Imports FTPSiteManager3.LMAuthentication
Imports System.IO
Imports FtpBatch
Imports System.Security.Permissions
Imports Elegant.Ui

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "Delete related stuff"
    ''' <summary>
    ''' olderThan is the "yyyy-MM-dd HH:mm:ss" text built by advancedDelete. The selection is copied
    ''' before anything else because RefreshRemoteFiles clears listServer.
    ''' </summary>
    Private Sub DeleteRemoteFiles(olderThan As String)
        m_abortBatch = False

        Dim colRootFiles As New Collection()
        For Each subItm As ListViewItem In listServer.SelectedItems
            colRootFiles.Add(subItm)
        Next

        ' The Finally clears both busy flags on every way out, including the Exit Sub in the
        ' Cancel branch and the abort exit.
        Try
            FtpOperationInProgress = True

            m_frmDeleteProgress.SetParameters(colRootFiles, olderThan)
            DeleteInProgress = True
            multiXceed.Aborted = False
            ' Retry loop around the listing. Retry lists again, and Cancel drops the connection
            ' and goes back to the connection list. Any other answer just leaves the loop.
            While True
                Try
                    RefreshRemoteFiles()
                    Exit While
                Catch
                    Select Case MsgBox(ResMan.GetString("RemoteListingFailed"), MsgBoxStyle.Critical Or MsgBoxStyle.RetryCancel, "")
                        Case Microsoft.VisualBasic.MsgBoxResult.Cancel
                            m_currentCon = Nothing
                            multiXceed.Disconnect()
                            SwitchToRootRemote()
                            RefreshRemoteFiles()
                            Exit Sub
                        Case Microsoft.VisualBasic.MsgBoxResult.Retry
                            Continue While
                        Case Else
                            Exit While
                    End Select
                End Try
            End While
        Catch ex As Exception When m_abortBatch
            Exit Sub
        Catch ex As Exception
            MsgBox(ResMan.GetString("ExceptionMsg") + ControlChars.NewLine & ex.Message, MsgBoxStyle.Critical, "")
            Exit Sub
        Finally
            DeleteInProgress = False
            FtpOperationInProgress = False
        End Try
    End Sub

    ''' <summary>
    ''' Deletes, in the selected remote items, the files older than the date and time picked in
    ''' FormOlderThan; DeleteFiles compares the listed dates as text, so the same format is used.
    ''' </summary>
    Private Sub advancedDelete()
        If RemoteSelection() = LMFTP_SELECTION_TYPE.NONE Then
            MsgBox(ResMan.GetString("OneOrMoreItemRequired"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Dim frm As New FormOlderThan(Me)
        frm.ShowDialog()
        If frm.blnOkPressed Then
            ' Joins the date part of dtDate with the time of day of dtTime. The format is the one
            ' SetRemoteFiles writes into sDate.
            DeleteRemoteFiles(Format(frm.dtDate.Value.Date + frm.dtTime.Value.TimeOfDay, "yyyy-MM-dd HH:mm:ss"))
        End If
        frm.Dispose()
    End Sub

    Private Sub AdvandcedDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvandcedDelete.Click
        advancedDelete()
    End Sub
#End Region

    ''' <summary>
    ''' Skips items that are empty, of unknown type, or named "." or "..". Every other item is
    ''' appended, and colRemoteFiles is never cleared here, so it relies on GetRemoteFiles having
    ''' reset it.
    ''' </summary>
    Public Sub SetRemoteFiles(files As List(Of LMRemoteFile))
        For Each currentFileItem In files
            If (currentFileItem.IsEmpty Or currentFileItem.Name = "." Or currentFileItem.Name = ".." Or currentFileItem.Type = LMFtpItemType.Unknown) Then
                Continue For
            Else
                Dim entry As DirEntry

                ' relativeRemotePath is "" for a plain listing. During a GetRemoteBranch walk it
                ' holds the subfolder path plus "/", so nested entries keep their path relative to
                ' the starting folder.
                entry.filename = relativeRemotePath + currentFileItem.Name
                entry.fullpath = vbNullString

                If currentFileItem.Type = LMFtpItemType.File Then
                    entry.dType = DirEntryType.DET_FILE
                    entry.lSize = currentFileItem.Size
                ElseIf currentFileItem.Type = LMFtpItemType.Folder Then
                    entry.dType = DirEntryType.DET_DIRECTORY
                    entry.lSize = 0
                Else
                    entry.dType = DirEntryType.DET_SYMBOLIC_LINK
                    entry.lSize = 0
                End If

                ' This fixed-width format sorts as text in the same order as the times themselves,
                ' so the dates can be compared as strings.
                entry.sDate = Format(currentFileItem.DateTime, "yyyy-MM-dd HH:mm:ss")

                colRemoteFiles.Add(entry)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only ever sets the flag to True. A connection marked once stays hidden from the root list
    ''' until the flag is reset elsewhere.
    ''' </summary>
    Private Sub updateIsLinkedToWCBooleans(ByRef connections As Collection)
        Dim i As Integer
        For i = 1 To connections.Count
            If (isThisProjectNameAWCProject(connections(i).displayName)) Then
                connections(i).isLinkedToWcProject = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Searches both lists of history files for an lmftp.ini in the same folder whose
    ''' Connection/DisplayName equals displayName. It returns True on the first match.
    ''' </summary>
    Private Function isThisProjectNameAWCProject(ByVal displayName As String) As Boolean
        Dim recentWCProjects As RecentWCProjects = New RecentWCProjects()

        ' Lets check Web Line new Format
        Dim nbHistories As Integer = recentWCProjects.GetNbHistoryFiles()
        Dim i As Integer
        For i = 0 To nbHistories
            Try
                ' Cuts the history file path after its last slash or backslash and adds lmftp.ini.
                ' For example, "X:\p\site\h.xml" becomes "X:\p\site\lmftp.ini".
                Dim iniFilePath As String = recentWCProjects.GetHistoryFile(i).Remove(recentWCProjects.GetHistoryFile(i).LastIndexOfAny("\/".ToCharArray()) + 1) + "lmftp.ini"
                Dim strBuffer As String = Space(250)
                Dim name As String = "Connection"
                Dim key As String = "DisplayName"
                GetPrivateProfileString(name, key, "", strBuffer, 250, iniFilePath)
                ' The API writes a null-terminated value into the 250-character buffer. Without a
                ' null, IndexOf gives -1 and Remove throws, which the empty Catch treats as no
                ' match.
                Dim displayNameFromHistory As String = strBuffer.Remove(strBuffer.IndexOf(vbNullChar, StringComparison.Ordinal))
                If (displayNameFromHistory = displayName) Then
                    Return True
                End If
            Catch ex As Exception
            End Try
        Next

        ' Lets check MC format
        Dim nbHistoriesMC As Integer = recentWCProjects.GetNbHistoryFilesMC()
        For i = 0 To nbHistoriesMC
            Try
                Dim iniFilePath As String = recentWCProjects.GetHistoryFileMC(i).Remove(recentWCProjects.GetHistoryFileMC(i).LastIndexOfAny("\/".ToCharArray()) + 1) + "lmftp.ini"
                Dim strBuffer As String = Space(250)
                Dim name As String = "Connection"
                Dim key As String = "DisplayName"
                GetPrivateProfileString(name, key, "", strBuffer, 250, iniFilePath)
                Dim displayNameFromHistory As String = strBuffer.Remove(strBuffer.IndexOf(vbNullChar, StringComparison.Ordinal))
                If (displayNameFromHistory = displayName) Then
                    Return True
                End If
            Catch ex As Exception
            End Try
        Next

        Return False
    End Function

    ''' <summary>
    ''' Has two modes. At the root, or with no connection, it lists the saved connections. Otherwise
    ''' it lists colRemoteFiles for the folder shown in cboRemoteDir.
    ''' </summary>
    Private Sub RefreshRemoteFiles()
        searchText.Text = ""
        Dim fileNum As Integer
        Dim entry As DirEntry
        Dim lvi As ListViewItem
        m_abortBatch = False

        If imgIconsSmall.Images.Count = 0 Then
            InitBitmaps()
        End If

        ' Losing the connection always forces the root view.
        If Not CurrentlyConnected() Then
            m_atRootRemote = True
        End If

        If m_atRootRemote Then
            ' reinitialize '..' stack
            _lastServerFolder.Clear()
            listServer.Items.Clear()
            updateIsLinkedToWCBooleans(g_connections)
            ' add every connection to the server list
            For fileNum = 1 To g_connections.Count
                ' Connections linked to a project found by isThisProjectNameAWCProject are left
                ' out of the list.
                Dim conn = CType(g_connections(fileNum), DALSATIXHostingServer)
                If Not conn.isLinkedToWcProject Then
                    lvi = listServer.Items.Add(conn.displayName)
                    lvi.ImageIndex = IMAGE_INDEXES.IMG_CONNECTION
                End If
            Next
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        Try
            ' search for remote matching files into colRemoteFiles
            ' display every item in listServer
            GetRemoteFiles(Me.GetRemoteDirectory(), False)
        Catch ex As Exception When m_abortBatch
            Me.Cursor = Me.DefaultCursor
            Exit Sub
        Catch ex As Exception
            Me.Cursor = Me.DefaultCursor
            Throw ex
        End Try

        ' The listing can drop the connection, and then the old rows are kept.
        If Not CurrentlyConnected() Then
            Me.Cursor = DefaultCursor
            Exit Sub
        End If

        listServer.Items.Clear()
        multiXceed.GetCurrentFolder()
        ' The ".." row is added everywhere except the server root "/".
        If (Not multiXceed.GetCurrentFolder() = "/") Then
            lvi = listServer.Items.Add("..")
            lvi.ImageIndex = IMAGE_INDEXES.IMG_FOLDER
        End If

        Dim fsize As Long

        For fileNum = 1 To colRemoteFiles.Count
            entry = colRemoteFiles.Item(fileNum)
            lvi = listServer.Items.Add(entry.filename)
            If (entry.dType = DirEntryType.DET_DIRECTORY) Or (entry.dType = DirEntryType.DET_SYMBOLIC_LINK) Then
                lvi.SubItems.Add("")
            Else
                ' Sizes are shown in KB, rounded when stored into a Long. For example, 1536 bytes
                ' gives 1.5 + 0.5 = 2, and 100 bytes gives about 0.6, which becomes 1.
                fsize = entry.lSize / 1024 + 0.5
                lvi.SubItems.Add(Globals.FormatBigNum(fsize) + " " + ResMan.GetString("KB"))
            End If
            lvi.ImageIndex = GetLocalBitmap(entry, 1, True)
            If (entry.dType = DirEntryType.DET_FILE) Then
                lvi.SubItems.Add(GetFileType(entry.filename))
            Else
                lvi.SubItems.Add(ResMan.GetString("FileFolder"))
            End If
            lvi.SubItems.Add(entry.sDate)
            ' The DirEntry is kept in Tag so later handlers can read the type and path back from
            ' the row.
            lvi.Tag = entry
        Next

        CheckControlContext()
        Me.Cursor = Me.DefaultCursor
    End Sub

    ''' <summary>
    ''' Only changes the view state and the combo box; the list keeps its rows until
    ''' RefreshRemoteFiles runs.
    ''' </summary>
    Private Sub SwitchToRootRemote()
        m_atRootRemote = True
        cboRemoteDir.Items.Clear()
        cboRemoteDir.Items.Add(ResMan.GetString("ConnectionList"))
        cboRemoteDir.SelectedIndex = 0
        CheckControlContext()
        GiveRemoteFocus()
    End Sub

    Private Function GetRemoteDirectory() As String
        Return cboRemoteDir.Text
    End Function

    ''' <summary>
    ''' With append False the collection and the relative path start fresh. With append True new
    ''' results are added behind the existing ones.
    ''' </summary>
    Private Sub GetRemoteFiles(path As String, append As Boolean)
        If Not append Then
            colRemoteFiles = New Microsoft.VisualBasic.Collection
            relativeRemotePath = ""
        End If

        Try
            FtpOperationInProgress = True

            multiXceed.ListFolderContents(path)
        Catch ex As Exception
            Throw ex
        Finally
            FtpOperationInProgress = False
        End Try
    End Sub


    ''' <summary>
    ''' Returns colRemoteFiles itself, holding every entry under folder, with subfolder entries
    ''' added during the walk. It returns Nothing if the user picks Ignore after a failed listing.
    ''' </summary>
    Public Function GetRemoteBranch(folder As String) As Microsoft.VisualBasic.Collection
        Dim entry As DirEntry
        Dim fileNum As Integer

        While True
            Try
                GetRemoteFiles(folder, False)
                Exit While
            Catch e As Exception
                ' ask user whether to retry
                Dim currentRetry As Integer
                ' The dialog is shown on the UI thread when called from another thread, and the
                ' answer is captured through the lambda.
                If Me.InvokeRequired Then
                    Me.Invoke(Sub() currentRetry = MsgBox(ResMan.GetString("branchError") + " " + folder, MsgBoxStyle.Exclamation Or MsgBoxStyle.AbortRetryIgnore, ""))
                Else
                    currentRetry = MsgBox(ResMan.GetString("branchError") + " " + folder, MsgBoxStyle.Exclamation Or MsgBoxStyle.AbortRetryIgnore, "")
                End If

                ' Abort passes the error on, and Retry lists again. Ignore gives Nothing, and any
                ' other answer goes on with whatever the collection holds.
                If currentRetry = MsgBoxResult.Abort Then
                    Throw e
                ElseIf currentRetry = MsgBoxResult.Retry Then
                    Continue While
                ElseIf currentRetry = MsgBoxResult.Ignore Then
                    Return Nothing
                Else
                    Exit While
                End If
            End Try
        End While

        fileNum = 1
        ' Count is read again on every pass, so subfolder entries appended during the loop are
        ' visited too. This walks the whole tree breadth first.
        While fileNum <= colRemoteFiles.Count
            entry = colRemoteFiles.Item(fileNum)
            If (entry.dType = DirEntryType.DET_DIRECTORY) Then
                ' entry.filename is already relative to folder, so appending "/" gives the prefix
                ' for that subfolder's own entries.
                relativeRemotePath = entry.filename & "/"
                Try
                    GetRemoteFiles(folder & "/" & entry.filename, True)
                Catch e As Exception
                    Throw e
                End Try
            End If
            fileNum += 1
        End While

        Return colRemoteFiles
    End Function

    ''' <summary>
    ''' An empty list makes Items(0) throw, and the Catch lets focus still move to the list.
    ''' </summary>
    Private Sub GiveRemoteFocus()
        Try
            listServer.Items.Item(0).Selected = True
        Catch
        End Try
        listServer.Focus()
    End Sub

#Region "Connect/disconnect"
    ''' <summary>
    ''' With force True it skips the running-transfer check and the confirmation, and it hides
    ''' disconnect errors. FormMain_Closing uses it this way.
    ''' </summary>
    Private Sub Disconnect(confirm As Boolean, Optional force As Boolean = False)
        If (Not force AndAlso TransferInProgress) Then
            MsgBox(ResMan.GetString("FtpOperationInProgess"), vbExclamation, "")
            Exit Sub
        End If

        ' The question is asked only when confirm is True and force is False. Every other
        ' combination disconnects straight away.
        If Not (confirm And Not force) OrElse MsgBox(ResMan.GetString("DisconnectNow"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = vbYes Then
            Try
                m_currentCon = Nothing
                multiXceed.Disconnect()
            Catch ex As Exception
                If Not force Then
                    MsgBox(ResMan.GetString("DisconnectFailed") & ControlChars.NewLine & ControlChars.NewLine &
                           ResMan.GetString("ServerMsg") & ControlChars.NewLine & ex.Message, MsgBoxStyle.Critical, "")
                End If
            End Try

            ' The view goes back to the connection list even if Disconnect threw.
            SwitchToRootRemote()
            RefreshRemoteFiles()
            CheckControlContext()
            currentProject = ""
        End If
    End Sub

    ''' <summary>
    ''' Closing the main window closes the connection. Like Disconnect, it waits for a running
    ''' transfer: the user is asked to abort it first, and the window stays open.
    ''' </summary>
    Private Sub FormMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If TransferInProgress Then
            MsgBox(ResMan.GetString("AbortBeforeDisconnect"), MsgBoxStyle.Exclamation, "")
            e.Cancel = True
        ElseIf CurrentlyConnected() Then
            Disconnect(False, True)
        End If
    End Sub
#End Region

    Private Function CurrentlyConnected() As Boolean
        ' The null check comes first so IsConnected is never read on an unset multiXceed.
        Return multiXceed Is Nothing = False AndAlso multiXceed.IsConnected
    End Function


#Region "icons"

    ''' <summary>
    ''' Runs only once, while the small list is empty. Images are added in pairs, so each small icon
    ''' and its large version share one index in the two lists.
    ''' </summary>
    Public Sub InitBitmaps()
        Dim strTmp As String = ""
        Dim baseHandle As Long

        If (imgIconsSmall.Images.Count > 0) Then
            Exit Sub
        End If

        imgIconsSmall.ColorDepth = ColorDepth.Depth32Bit
        imgIconsSmall.ImageSize = New Size(16, 16)
        imgIconsSmall.TransparentColor = Color.FromArgb(255, 255, 255)

        imgIconsLarge.ColorDepth = ColorDepth.Depth32Bit
        imgIconsLarge.ImageSize = New Size(32, 32)
        imgIconsLarge.TransparentColor = Color.FromArgb(255, 255, 255)

        ' note that the following icon indexes only work in Windows XP.
        ' LOAD ICON NOT BASED ON CLSID IN WINDOWS XP
        'Small closed folder
        m_iconExtractor.GetIconFromCLSID(0, 0, baseHandle, permanentDisplayNames(0))
        ' FromHbitmap makes a managed copy, so the native bitmap can be freed right after. A
        ' second argument of 0 goes with the small list and -1 with the large one.
        imgIconsSmall.Images.Add(Bitmap.FromHbitmap(New IntPtr(baseHandle)))
        m_iconExtractor.DeleteBitmap(baseHandle)

        'Large closed folder
        m_iconExtractor.GetIconFromCLSID(0, -1, baseHandle, permanentDisplayNames(0))
        imgIconsLarge.Images.Add(Bitmap.FromHbitmap(New IntPtr(baseHandle)))
        m_iconExtractor.DeleteBitmap(baseHandle)

        'Small open folder
        m_iconExtractor.GetIconFromCLSID(5, 0, baseHandle, permanentDisplayNames(1))
        imgIconsSmall.Images.Add(Bitmap.FromHbitmap(New IntPtr(baseHandle)))
        m_iconExtractor.DeleteBitmap(baseHandle)

        'Large open folder
        m_iconExtractor.GetIconFromCLSID(5, -1, baseHandle, permanentDisplayNames(1))
        imgIconsLarge.Images.Add(Bitmap.FromHbitmap(New IntPtr(baseHandle)))
        m_iconExtractor.DeleteBitmap(baseHandle)

        'Small files
        m_iconExtractor.GetIconFromCLSID(17, 0, baseHandle, permanentDisplayNames(2))
        imgIconsSmall.Images.Add(Bitmap.FromHbitmap(New IntPtr(baseHandle)))
        m_iconExtractor.DeleteBitmap(baseHandle)

        'Large files
        m_iconExtractor.GetIconFromCLSID(17, -1, baseHandle, permanentDisplayNames(2))
        imgIconsLarge.Images.Add(Bitmap.FromHbitmap(New IntPtr(baseHandle)))
        m_iconExtractor.DeleteBitmap(baseHandle)

        'Small drives
        ' The folder icon, from a folder every system has (Program Files has no path under Mono).
        m_iconExtractor.GetIconFromFilename(Application.StartupPath, 0, baseHandle, strTmp)
        imgIconsSmall.Images.Add(Bitmap.FromHbitmap(New IntPtr(baseHandle)))
        m_iconExtractor.DeleteBitmap(baseHandle)

        'Large drives
        m_iconExtractor.GetIconFromFilename(Application.StartupPath, -1, baseHandle, strTmp)
        imgIconsLarge.Images.Add(Bitmap.FromHbitmap(New IntPtr(baseHandle)))
        m_iconExtractor.DeleteBitmap(baseHandle)

        ' Small Desktop
        m_iconExtractor.GetIconFromCLSID(18, 0, baseHandle, strTmp)
        imgIconsSmall.Images.Add(Bitmap.FromHbitmap(New IntPtr(baseHandle)))
        m_iconExtractor.DeleteBitmap(baseHandle)

        ' Large Desktop
        m_iconExtractor.GetIconFromCLSID(18, -1, baseHandle, strTmp)
        imgIconsLarge.Images.Add(Bitmap.FromHbitmap(New IntPtr(baseHandle)))
        m_iconExtractor.DeleteBitmap(baseHandle)

        ' Load small icons into listLocal
        listLocal.SmallImageList = imgIconsSmall
        ' Load large icons into listLocal
        listLocal.LargeImageList = imgIconsLarge
        ' Load small icons into listServer
        listServer.SmallImageList = imgIconsSmall
        ' Load large icons into listServer
        listServer.LargeImageList = imgIconsLarge
    End Sub
#End Region

#Region "main connection buttons"
    ''' <summary>
    ''' Does nothing while connected. Otherwise it takes the first selected row's text, which at the
    ''' root is a connection's display name.
    ''' </summary>
    Private Sub boutonConnect_Click(sender As Object, e As EventArgs) Handles boutonConnect.Click
        If (CurrentlyConnected()) Then
            Exit Sub
        End If

        Dim newConnection = getConnectionFromDisplayName(listServer.SelectedItems.Item(0).Text)

        EstablishConnection(newConnection, True)
    End Sub

    Private Sub boutonRemove_Click(sender As Object, e As EventArgs) Handles boutonRemove.Click
        Me.RemoveSelectedConnection()
    End Sub

    ''' <summary>
    ''' For each selected row it removes the first connection whose display name matches, then the
    ''' row itself. The result is then saved with SaveConnections.
    ''' </summary>
    Private Sub RemoveSelectedConnection()
        Dim selectedItemIndex As Integer
        Dim item As ListViewItem

        If MsgBox(ResMan.GetString("ConfirmDelCon"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") <> vbYes Then
            Exit Sub
        End If

        For Each item In listServer.SelectedItems
            selectedItemIndex = item.Index
            Dim i As Integer
            For i = 1 To g_connections.Count
                If g_connections.Item(i).displayName = item.Text Then
                    g_connections.Remove(i)
                    Exit For
                End If
            Next
            listServer.Items.RemoveAt(selectedItemIndex)
        Next

        SaveConnections()
        CheckControlContext()
    End Sub

#End Region

#Region "view style listServer"
    ''' <summary>
    ''' Index 0 is large icons, 1 small icons and 2 details; any other index, including -1, gives
    ''' the list view.
    ''' </summary>
    Private Sub localViewStyle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles localViewStyle.SelectedIndexChanged
        If (localViewStyle.SelectedIndex = 0) Then
            listLocal.View = View.LargeIcon
        ElseIf (localViewStyle.SelectedIndex = 1) Then
            listLocal.View = View.SmallIcon
        ElseIf (localViewStyle.SelectedIndex = 2) Then
            listLocal.View = View.Details
        Else
            listLocal.View = View.List
        End If
    End Sub

    Private Sub serverViewStyle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles serverViewStyle.SelectedIndexChanged
        If (serverViewStyle.SelectedIndex = 0) Then
            listServer.View = View.LargeIcon
        ElseIf (serverViewStyle.SelectedIndex = 1) Then
            listServer.View = View.SmallIcon
        ElseIf (serverViewStyle.SelectedIndex = 2) Then
            listServer.View = View.Details
        Else
            listServer.View = View.List
        End If
    End Sub
#End Region
#Region "listLocal/listServer enable stuffs"
    ''' <summary>
    ''' A disabled list gets the control colour so its state can be seen.
    ''' </summary>
    Private Sub listLocal_EnabledChanged(sender As Object, e As EventArgs) Handles listLocal.EnabledChanged
        If (listLocal.Enabled = True) Then
            listLocal.BackColor = System.Drawing.SystemColors.Window
        Else
            listLocal.BackColor = System.Drawing.SystemColors.Control
        End If
    End Sub

    Private Sub listServer_EnabledChanged(sender As Object, e As EventArgs) Handles listServer.EnabledChanged
        If (listServer.Enabled = True) Then
            listServer.BackColor = System.Drawing.SystemColors.Window
        Else
            listServer.BackColor = System.Drawing.SystemColors.Control
        End If
    End Sub
#End Region

#Region "renaming"
    ''' <summary>
    ''' Only folders and files can be renamed; other entry types cancel the edit.
    ''' </summary>
    Private Sub listLocal_BeforeLabelEdit(sender As Object, e As LabelEditEventArgs) Handles listLocal.BeforeLabelEdit
        Dim entry As DirEntry = listLocal.Items.Item(e.Item).Tag
        If (entry.dType <> DirEntryType.DET_DIRECTORY) And (entry.dType <> DirEntryType.DET_FILE) Then
            e.CancelEdit = True
        End If
    End Sub

    Private Sub listLocal_AfterLabelEdit(sender As Object, e As LabelEditEventArgs) Handles listLocal.AfterLabelEdit
        Dim newFilePath As String
        Dim currentFile, newFile As IO.FileInfo
        Dim fileTypeChanged As Boolean
        Dim entry As DirEntry
        Dim lvi As ListViewItem

        lvi = listLocal.Items.Item(e.Item)
        listLocal.SelectedItems.Clear()
        listLocal.Items.Item(e.Item).Selected = True
        entry = lvi.Tag
        ' A row with empty text is a placeholder for a new folder. An empty label drops it, and
        ' otherwise the folder is created in the current local directory.
        If (lvi.Text = "") Then ' local mkdir
            If (e.Label = "") Then
                e.CancelEdit = True
                listLocal.Items.RemoveAt(lvi.Index)
                Exit Sub
            Else
                Dim fullPath As String
                ' "<DESKTOP>" is not a real path, so the desktop directory plus a backslash is
                ' used instead.
                If (LmSystemCombo1.CurrentDir = "<DESKTOP>") Then
                    fullPath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\"
                Else
                    fullPath = LmSystemCombo1.CurrentDir
                End If
                fullPath += e.Label
                Try
                    MkDir(fullPath)
                    entry.filename = e.Label
                    ' Folder entries keep a trailing backslash in fullpath. The rename branch
                    ' below uses it to tell folders from files.
                    entry.fullpath = fullPath & "\"
                    lvi.Tag = entry
                    lvi.Selected = True
                    listLocal.Focus()
                Catch ex As Exception
                    MsgBox(ResMan.GetString("MkDirFailed"), MsgBoxStyle.Exclamation, "")
                    e.CancelEdit = True
                    listLocal.Items.RemoveAt(lvi.Index)
                End Try
            End If
        Else ' rename a file/folder
            ' An empty name or an unchanged name cancels without touching the disk.
            If (e.Label = "") Or (lvi.Text = e.Label) Then
                e.CancelEdit = True
                Exit Sub
            End If

            currentFile = Nothing
            newFile = Nothing
            fileTypeChanged = False
            Try
                ' Removes the old name and the character before it. For a file, "C:\a\b.txt" with
                ' "b.txt" gives "C:\a" and a backslash is added. For a folder, "C:\a\d\" with "d"
                ' gives "C:\a\" as it is.
                newFilePath = Mid(entry.fullpath, 1, Len(entry.fullpath) - Len(entry.filename) - 1)
                If Not (Mid(newFilePath, Len(newFilePath), 1) = "\") Then
                    newFilePath = newFilePath + "\"
                End If
                newFilePath = newFilePath + e.Label

                currentFile = New FileInfo(entry.fullpath)
                newFile = New FileInfo(newFilePath)

                ' A slash or backslash in the new name moves the item into another folder, so the
                ' list is reloaded.
                If Not InStr(e.Label, "\") = 0 Or Not InStr(e.Label, "/") = 0 Then
                    fileTypeChanged = True
                End If
                Rename(entry.fullpath, newFilePath)
                entry.filename = e.Label
                If (Mid(entry.fullpath, Len(entry.fullpath), 1) = "\") Then ' directory
                    entry.fullpath = newFilePath & "\"
                Else
                    entry.fullpath = newFilePath
                End If
                lvi.Tag = entry
            Catch ex As Exception
                MsgBox(ResMan.GetString("RenameFailed"), MsgBoxStyle.Exclamation, "")
                e.CancelEdit = True
            End Try

            ' if the type file of the file is changed by the rename, reload the local file list to update the icons
            If Not currentFile Is Nothing AndAlso Not newFile Is Nothing AndAlso Not currentFile.Extension = newFile.Extension Then
                fileTypeChanged = True
            End If

            If fileTypeChanged Then
                RefreshLocalFiles()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Editing starts only when exactly one folder or one file is selected.
    ''' </summary>
    Private Sub renameLocal()
        If (LocalSelection() <> LMFTP_SELECTION_TYPE.SINGLE_DIR And LocalSelection() <> LMFTP_SELECTION_TYPE.SINGLE_FILE) Then
            Exit Sub
        End If
        listLocal.SelectedItems.Item(0).BeginEdit()
    End Sub

    Private Sub contextualBoutonRenameLocal_Click(sender As Object, e As EventArgs) Handles contextualBoutonRenameLocal.Click
        renameLocal()
    End Sub
#End Region

End Class
