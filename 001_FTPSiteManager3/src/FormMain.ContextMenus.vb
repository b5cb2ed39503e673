' Handles two jobs for the main form: before a download, it checks the remote folder tree against
' the local one, and it builds the right-click menus for the local and server file lists.
' CheckOverwritesDownload calls itself once for each remote subfolder. It fills the shared
' colFilestoTransfer collection and the caller's renames dictionary, and it asks the user through
' the m_frmFileAlreadyExists and m_frmTextPopup dialogs. The menus are rebuilt from nothing on
' each right click, based on how many items are selected and whether a connection is open, and
' each item forwards to a form method.
Imports Xceed.Ftp
Imports System.Resources
Imports Xceed
Imports System.IO
Imports Elegant.Ui
Imports System.Resources.ResXResourceReader

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region " Check overwrites "
    ''' <summary>
    ''' Walks the remote folder at path and queues each file and folder that should be downloaded
    ''' into colFilestoTransfer. Returns False when the user aborts or cancels, which stops every
    ''' level of the recursion, and True otherwise. root is joined to path by plain concatenation,
    ''' so with root "C:\dl" and path "\a" the local folder checked is C:\dl\a. local says whether
    ''' that local folder exists; when it is False, no collision checks are made at this level.
    ''' </summary>
    Private Function CheckOverwritesDownload(ByVal root As String, ByVal path As String, ByRef renames As Dictionary(Of String, String), ByVal local As Boolean) As Boolean
        ' A worker thread hands the whole walk to the window's thread, as CheckControlContext does:
        ' the dialogs, labels and cursor below belong to it.
        If InvokeRequired Then
            ' VB lambdas cannot capture a ByRef parameter, so the dictionary reference is copied
            ' first. Entries added through the copy still land in the caller's dictionary.
            Dim names As Dictionary(Of String, String) = renames
            ' Invoke blocks until the call finishes on the UI thread and returns its Boolean boxed
            ' as Object.
            Return CBool(Invoke(New Func(Of Boolean)(Function() CheckOverwritesDownload(root, path, names, local))))
        End If
        ' A Nothing result means the listing failed. The loop below retries until a listing
        ' arrives or the user picks Abort or Ignore.
        Dim contents As List(Of LMRemoteFile) = multiXceed.GetFolderContents(path)
        While contents Is Nothing
            Dim res As Integer
            If InvokeRequired Then
                Invoke(Sub() res = MsgBox(ResMan.GetString("branchError") + " " + path, MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question + MsgBoxStyle.Critical, ""))
            Else
                res = MsgBox(ResMan.GetString("branchError") + " " + path, MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question + MsgBoxStyle.Critical, "")
            End If

            ' Abort makes the whole download check fail. Ignore returns True, which skips only
            ' this folder, and its subtree, and lets the walk go on.
            If res = MsgBoxResult.Abort Then
                Return False
            ElseIf res = MsgBoxResult.Ignore Then
                Return True
            End If
            contents = multiXceed.GetFolderContents(path)
        End While

        ' Stays Nothing when the local folder is known to be absent, so no file under it can
        ' collide and each file is queued as it is.
        Dim currentLocationLocal As IO.DirectoryInfo = Nothing
        If local Then
            currentLocationLocal = New DirectoryInfo(root + path)
        End If

        For Each element As LMRemoteFile In contents

            ' Skips the navigation entries and any name that could step outside the folder or is
            ' blank (see IsPlainEntryName).
            If element.Name <> "." AndAlso element.Name <> ".." AndAlso IsPlainEntryName(element.Name) Then
                Dim entry As DirEntry
                If element.Type = LMFtpItemType.Folder Then
                    entry.dType = DirEntryType.DET_DIRECTORY
                Else
                    entry.dType = DirEntryType.DET_FILE
                End If
                ' Keys the entry by its path relative to root. The renames dictionary uses the
                ' same key.
                entry.filename = path + "\" + element.Name
                entry.fullpath = Nothing

                If entry.dType = DirEntryType.DET_FILE Then
                    entry.lSize = element.Size
                Else
                    ' Folders are queued with size 0. Only files carry the remote size.
                    entry.lSize = 0
                End If

                ' Stores the remote timestamp as sortable text in 24-hour form, for example
                ' 2020-03-05 14:07:09.
                entry.sDate = Format((element.DateTime), "yyyy-MM-dd HH:mm:ss")
                If entry.dType = DirEntryType.DET_FILE Then

                    Dim isValid As Boolean = True
                    Dim found As Boolean = False

                    If (currentLocationLocal IsNot Nothing) Then
                        ' This loop runs again after each rename, so the new name is itself
                        ' checked against the local folder. It exits once a pass finds no
                        ' collision or the user chooses something other than rename.
                        While found = False
                            found = True
                            Dim nameToCheck As String = element.Name
                            If renames.ContainsKey(entry.filename) Then
                                ' A chosen new name is stored as a relative path. Only the part
                                ' after the last backslash is compared, so "\a\g.txt" is checked
                                ' as "g.txt".
                                nameToCheck = renames(entry.filename).Substring(renames(entry.filename).LastIndexOf("\", StringComparison.Ordinal) + 1)
                            End If
                            For Each fichier As IO.FileInfo In currentLocationLocal.EnumerateFiles()

                                If fichier.Name = nameToCheck Then
                                    ' The dialog is shown only while its action flag is False.
                                    ' When the flag is set, the choice already stored in the
                                    ' dialog is reused without asking again.
                                    If m_frmFileAlreadyExists.action = False Then
                                        m_frmFileAlreadyExists.sourceNameLabel.Text = (entry.filename)
                                        m_frmFileAlreadyExists.targetNameLabel.Text = root + path + "\" + fichier.Name
                                        m_frmFileAlreadyExists.sourceSizeLabel.Text = CStr(entry.lSize) + " Bytes"
                                        m_frmFileAlreadyExists.targetSizeLabel.Text = CStr(fichier.Length) + " Bytes"
                                        m_frmFileAlreadyExists.ShowDialog()
                                    End If
                                    If m_frmFileAlreadyExists.canceled Then
                                        'If canceled, exit everything
                                        Return False
                                    ElseIf m_frmFileAlreadyExists.overwriteNewer = True Then
                                        ' Overwrite-newer keeps the download unless the local copy
                                        ' was written later than the remote timestamp.
                                        If fichier.LastWriteTime.CompareTo(element.DateTime) > 0 Then
                                            isValid = False
                                        End If
                                    ElseIf m_frmFileAlreadyExists.rename = True Then

                                        m_frmTextPopup.newFileName.Text = IO.Path.GetFileNameWithoutExtension(nameToCheck)
                                        m_frmTextPopup.textName.Text = IO.Path.GetFileNameWithoutExtension(nameToCheck)
                                        m_frmTextPopup.ShowDialog()

                                        If m_frmTextPopup.canceled = True Then
                                            isValid = False
                                        Else
                                            ' fichier matched nameToCheck, so this is the
                                            ' extension of the name being replaced. The popup
                                            ' edits only the base name.
                                            Dim extension As String = fichier.Extension
                                            renames(entry.filename) = path + "\" + m_frmTextPopup.getnameText() + extension
                                            ' Forces one more pass so the new name is checked for
                                            ' a collision in the same folder.
                                            found = False
                                        End If
                                    ElseIf m_frmFileAlreadyExists.skip Then
                                        isValid = False
                                    End If
                                    ' The dialogs may have changed the cursor, so the busy cursor
                                    ' is set again before the walk continues.
                                    Cursor = Cursors.WaitCursor
                                    Exit For
                                End If
                            Next
                        End While

                    End If
                    ' No flag chosen, or overwrite-newer with an older local copy, leaves isValid
                    ' True, so the remote file is queued and the local one is overwritten.
                    If isValid Then
                        colFilestoTransfer.Add([item]:=entry, key:=Nothing, before:=Nothing, after:=Nothing)
                    End If

                Else

                    ' A remote folder is queued only when no local folder of that name exists. An
                    ' existing one is merged into, not queued again.
                    Dim found As Boolean = False
                    If (currentLocationLocal IsNot Nothing) Then
                        For Each directory As System.IO.DirectoryInfo In currentLocationLocal.EnumerateDirectories()
                            If directory.Name = element.Name Then
                                found = True
                                Exit For
                            End If
                        Next
                    End If

                    If Not found Then
                        colFilestoTransfer.Add([item]:=entry, key:=Nothing, before:=Nothing, after:=Nothing)
                    End If

                    ' Passing found as local means collision checks run in a subfolder only when
                    ' the local counterpart exists. A failure deeper down propagates as False at
                    ' once.
                    If Not CheckOverwritesDownload(root, path + "\" + element.Name, renames, found) Then
                        Return False
                    End If
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Accepts a remote entry name only if it is non-empty, has no slash or backslash, and is not
    ''' made only of spaces and dots. "a.txt" passes, while "...", " . " and "x/y" fail.
    ''' </summary>
    Private Shared Function IsPlainEntryName(ByVal name As String) As Boolean
        If String.IsNullOrEmpty(name) Then
            Return False
        End If
        If name.IndexOfAny(New Char() {"\"c, "/"c}) >= 0 Then
            Return False
        End If
        ' Trimming spaces and dots catches disguised forms of "." and "..", which the caller's
        ' exact comparison would miss.
        Return name.Trim(" "c, "."c).Length > 0
    End Function

#End Region

#Region "Combobox connect and disconnect"

    ''' <summary>
    ''' Acts only with an open connection. The confirmDisconnect setting decides whether Disconnect
    ''' asks first, and the current project name is cleared afterwards.
    ''' </summary>
    Private Sub contextualBoutonDisconnectServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If CurrentlyConnected() Then
            Disconnect(g_ftpConfig.confirmDisconnect, False)
            currentProject = ""
        End If
    End Sub

#End Region

#Region "Context menus"

    ''' <summary>
    ''' A right click rebuilds the menu before showing it at the cursor. Any mouse-up then calls
    ''' CheckControlContext so the other controls follow the new selection.
    ''' </summary>
    Private Sub listLocal_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles listLocal.MouseUp
        If (e.Button = MouseButtons.Right) Then
            ContextHandler(listLocal, e)
            mnuLocalFiles.Show(listLocal, New System.Drawing.Point(e.X, e.Y))
            CheckControlContext()
        Else
            CheckControlContext()
        End If
    End Sub

    ''' <summary>
    ''' Menu items are created new on every call and wired by AddressOf, which is how the *_click
    ''' handlers below are reached. Later code enables items by position, so the order of the Add
    ''' calls matters.
    ''' </summary>
    Protected Sub ContextHandler(ByVal sender As System.Object, ByVal e As EventArgs)
        mnuLocalFiles.Items.Clear()
        Dim newFolder As New ToolStripMenuItem(ResMan.GetString("NewFolder"), register.filefolder_16x16, AddressOf newFolder_click)
        Dim open As New ToolStripMenuItem(ResMan.GetString("OpenFile"), register.fileexecute_16x16, AddressOf open_click)
        Dim refresh As New ToolStripMenuItem(ResMan.GetString("Refresh"), register.refresh_16x16, AddressOf refresh_click)
        Dim delete As New ToolStripMenuItem(ResMan.GetString("Delete"), register.filedelete_16x16, AddressOf delete_click)
        Dim upload As New ToolStripMenuItem(ResMan.GetString("Upload"), register.fileupload_16x16, AddressOf upload_click)
        Dim rename As New ToolStripMenuItem(ResMan.GetString("Rename"), register.filerename_16x16, AddressOf rename_click)
        Dim selectAll As New ToolStripMenuItem(ResMan.GetString("SelectAll"), Nothing, AddressOf selectAll_click)
        If listLocal.SelectedItems.Count = 0 Then
            mnuLocalFiles.Items.Add(selectAll)
            mnuLocalFiles.Items.Add(refresh)
            mnuLocalFiles.Items.Add(newFolder)
            ' With nothing selected, item 0 is Select all. Exit Sub skips the connection check
            ' below, which would otherwise enable or disable it.
            Exit Sub
        Else
            If listLocal.SelectedItems.Count = 1 Then
                mnuLocalFiles.Items.Add(upload)
                mnuLocalFiles.Items.Add(open)
                mnuLocalFiles.Items.Add(selectAll)
                mnuLocalFiles.Items.Add(delete)
                mnuLocalFiles.Items.Add(rename)
                mnuLocalFiles.Items.Add(refresh)
                mnuLocalFiles.Items.Add(newFolder)
            Else
                mnuLocalFiles.Items.Add(upload)
                mnuLocalFiles.Items.Add(open)
                mnuLocalFiles.Items.Add(selectAll)
                mnuLocalFiles.Items.Add(delete)
                mnuLocalFiles.Items.Add(rename)
                mnuLocalFiles.Items.Add(refresh)
                mnuLocalFiles.Items.Add(newFolder)
                ' Position 1 is Open and position 4 is Rename. Both are disabled when several
                ' files are selected.
                mnuLocalFiles.Items(1).Enabled = False
                mnuLocalFiles.Items(4).Enabled = False
                'cant rename multiple files
            End If
        End If
        ' Position 0 is Upload in both selection branches. It is usable only while connected.
        If CurrentlyConnected() Then
            mnuLocalFiles.Items.Item(0).Enabled = True
        Else
            mnuLocalFiles.Items.Item(0).Enabled = False
        End If

    End Sub

    Private Sub refresh_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RefreshLocalFiles()
    End Sub

    Private Sub open_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ExecuteLocal()
    End Sub

    Private Sub newFolder_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        newFolderLocal()
    End Sub

    Private Sub delete_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DeleteLocal(True)
    End Sub

    Private Sub rename_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        renameLocal()
    End Sub

    Private Sub selectAll_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' After every item is marked selected, CheckControlContext updates the controls that
        ' depend on the selection.
        For i As Integer = 0 To listLocal.Items.Count - 1 Step 1
            listLocal.Items.Item(i).Selected = True
        Next
        CheckControlContext()
    End Sub

    ''' <summary>
    ''' Works like listLocal_MouseUp, but uses the server list and its own menu builder.
    ''' </summary>
    Private Sub listServer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles listServer.MouseUp
        If (e.Button = MouseButtons.Right) Then
            ContextHandlerServer(listServer, e)
            mnuServerFiles.Show(listServer, New System.Drawing.Point(e.X, e.Y))
            CheckControlContext()
        Else
            CheckControlContext()
        End If
    End Sub

    ''' <summary>
    ''' Builds one of two menus. With a connection open, it offers file actions on the remote
    ''' listing. Without one, it offers connection actions (connect, add, remove, properties) for
    ''' the selected entry.
    ''' </summary>
    Protected Sub ContextHandlerServer(ByVal sender As System.Object, ByVal e As EventArgs)
        mnuServerFiles.Items.Clear()
        Dim newFolderS As New ToolStripMenuItem(ResMan.GetString("NewFolder"), register.serverfolder_16x16, AddressOf newFolderServer_click)
        Dim open As New ToolStripMenuItem(ResMan.GetString("OpenFile"), register.serverexecute_16x16, AddressOf openServer_click)
        Dim refresh As New ToolStripMenuItem(ResMan.GetString("Refresh"), register.refresh_16x16, AddressOf refreshServer_click)
        Dim delete As New ToolStripMenuItem(ResMan.GetString("Delete"), register.serverdelete_16x16, AddressOf deleteServer_click)
        Dim adelete As New ToolStripMenuItem(ResMan.GetString("DeleteOlder"), register.serverdelete_16x16, AddressOf deleteOlderServer_click)
        Dim download As New ToolStripMenuItem(ResMan.GetString("Download"), register.serverdownload_16x16, AddressOf downloadServer_click)
        Dim rename As New ToolStripMenuItem(ResMan.GetString("Rename"), register.serverrename_16x16, AddressOf renameServer_click)
        Dim selectAll As New ToolStripMenuItem(ResMan.GetString("SelectAll"), Nothing, AddressOf selectAllServer_click)

        Dim connect As New ToolStripMenuItem(ResMan.GetString("tConnect"), register.connect_16x16, AddressOf boutonConnect_Click)
        Dim add As New ToolStripMenuItem(ResMan.GetString("Add"), register.addconnexion_32x32, AddressOf toolStripAdd_click)
        Dim remove As New ToolStripMenuItem(ResMan.GetString("Remove"), register.deleteconnexion_32x32, AddressOf toolStripRemove_click)
        Dim properties As New ToolStripMenuItem(ResMan.GetString("Properties"), register.propertiesconnexion_32x32, AddressOf properties_click)


        ' Connected branch. It uses the same selection-count layouts as the local menu, with
        ' Delete older inserted after Delete.
        If CurrentlyConnected() = True Then
            If listServer.SelectedItems.Count = 0 Then
                mnuServerFiles.Items.Add(selectAll)
                mnuServerFiles.Items.Add(refresh)
                mnuServerFiles.Items.Add(newFolderS)
            Else
                If listServer.SelectedItems.Count = 1 Then
                    mnuServerFiles.Items.Add(download)
                    mnuServerFiles.Items.Add(open)
                    mnuServerFiles.Items.Add(selectAll)
                    mnuServerFiles.Items.Add(delete)
                    mnuServerFiles.Items.Add(adelete)
                    mnuServerFiles.Items.Add(rename)
                    mnuServerFiles.Items.Add(refresh)
                    mnuServerFiles.Items.Add(newFolderS)
                Else
                    mnuServerFiles.Items.Add(download)
                    mnuServerFiles.Items.Add(open)
                    mnuServerFiles.Items.Add(selectAll)
                    mnuServerFiles.Items.Add(delete)
                    mnuServerFiles.Items.Add(adelete)
                    mnuServerFiles.Items.Add(rename)
                    mnuServerFiles.Items.Add(refresh)
                    mnuServerFiles.Items.Add(newFolderS)
                    ' Position 1 is Open and position 5 is Rename. Both are disabled when several
                    ' items are selected.
                    mnuServerFiles.Items.Item(1).Enabled = False
                    mnuServerFiles.Items.Item(5).Enabled = False
                    'cant rename multiple files
                End If
            End If
        Else
            ' Disconnected with exactly one entry selected: all four connection actions are
            ' enabled.
            If listServer.SelectedItems.Count = 1 Then
                mnuServerFiles.Items.Add(connect)
                mnuServerFiles.Items.Add(add)
                mnuServerFiles.Items.Add(remove)
                mnuServerFiles.Items.Add(properties)
            Else
                ' Disconnected with more than one entry selected matches neither branch, so the
                ' menu is left empty.
                If listServer.SelectedItems.Count = 0 Then
                    mnuServerFiles.Items.Add(connect)
                    mnuServerFiles.Items.Add(add)
                    mnuServerFiles.Items.Add(remove)
                    mnuServerFiles.Items.Add(properties)
                    ' With no entry selected, only Add (position 1) stays enabled, because
                    ' Connect, Remove and Properties act on a selected entry.
                    mnuServerFiles.Items.Item(0).Enabled = False
                    mnuServerFiles.Items.Item(1).Enabled = True
                    mnuServerFiles.Items.Item(2).Enabled = False
                    mnuServerFiles.Items.Item(3).Enabled = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The False argument is passed unchanged to AddConnection.
    ''' </summary>
    Private Sub toolStripAdd_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AddConnection(False)
    End Sub

    Private Sub toolStripRemove_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RemoveSelectedConnection()
    End Sub

    Private Sub properties_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        EditConnectionProperties()
    End Sub

    Private Sub refreshServer_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RefreshRemoteFiles()
    End Sub

    Private Sub newFolderServer_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        newFolderServer()
    End Sub

    Private Sub deleteOlderServer_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        advancedDelete()
    End Sub

    Private Sub deleteServer_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DeleteServer()
    End Sub

    Private Sub openServer_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ExecuteServer()
    End Sub

    Private Sub renameServer_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RenameServer()
    End Sub

    ''' <summary>
    ''' Does the same as selectAll_click, but for the server list.
    ''' </summary>
    Private Sub selectAllServer_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        For i As Integer = 0 To listServer.Items.Count - 1 Step 1
            listServer.Items.Item(i).Selected = True
        Next
        CheckControlContext()
    End Sub

#End Region

End Class
