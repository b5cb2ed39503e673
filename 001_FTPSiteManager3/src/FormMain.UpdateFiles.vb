' Compares the local and server file lists by name to choose files to transfer, and runs downloads
' and uploads started from buttons or by drag and drop. The update buttons sort both lists by
' name, clear their selections and call a walk that selects the items the other side lacks or that
' are shown in yellow. A non-empty selection then starts DownloadServer or upload. StartDownload
' runs the download on a thread-pool task and afterwards resets the form's transfer flags and
' reloads the local list.
Imports Elegant.Ui
Imports System.Windows.Forms
Imports System.Drawing
Imports Xceed.FileSystem
Imports System.Threading
Imports Xceed.Ftp


Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Because of the Await, the steps after it run only once DownloadFiles has returned. They
    ''' clear the abort, fail-safe and in-progress flags so the next transfer starts from a clean
    ''' state, then reload the local list so it shows the downloaded files.
    ''' </summary>
    Public Async Function StartDownload() As Task

        Dim localDir As String
        Dim totalBytes As Long

        localDir = GetLocalDirectory()

        ' "<DESKTOP>" from GetLocalDirectory stands for the user's desktop folder, so it is
        ' replaced by that path plus a trailing backslash.
        If localDir = "<DESKTOP>" Then
            localDir = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\"
        End If

        ' TaskScheduler.Default runs the transfer on the thread pool rather than the UI thread, so
        ' the form keeps responding while DownloadFiles blocks.
        Await Task.Factory.StartNew(Sub() TransferDownload(totalBytes, localDir), CancellationToken.None, TaskCreationOptions.None, TaskScheduler.Default)

        Me.multiXceed.Dropped()
        Me.multiXceed.Aborted = False
        m_failSafeTransferActive = False
        m_abortBatch = False
        TransferInProgress = False
        FtpOperationInProgress = False
        m_checkForStartPage = False
        RefreshLocalFiles()

    End Function

    ''' <summary>
    ''' Runs on the task StartDownload starts; as in TransferUpload, the transfers DownloadFiles
    ''' starts are attached children of that task. localDir ends with a path separator.
    ''' </summary>
    Private Sub TransferDownload(ByRef totalBytes As Long, ByVal localDir As String)
        ' The pool thread takes the form's culture, so text and numbers produced during the
        ' transfer follow m_cultureInfo instead of the thread's default.
        Thread.CurrentThread.CurrentCulture = m_cultureInfo
        Thread.CurrentThread.CurrentUICulture = m_cultureInfo
        multiXceed.DownloadFiles(colFilestoTransfer, renames, localDir)
    End Sub

    Private Async Sub upload_click(sender As Object, e As EventArgs)
        Await upload()
    End Sub

    Private Async Sub downloadServer_click(sender As Object, e As EventArgs)
        Await DownloadServer(GetServerSelection)
    End Sub

    ''' <summary>
    ''' Walks the server list (cursor icl, i items) against the local list (cursor icls, j items),
    ''' both in name order, like a merge. It selects server items the local list lacks, or whose row
    ''' is yellow, and then downloads the selection. Both lists must already be sorted the way
    ''' remoteSorter compares them.
    ''' </summary>
    Private Async Function UpdateLocalFiles() As Task
        Dim i As Integer
        Dim j As Integer

        i = Me.listServer.Items.Count
        j = Me.listLocal.Items.Count

        Dim icl As Integer = 0
        Dim icls As Integer = 0

        ' The nested loops only bound the walk; the cursors do the work. Each pass moves at least
        ' one cursor or ends the walk, so at most i + j - 1 passes are needed, which is well under
        ' (i+1)*(j+1). Setting n and m past their limits exits both loops.
        For n As Integer = 0 To i

            For m As Integer = 0 To j

                If (i <> 0) Then

                    ' With no local files, every server item is selected at once and the walk
                    ' ends.
                    If (j = 0) Then
                        For index = 0 To Me.listServer.Items.Count - 1
                            Me.listServer.Items(index).Selected = True
                        Next
                        n = i + 1
                        m = j + 1
                    Else
                        Dim lvi As ListViewItem = Me.listServer.Items(icl)
                        Dim lviSelect As ListViewItem = Me.listLocal.Items(icls)

                        '
                        '    add selection
                        ' 
                        If lvi.SubItems(0).Text = lviSelect.SubItems(0).Text Then

                            ' A yellow row is selected even when the names match. Only the server
                            ' cursor moves on, so the next server item is compared with the same
                            ' local item.
                            If lvi.BackColor = Color.Yellow Then
                                lvi.Selected = True

                                If icl = i - 1 Then
                                    n = i + 1
                                    m = j + 1
                                Else
                                    icl += 1
                                End If
                            Else
                                ' A match on the last server item ends the walk.
                                If icl = i - 1 Then
                                    n = i + 1
                                    m = j + 1
                                Else
                                    icl += 1
                                End If

                                ' The local cursor stays on the last local item. Example: server
                                ' [a, b, d] and local [b, c]. a is selected; b matches and both
                                ' cursors advance; d against c finds the local list at its end, so
                                ' d is selected and the walk ends.
                                If icls = j - 1 Then
                                Else
                                    icls += 1
                                End If
                            End If


                        ElseIf remoteSorter.Compare(lvi, lviSelect) > 0 AndAlso icls < j - 1 Then
                            ' The local item sorts first, so the server lacks it: only the local
                            ' cursor moves on.
                            icls += 1
                        Else
                            ' Otherwise the server item sorts first (or the local list has ended),
                            ' so it is missing locally and selected. Only the server cursor moves on.
                            lvi.Selected = True

                            If icl = i - 1 Then
                                n = i + 1
                                m = j + 1
                            Else
                                icl += 1
                            End If

                        End If

                    End If
                End If
            Next
        Next

        ' The count is used as a Boolean, so any non-zero number of selected items starts the
        ' download.
        If Me.listServer.SelectedItems.Count Then
            Await DownloadServer(GetServerSelection)
        End If
    End Function

    ''' <summary>
    ''' Puts both lists in Details view, sorts both by name and clears every selection before the
    ''' comparison walk. The walk only adds selections, and the final selection count decides
    ''' whether anything is uploaded.
    ''' </summary>
    Private Async Sub UpdateServerFilesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateServerFilesButton.Click

        Me.listServer.ListViewItemSorter = Nothing
        Me.CheckControlContext()
        Me.listServer.View = View.Details
        Me.listLocal.View = View.Details
        Me.localViewStyle.SelectedIndex = 2
        Me.serverViewStyle.SelectedIndex = 2

        Me.remoteSorter.SortOrder = DirEntryComparer.DirEntrySortOrder.S_NAME
        ' Assigning a sorter makes the ListView sort its items right away. Clearing it on the next
        ' line keeps that name order while stopping later automatic re-sorting.
        Me.listServer.ListViewItemSorter = Me.remoteSorter
        Me.listServer.ListViewItemSorter = Nothing
        Me.listLocal.ListViewItemSorter = Nothing

        Me.CheckControlContext()
        Me.localSorter.SortOrder = DirEntryComparer.DirEntrySortOrder.S_NAME
        Me.listLocal.ListViewItemSorter = Me.localSorter
        Me.listLocal.ListViewItemSorter = Nothing

        ' Leftover selections would otherwise be transferred along with the items the walk picks.
        For Each lvi As ListViewItem In Me.listLocal.Items
            lvi.Selected = False
        Next

        For Each lvi As ListViewItem In Me.listServer.Items
            lvi.Selected = False
        Next

        Await UpdateServerFiles()

    End Sub

    ''' <summary>
    ''' Same preparation as the server button: both lists are put in name order and cleared of
    ''' selections, then the server-to-local walk runs.
    ''' </summary>
    Private Async Sub UpdateLocalFilesButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateLocalFilesButton.Click

        Me.listServer.ListViewItemSorter = Nothing
        Me.CheckControlContext()
        Me.listServer.View = View.Details
        Me.listLocal.View = View.Details
        Me.localViewStyle.SelectedIndex = 2
        Me.serverViewStyle.SelectedIndex = 2

        Me.remoteSorter.SortOrder = DirEntryComparer.DirEntrySortOrder.S_NAME
        Me.listServer.ListViewItemSorter = Me.remoteSorter
        Me.listServer.ListViewItemSorter = Nothing
        Me.listLocal.ListViewItemSorter = Nothing

        Me.CheckControlContext()
        Me.localSorter.SortOrder = DirEntryComparer.DirEntrySortOrder.S_NAME
        Me.listLocal.ListViewItemSorter = Me.localSorter
        Me.listLocal.ListViewItemSorter = Nothing

        For Each lvi As ListViewItem In Me.listLocal.Items
            lvi.Selected = False
        Next

        For Each lvi As ListViewItem In Me.listServer.Items
            lvi.Selected = False
        Next

        Await UpdateLocalFiles()

    End Sub

    ''' <summary>
    ''' Mirror of UpdateLocalFiles with the roles swapped. It walks local items against server items
    ''' using localSorter and selects the local items the server lacks or that are shown in yellow,
    ''' then uploads them.
    ''' </summary>
    Private Async Function UpdateServerFiles() As Task

        Dim i As Integer
        Dim j As Integer

        i = Me.listLocal.Items.Count
        j = Me.listServer.Items.Count

        Dim icl As Integer = 0
        Dim icls As Integer = 0


        For n As Integer = 0 To i

            For m As Integer = 0 To j

                ' With no local items there is nothing to upload, so every pass does nothing.
                If i = 0 Then

                ElseIf (j = 0) Then
                    For index = 0 To Me.listLocal.Items.Count - 1
                        Me.listLocal.Items(index).Selected = True
                    Next
                    n = i + 1
                    m = j + 1

                Else
                    Dim lvi As ListViewItem = Me.listLocal.Items(icl)
                    Dim lviSelect As ListViewItem = Me.listServer.Items(icls)


                    '
                    'add selection
                    '
                    If lvi.SubItems(0).Text = lviSelect.SubItems(0).Text Then

                        If lvi.BackColor = Color.Yellow Then

                            lvi.Selected = True

                            If icl = i - 1 Then
                                n = i + 1
                                m = j + 1
                            Else
                                icl += 1
                            End If
                        Else
                            If icl = i - 1 Then
                                n = i + 1
                                m = j + 1
                            Else
                                icl += 1
                            End If

                            If icls = j - 1 Then
                            Else
                                icls += 1
                            End If
                        End If

                    ElseIf localSorter.Compare(lvi, lviSelect) > 0 AndAlso icls < j - 1 Then
                        ' The server item sorts first, so only the server cursor moves on; it
                        ' stops before the last server item.
                        icls += 1
                    Else
                        lvi.Selected = True
                        If icl = i - 1 Then
                            n = i + 1
                            m = j + 1
                        Else
                            icl += 1
                        End If

                    End If

                End If
            Next

        Next

        ' Any non-zero count of selected local items starts the upload.
        If Me.listLocal.SelectedItems.Count Then
            Await upload()
        End If


    End Function

    ''' <summary>
    ''' list_DragEnter accepts drops on the local list only from the server list, so a drop here
    ''' downloads the current server selection. The transfer buttons are disabled first.
    ''' </summary>
    Private Async Sub listLocal_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles listLocal.DragDrop

        Me.contextualBoutonDownloadServer.Enabled = False
        Me.butDownloadXP.Enabled = False

        Me.contextualBoutonUploadLocal.Enabled = False
        Me.butUploadXP.Enabled = False

        Await DownloadServer(GetServerSelection)

    End Sub

    ''' <summary>
    ''' Local files or folders dropped on the server list, from listLocal or from another program,
    ''' are uploaded by TimerRemoteDrop once the drop has returned.
    ''' </summary>
    Private Sub listServer_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles listServer.DragDrop
        ' Files dragged from another program arrive as paths; otherwise the drag came from
        ' listLocal, and only its selected items that carry a Tag are collected.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            TimerRemoteDropColde = CreateDirEntryCollectionFromFilenames(CType(e.Data.GetData(DataFormats.FileDrop), String()))
        Else
            TimerRemoteDropColde = New Collection
            For Each lvi As ListViewItem In listLocal.SelectedItems
                If lvi.Tag IsNot Nothing Then TimerRemoteDropColde.Add(lvi.Tag)
            Next
        End If
        TimerRemoteDrop.Enabled = True
    End Sub

    ''' <summary>
    ''' A drag starts from either list and is taken only by the other one: the server list while
    ''' connected, the local list from the server list.
    ''' </summary>
    Private Sub list_ItemDrag(sender As Object, e As ItemDragEventArgs) Handles listLocal.ItemDrag, listServer.ItemDrag
        ' The ListView itself is the drag data, which lets list_DragEnter tell which list the drag
        ' started from.
        If CurrentlyConnected() AndAlso Not TransferInProgress Then CType(sender, ListView).DoDragDrop(sender, DragDropEffects.Copy)
    End Sub

    Private Sub list_DragEnter(sender As Object, e As DragEventArgs) Handles listLocal.DragEnter, listServer.DragEnter, listLocal.DragOver, listServer.DragOver
        ' This returns the source list only for drags started in list_ItemDrag.
        Dim source As Object = e.Data.GetData(GetType(ListView))
        ' This handles both DragEnter and DragOver, so the effect is checked again as the pointer
        ' moves. While disconnected or transferring, every drop is refused.
        If CurrentlyConnected() AndAlso Not TransferInProgress AndAlso ((sender Is listServer AndAlso (source Is listLocal OrElse e.Data.GetDataPresent(DataFormats.FileDrop))) OrElse (sender Is listLocal AndAlso source Is listServer)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub


End Class
