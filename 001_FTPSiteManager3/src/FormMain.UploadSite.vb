' Handles several main-form events: building rounded thumbnail tiles for project files in the
' chosen folder, enabling the open button by tab and selection, moving focus between the local and
' server lists, adjusting split panels, sorting lists by clicked column, and running a site
' upload. The upload path goes from the button handler to UploadSite. UploadSite sets up and shows
' FormUploadSite, moves the remote browser to the destination folder, merges the source folder's
' files and subfolders into one array, and passes them to RemoteUploadFiles with a date string and
' an age-filter mode. Each thumbnail's ImageIndex points at the image appended just before its
' list item.
Imports System.Threading.Tasks
Imports System.IO
Imports System.Diagnostics
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Windows.Forms.ListView
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports Xceed.Ftp
Imports Xceed.SSH

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Rebuilds the thumbnail view for the new folder; the list, image list and open button are
    ''' reset first, so a Nothing folder leaves an empty view with the button disabled.
    ''' </summary>
    Private Sub UcExplorerBrowser1_SelectionChanged(ByVal newFolder As String) Handles UcExplorerBrowser1.SelectionChanged
        'Thumbnail version
        ListView1.Items.Clear()
        ImageListBrowse.Images.Clear()
        ribButOpenOK.Enabled = False

        If Not newFolder Is Nothing Then
            Me.Cursor = Cursors.WaitCursor

            Dim fiAppl As New FileInfo(Application.ExecutablePath)
            ' Fallback image expected beside the executable, used when GetThumbnailFilename
            ' returns an empty string.
            Dim strNotFoundBmp As String = IO.Path.Combine(fiAppl.Directory.FullName, "notfound.bmp")
            Dim biPrj As Bitmap

            'fetch project files in selected folder, add thumbnails and project icons to imagelist
            Dim prjFiles As String() = UcExplorerBrowser1.GetProjects()
            ListView1.BeginUpdate()
            For Each projectFile As String In prjFiles
                ' get thumbnail file, if not found => use notfound.bmp
                Try
                    Dim filename As String = GetThumbnailFilename(projectFile)
                    If filename <> "" Then
                        biPrj = New Bitmap(filename)
                    Else
                        biPrj = New Bitmap(strNotFoundBmp)
                    End If
                Catch ex As Exception
                    ' When a thumbnail or fallback bitmap cannot be loaded, the project is skipped
                    ' entirely and no list item is added for it.
                    Continue For
                End Try

                GC.WaitForPendingFinalizers()

                Dim bitmapToDraw As New Bitmap(255, 255, Imaging.PixelFormat.Format32bppArgb)
                Dim rectBitmap As Rectangle
                ' The picture is fitted into a 235-pixel square and then drawn 10 pixels further
                ' right and down, leaving a border inside the 255-pixel tile (10 + 235 + 10 =
                ' 255).
                GetBmpBestFitRect(biPrj, 235, 235, rectBitmap)

                Dim g As Graphics = Graphics.FromImage(bitmapToDraw)
                Dim pathToDraw As New Drawing2D.GraphicsPath
                ' The outline spans pixels 0 to 254, so the pen stroke stays inside the 255-pixel
                ' bitmap; 15 is passed as the corner argument.
                AddRoundRect(pathToDraw, 0, 0, 254, 254, 15)
                Using brush As New SolidBrush(Color.FromArgb(239, 246, 253)), pen As New Pen(Color.FromArgb(139, 160, 188))
                    g.FillPath(brush, pathToDraw)
                    g.DrawPath(pen, pathToDraw)
                End Using

                Try
                    ' A drawing failure is ignored, which leaves only the empty rounded frame for
                    ' that project.
                    g.DrawImage(biPrj, rectBitmap.X + 10, rectBitmap.Y + 10, rectBitmap.Width, rectBitmap.Height)
                Catch
                End Try
                g.Dispose()
                pathToDraw.Dispose()
                ' The source bitmap can be released here because its pixels are already drawn into
                ' bitmapToDraw, which stays in the image list.
                biPrj.Dispose()

                ImageListBrowse.Images.Add(bitmapToDraw)
                Dim fiPrj As New FileInfo(projectFile)
                ' The caption is the file name without its extension, so "Demo.ext" becomes
                ' "Demo".
                Dim newItem As ListViewItem = ListView1.Items.Add(fiPrj.Name.Substring(0, fiPrj.Name.Length - fiPrj.Extension.Length))
                newItem.ToolTipText = fiPrj.FullName
                newItem.Tag = projectFile
                ' Points the item at the tile appended just above, keeping items and images in
                ' step.
                newItem.ImageIndex = ImageListBrowse.Images.Count - 1
            Next
            ListView1.EndUpdate()
            Me.Cursor = Cursors.Default
        End If
    End Sub


    ''' <summary>
    ''' TabPage1 uses ListViewRecent and any other page uses ListView1; the open button is enabled
    ''' only when exactly one item is selected on that list.
    ''' </summary>
    Private Sub ribTabControlOpen_SelectedTabPageChanged(ByVal sender As Object, ByVal e As Elegant.Ui.TabPageChangedEventArgs) Handles ribTabControlOpen.SelectedTabPageChanged
        If ribTabControlOpen.SelectedTabPage Is TabPage1 Then
            If ListViewRecent.SelectedItems.Count = 1 Then
                ribButOpenOK.Enabled = True
            Else
                ribButOpenOK.Enabled = False
            End If
        Else
            If ListView1.SelectedItems.Count = 1 Then
                ribButOpenOK.Enabled = True
            Else
                ribButOpenOK.Enabled = False
            End If
        End If
    End Sub

    Private Sub contextualBoutonExecuteServer_Click(sender As Object, e As EventArgs) Handles contextualBoutonExecuteServer.Click
        openServer_click(sender, e)
    End Sub

    Private Sub RibbonTabPage1_MouseDown(sender As Object, e As EventArgs) Handles RibbonTabPage1.MouseDown
        If Not listLocal.Focused Then
            listLocal.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Moves keyboard focus to the list matching the ribbon page; other pages leave focus where it
    ''' is.
    ''' </summary>
    Private Sub RibbonFile_CurrentTabPageChanged(sender As Object, e As EventArgs) Handles RibbonFile.CurrentTabPageChanged
        If RibbonFile.CurrentTabPage Is RibbonTabPage1 Then

            listLocal.Focus()

        ElseIf RibbonFile.CurrentTabPage Is RibbonTabPage2 Then

            listServer.Focus()
        End If
    End Sub

    Private Sub SplitContainer3_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer3.SplitterMoved

        Dim x As Integer = e.SplitX

        ' When SplitX exceeds Panel2MinSize, the width beyond Panel1MinSize moves to
        ' SplitContainer1 and this splitter snaps back. With Panel1MinSize 100 and SplitX 160,
        ' SplitContainer1 grows by 60.
        If x <= SplitContainer3.Panel2MinSize Then Return

        Me.SplitContainer1.SplitterDistance += (x - SplitContainer3.Panel1MinSize)
        SplitContainer3.SplitterDistance = SplitContainer3.Panel1MinSize

    End Sub

    Private Sub SplitContainer3_Panel1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SplitContainer3.Panel1.SizeChanged
        ' Centres the action panel vertically within SplitContainer1.Panel1: a height of 400 and a
        ' panel of 100 give Top 150.
        Me.panelBtnsActionsXP.Top = CInt((Me.SplitContainer1.Panel1.Height - Me.panelBtnsActionsXP.Height) / 2)
    End Sub

    Private Sub listServer_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles listServer.ColumnClick
        Dim sortOrder As DirEntryComparer.DirEntrySortOrder
        ' Columns 0 to 3 map to name, size, type and date; any other column leaves sortOrder at
        ' the enum's default value.
        Select Case e.Column
            Case 0
                sortOrder = DirEntryComparer.DirEntrySortOrder.S_NAME
            Case 1
                sortOrder = DirEntryComparer.DirEntrySortOrder.S_SIZE
            Case 2
                sortOrder = DirEntryComparer.DirEntrySortOrder.S_TYPE
            Case 3
                sortOrder = DirEntryComparer.DirEntrySortOrder.S_DATE
        End Select
        ' Clicking the column already in use flips the direction; a new column keeps the current
        ' Reverse flag.
        If sortOrder <> remoteSorter.SortOrder Then
            remoteSorter.SortOrder = sortOrder
        Else
            remoteSorter.Reverse = Not remoteSorter.Reverse
        End If
        ' Assigning the sorter makes the ListView sort immediately; clearing it afterwards stops
        ' automatic re-sorting when items are added later.
        Me.listServer.ListViewItemSorter = Me.remoteSorter
        Me.listServer.ListViewItemSorter = Nothing
    End Sub

    Private Sub listLocal_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles listLocal.ColumnClick
        Dim sortOrder As DirEntryComparer.DirEntrySortOrder
        Select Case e.Column
            Case 0
                sortOrder = DirEntryComparer.DirEntrySortOrder.S_NAME
            Case 1
                sortOrder = DirEntryComparer.DirEntrySortOrder.S_SIZE
            Case 2
                sortOrder = DirEntryComparer.DirEntrySortOrder.S_TYPE
            Case 3
                sortOrder = DirEntryComparer.DirEntrySortOrder.S_DATE
        End Select
        ' Uses the same remoteSorter instance as listServer, so sort column and direction are
        ' shared between both lists.
        If sortOrder <> remoteSorter.SortOrder Then
            remoteSorter.SortOrder = sortOrder
        Else
            remoteSorter.Reverse = Not remoteSorter.Reverse
        End If
        Me.listLocal.ListViewItemSorter = Me.remoteSorter
        Me.listLocal.ListViewItemSorter = Nothing
    End Sub


    ''' <summary>
    ''' Async Sub lets the click handler await the upload without blocking the UI thread.
    ''' </summary>
    Private Async Sub boutonUploadSite_Click(ByVal sender As Object, ByVal e As EventArgs) Handles boutonUploadSite.Click
        Await UploadSite()
        Return
    End Sub

    Private Async Function UploadSite() As Task
        Globals.WriteInitLogMessage("    Instancing FormUploadSite", False)
        Dim fDlg As New FormUploadSite(Me)

        Globals.WriteInitLogMessage("    Checking sourcedir", False)
        If Me.currentProject IsNot Nothing Then
            ' "Web" is appended directly, so currentProject needs its own trailing separator for
            ' this to name a subfolder.
            fDlg.SetSourceDir(Me.currentProject & "Web")
        End If

        Globals.WriteInitLogMessage("    Checking date/time", False)
        fDlg.LoadPreviousDateTime()
        Globals.WriteInitLogMessage("    Showing dialog --- END of DEBUG messages", False)
        Try
            fDlg.ShowDialog()
            If fDlg.blnOkPressed Then
                Dim destdir As String = Globals.FixRemoteDir(fDlg.txtDestDir.Text)

                'Set current folder of remote file browser, to check and create if necessary all folders before the destdir
                If Me.multiXceed.SetCurrentFolder(destdir) Then
                    ' The path bar is updated only when SetCurrentFolder succeeds; on failure the
                    ' function exits without uploading.
                    Me.UpdateRemoteBar(destdir)
                Else
                    Exit Function
                End If

                'Set previous dateTime if needed
                Dim strDate As String = ""
                If fDlg.radByDateTime.Checked Then
                    ' strDate stays empty unless date/time mode is chosen, in which case it takes
                    ' the "yyyy-MM-dd HH:mm:ss" form with one space between date and time.
                    strDate = Format(fDlg.dtDate.Value, "yyyy-MM-dd") & " " & Format(fDlg.dtTime.Value, "HH:mm:ss")
                    Me.m_checkForStartPage = False
                Else
                    Me.m_checkForStartPage = True
                End If

                'Get directories from source dir, and files
                Dim Directories As String() = Directory.GetDirectories(fDlg.txtSourceDir.Text)
                Dim files As String() = Directory.GetFiles(fDlg.txtSourceDir.Text)
                '   Resize and add directories to files
                Dim startPos As Integer = files.Length
                ' Files come first, then the top-level subfolders: ReDim grows the array and
                ' CopyTo fills it from startPos. For example, 3 files and 2 folders give 5
                ' entries, with the folders at indexes 3 and 4.
                ReDim Preserve files(files.Length - 1 + Directories.Length)
                Directories.CopyTo(files, startPos)

                'Check which files are to be sent, newer only, or all files

                Dim files2send As Collection = CreateDirEntryCollectionFromFilenames(files)
                ' Mode 1 is the default and mode 2 means newer files only; RemoteUploadFiles
                ' receives the value unchanged.
                Dim ageFiltering As Integer = 1
                If fDlg.radNewerFiles.Checked Then
                    ageFiltering = 2
                End If

                'Send files to destdir and add strDate if needed
                Await RemoteUploadFiles(files2send, strDate, ageFiltering)

            End If

        Finally
            ' Runs on every way out, including cancel, the Exit Function after a failed folder
            ' change, and exceptions, so the dialog is always released.
            fDlg.Dispose()
        End Try
    End Function


End Class
