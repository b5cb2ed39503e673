' Progress dialog for a batch of FTP downloads, uploads or executions started from FormMain.
' Whenever the form becomes visible, RefreshList fills the list from FormMain's collection of
' entries, skipping directories and taking icons from a cache keyed by extension. VisibleChanged
' then adds one progress bar per row, named "Progressbar1", "Progressbar2" and so on, and copies
' each row's DirEntry into rowEntries in the same order. Outside callers move the bars by file
' name through updateProgressBar and resetProgressBar, and set TransferComplete to switch the
' dialog into its finished state. The form is hidden instead of closed, so one instance serves
' batch after batch, and `action` must be set before it is shown.
Imports System.IO
Imports LMFTPUtilWRP
Imports Microsoft.Win32

Public Class FormProgress
    Inherits DialogForm
    Private m_frmMain As FormMain

    ''' <summary>
    ''' The main form is kept so the dialog can start transfers, ask for an abort and read the list
    ''' of files, the local directory and the current remote folder.
    ''' </summary>
    Public Sub New(ByRef frmMain As FormMain)
        MyBase.New()
        m_frmMain = frmMain

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Dim i As Integer
        ' GetSetting reads VB's per-user registry store. The default "0" leaves the box unchecked,
        ' and any non-zero number checks it. A non-numeric stored value makes CInt throw inside
        ' the constructor. Setting Checked to True raises CheckedChanged, which writes the same
        ' "1" back.
        i = CInt(GetSetting("DALSATIX FTP Site Manager", "Config", "CloseWhenDone", "0"))
        chkCloseWhenDone.Checked = CBool(i)
    End Sub

    ''' <summary>
    ''' Read by butAbort_Click to choose between simply closing and asking FormMain to abort.
    ''' </summary>
    Private m_complete As Boolean = False
    Public Property TransferComplete As Boolean
        Get
            Return m_complete
        End Get
        Set
            m_complete = Value

            ' True switches the dialog to its finished look: green bold "complete" text, Close in
            ' place of Abort, zeroed speed and time labels, and full bars.
            If Value = True Then
                Me.lblFilename.ForeColor = Color.FromArgb(0, 100, 0)
                Me.lblFilename.Font = New Font(Control.DefaultFont, FontStyle.Bold)
                Me.lblFilename.Text = ResMan.GetString("TransferComplete")
                Me.butAbort.Visible = False
                Me.ButClose.Visible = True
                Me.lblCurrentSpeed.Text = "0 " + ResMan.GetString("KBS")
                Me.lblAllTime.Text = "0 " + ResMan.GetString("Hours") + "  0 " + ResMan.GetString("Minutes") + "  0 " + ResMan.GetString("Seconds")
                Me.lblCurrentTime.Text = "0 " + ResMan.GetString("Hours") + "  0 " + ResMan.GetString("Minutes") + "  0 " + ResMan.GetString("Seconds")
                Me.pbAll.Value = Me.pbAll.Maximum
                Me.pbCurrent.Value = Me.pbCurrent.Maximum
                m_complete = True
                ' tmp is never filled. It only makes the loop run once per list row, removing bars
                ' 1 to n. With 3 rows, tmp has indices 0 to 2 and i runs 1 to 3. With 0 rows, Dim
                ' tmp(-1) is empty and nothing runs.
                If Me.chkCloseWhenDone.Checked = True Then
                    Dim i As Integer
                    Dim j As System.Windows.Forms.ProgressBar
                    Dim tmp(listFileTransfer.Items.Count - 1) As System.Windows.Forms.ProgressBar
                    i = 1
                    For Each j In tmp
                        listFileTransfer.RemoveProgressBar("Progressbar" & i)
                        i += 1
                    Next
                    ' Hiding raises VisibleChanged, but that handler rebuilds only when the form
                    ' becomes visible.
                    Me.Hide()
                End If
            Else
                ' False restores the colours and buttons only. Label text, times and bar values
                ' stay until the next rebuild.
                Me.lblFilename.ForeColor = Color.FromArgb(0, 0, 0)
                Me.lblFilename.Font = Control.DefaultFont
                Me.butAbort.Visible = True
                Me.ButClose.Visible = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Also reached from FormClosing. During a transfer the dialog hides only if
    ''' FormMain.AbortFtpOperation returns True. A refused abort leaves the dialog and its bars on
    ''' screen.
    ''' </summary>
    Private Sub butAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAbort.Click
        If m_complete = True Then
            Me.Hide()
            listFileTransfer.removeAllBars()
        Else
            If m_frmMain.AbortFtpOperation(True) = True Then
                Me.Hide()
                listFileTransfer.removeAllBars()
            End If
        End If
    End Sub

    Private Sub FormProgress_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' A user close is cancelled so the reused instance is not disposed, and is routed through
        ' the abort path instead. Other close reasons, such as application shutdown, go ahead.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            If Me.Visible = True Then
                Me.butAbort_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub ButClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButClose.Click
        Me.Hide()
        listFileTransfer.removeAllBars()
    End Sub

    Private Sub chkCloseWhenDone_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCloseWhenDone.CheckedChanged
        ' Stores "1" or "0", the form that the constructor's CInt/CBool read back.
        If chkCloseWhenDone.Checked = True Then
            SaveSetting("DALSATIX FTP Site Manager", "Config", "CloseWhenDone", CStr(1))
        Else
            SaveSetting("DALSATIX FTP Site Manager", "Config", "CloseWhenDone", CStr(0))
        End If
    End Sub

    Private Sub lblFilename_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFilename.TextChanged
        ' The file name is painted onto GroupBox1, not by the label itself, so each text change
        ' must force a repaint.
        GroupBox1.Refresh()
    End Sub

    Private Sub GroupBox1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GroupBox1.Paint
        Dim stringformat As System.Drawing.StringFormat

        ' NoWrap with EllipsisPath keeps long names on one line inside the label's rectangle,
        ' cutting the middle of the path.
        stringformat = New StringFormat(StringFormatFlags.NoWrap)
        stringformat.Trimming = StringTrimming.EllipsisPath

        Using brush As New SolidBrush(lblFilename.ForeColor)
            ' Only the name part returned by ExtractFilename is drawn. A label text with no
            ' backslash, such as the completion message, is drawn only if a file of that exact
            ' name exists in the current directory.
            e.Graphics.DrawString(ExtractFilename(lblFilename.Text), lblFilename.Font, brush, New RectangleF(lblFilename.Left, lblFilename.Top, lblFilename.Width, lblFilename.Height), stringformat)
        End Using
        stringformat.Dispose()


    End Sub

    ''' <summary>
    ''' Returns the part after the last backslash, but only for an existing file. For example,
    ''' "C:\data\a.txt" gives "a.txt" if the file exists. A path ending in "\" (after trimming), or
    ''' a missing file, gives String.Empty. A bare name is checked against the current directory.
    ''' </summary>
    Public Function ExtractFilename(ByVal filepath As String) As String
        Dim mpos As Integer
        If filepath.Trim.EndsWith("\") = True Then
            Return String.Empty
        Else
            mpos = filepath.LastIndexOf("\"c)

            If mpos = -1 Then
                If System.IO.File.Exists(System.Environment.CurrentDirectory + System.IO.Path.DirectorySeparatorChar + filepath) = True Then
                    Return filepath
                Else
                    Return String.Empty
                End If
            Else
                If System.IO.File.Exists(filepath) = True Then
                    Return filepath.Substring(mpos + 1)
                Else
                    Return String.Empty
                End If
            End If
        End If
    End Function

    Public Delegate Sub RefreshProgressBarValueDelegate(ByVal ProgressBarObject As ProgressBar)
    ''' <summary>
    ''' Safe to call from a transfer thread. InvokeRequired sends the call back through Invoke onto
    ''' the UI thread, and Invoke blocks until Refresh has run there.
    ''' </summary>
    Public Sub RefreshProgressBarValue(ByVal ProgressBarObject As ProgressBar)
        If ProgressBarObject.InvokeRequired() Then
            Dim d As New RefreshProgressBarValueDelegate(AddressOf RefreshProgressBarValue)
            ProgressBarObject.Invoke(d, New Object() {ProgressBarObject})
        Else
            ProgressBarObject.Refresh()
        End If
    End Sub

    Public Delegate Function getlistfileTransferItemsDelegate() As ListView.ListViewItemCollection
    ''' <summary>
    ''' The same Invoke pattern as above, so worker threads read the rows from the UI thread.
    ''' </summary>
    Public Function getlistFileTransferItems() As ListView.ListViewItemCollection
        If listFileTransfer.InvokeRequired() Then
            Dim d As New getlistfileTransferItemsDelegate(AddressOf getlistFileTransferItems)
            Return CType(listFileTransfer.Invoke(d), ListView.ListViewItemCollection)
        Else
            Return listFileTransfer.Items
        End If
    End Function

    ''' <summary>
    ''' Holds the DirEntry of each list row in row order, so rowEntries(k - 1) belongs to the bar named
    ''' "Progressbar" &amp; k. ReDim rowEntries(n) gives n + 1 slots, and the last one stays empty.
    ''' </summary>
    Private rowEntries() As DirEntry
    ''' <summary>
    ''' Neither relativeLocalPath nor pathProject is read or written by the code in this class.
    ''' </summary>
    Private relativeLocalPath As String
    Private pathProject As String = ""

    ''' <summary>
    ''' rowEntries is filled only in VisibleChanged, so this must not be called before the form has
    ''' first been shown. The match is against de.filename, the name relative to the transfer, not
    ''' the full local path.
    ''' </summary>
    Public Sub updateProgressBar(ByVal percent As Short, ByVal filename As String)
        Dim n2 As Integer
        ' rowEntries.Count - 1 equals the row count. For 3 rows, rowEntries has 4 slots and n2 runs 1 to 3,
        ' reading indices 0 to 2. Every row with a matching name is updated, so duplicate names
        ' all move together.
        For n2 = 1 To rowEntries.Count - 1
            If rowEntries(n2 - 1).filename = filename Then
                listFileTransfer.UpdateProgressBar("Progressbar" & n2, percent)
            End If
        Next
    End Sub

    Public Sub resetProgressBar(ByVal percent As Integer)
        Dim n2 As Integer
        ' Every row gets the same percent, because the Select has only Case Else. Each bar is then
        ' repainted through RefreshProgressBarValue, which marshals to the UI thread when needed.
        For n2 = 1 To rowEntries.Count - 1
            Select Case rowEntries(n2 - 1).dType
                Case Else
                    listFileTransfer.UpdateProgressBar("Progressbar" & n2, percent)
                    RefreshProgressBarValue(listFileTransfer.getPB("Progressbar" & n2))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' It runs on every Hide as well. It rebuilds
    ''' only when the form becomes visible. RefreshList clears rows and bars first, then one bar is
    ''' added per row, then rowEntries is filled in the same order.
    ''' </summary>
    Private Sub FormProgress_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Bar k sits at row k - 1 and column 4. For file rows, column 4 is the blank subitem
        ' RefreshList adds after the size.
        If Me.Visible = True Then
            Dim i, m As Integer
            RefreshList()
            ' Add a new progress bar
            For m = 1 To listFileTransfer.Items.Count
                listFileTransfer.AddProgressBar("Progressbar" & m, m - 1, 4)
            Next
            ' n is set only here, to the row count of the current batch.
            n = listFileTransfer.Items.Count
            ReDim rowEntries(n)
            i = 0
            For Each item As System.Windows.Forms.ListViewItem In listFileTransfer.Items
                ' Rows come straight from RefreshList with the sorter cleared, so index i matches
                ' bar i + 1.
                rowEntries(i) = CType(item.Tag, DirEntry)
                i += 1
            Next
        End If
    End Sub


    ''' <summary>
    ''' The values 0 to 4 are image-list indices. They hold only because InitBitmaps adds its five
    ''' icon pairs in this order before any file icon.
    ''' </summary>
    Private Enum IMAGE_INDEXES
        IMG_DESKTOP
        IMG_MY_DOCUMENTS
        IMG_MY_COMPUTER
        IMG_FOLDER
        IMG_CONNECTION
    End Enum

    ''' <summary>
    ''' Wrapper used to get small and large bitmaps and display names for paths, names and fixed
    ''' shell items.
    ''' </summary>
    Private m_iconExtractor As New LMFTPUtilWRP.CLMSystem

    ''' <summary>
    ''' Maps a cache key to an image index. The key is the upper-case extension, "&lt;NONE&gt;", or
    ''' the full name for .EXE, .LNK and drives, since those may each have their own icon.
    ''' </summary>
    Private colExtensions As New Collection

    ''' <summary>
    ''' Both lists always grow together, so one index picks the same icon in 16x16 and 32x32.
    ''' </summary>
    Private imgIconsSmall As New ImageList
    Private imgIconsLarge As New ImageList

    ''' <summary>
    ''' Two HKEY_CLASSES_ROOT lookups: the ".ext" key's default value names a class key, and that
    ''' key's default value is the description. For "report.TXT", parts is {"report", "TXT"} and the
    ''' key is ".txt". A name with no dot returns the "File" text.
    ''' </summary>
    Private Function GetFileType(ByVal filename As String) As String
        Dim strKey As String
        Dim ext As RegistryKey
        Dim strTemp As String
        Dim parts() As String

        ' Split apart the path looking for the extension
        parts = filename.Split(Convert.ToChar("."))

        If UBound(parts) = 0 Then
            Return ResMan.GetString("File")
        End If

        strKey = "." & LCase(parts(UBound(parts)))
        ext = Registry.ClassesRoot.OpenSubKey(strKey, False)
        If ext Is Nothing Then
            Return ResMan.GetString("UnknownExtension").Replace("ZZZ", UCase(Mid(strKey, 2)))
        Else
            ' Find out the file type
            strTemp = CStr(ext.GetValue(Nothing))
            ext.Close()
            ' A VB String compared with Nothing is also equal to "", so a missing or empty default
            ' value both take this branch.
            If strTemp = Nothing Then
                Return ResMan.GetString("UnknownExtension").Replace("ZZZ", UCase(Mid(strKey, 2)))
            End If

            ext = Registry.ClassesRoot.OpenSubKey(strTemp, False)
            If ext Is Nothing Then
                Return Nothing
            End If
            strTemp = CStr(ext.GetValue(Nothing))
            ext.Close()
            Return strTemp
        End If
    End Function

    ''' <summary>
    ''' Returns an image index and, for local entries, fills displayName through ByRef. Remote
    ''' entries pass only the bare file name to the icon lookup, and local ones pass the full path.
    ''' </summary>
    Private Function GetLocalBitmap(ByVal de As DirEntry, ByRef displayName As String, ByVal remote As Boolean) As Integer
        Dim strName As String
        If remote Then
            strName = de.filename
        Else
            strName = de.fullpath
        End If

        If de.dType = DirEntryType.DET_DESKTOP Then
            If remote = False Then displayName = de.filename
            Return IMAGE_INDEXES.IMG_DESKTOP
        End If

        If de.dType = DirEntryType.DET_MY_DOCUMENTS Then
            If remote = False Then displayName = de.filename
            Return IMAGE_INDEXES.IMG_MY_DOCUMENTS
        End If

        If de.dType = DirEntryType.DET_MY_COMPUTER Then
            If remote = False Then displayName = de.filename
            Return IMAGE_INDEXES.IMG_MY_COMPUTER
        End If

        If de.dType = DirEntryType.DET_DIRECTORY Then
            If remote = False Then displayName = de.filename
            Return IMAGE_INDEXES.IMG_FOLDER
        End If

        ' It is a file
        Dim extInfo As New FileInfo(strName)
        Dim ext As String

        ' FileInfo.Extension includes the dot and is "" when there is none.
        Select Case extInfo.Extension.ToUpper()
            Case ""
                ext = "<NONE>"
            Case ".EXE"
                ext = strName
            Case ".LNK"
                ext = strName
            Case Else
                ext = extInfo.Extension.ToUpper()
        End Select

        ' If it's a drive override the extension setting
        If de.dType = DirEntryType.DET_DRIVE Then
            ext = strName
        End If

        Dim index As Integer
        index = -1
        ' Collection.Item throws on a missing key; index then stays -1, meaning not cached.
        Try
            index = CInt(colExtensions.Item(ext))
        Catch
        End Try
        If index <> -1 Then
            ' On a cache hit the icon is reused, but a local entry still needs its own display
            ' name.
            If remote = False Then
                m_iconExtractor.GetDisplayNameFromFilename(strName, displayName)
            End If
            Return index
        Else
            ' Add the icon
            Dim iconHandle As Long
            If remote = True Then
                m_iconExtractor.GetIconFromName(strName, 0, iconHandle)
            Else
                m_iconExtractor.GetIconFromFilename(strName, 0, iconHandle, displayName)
            End If
            ' FromHbitmap gives a managed Bitmap, so the native handle is freed right after each
            ' Add.
            imgIconsSmall.Images.Add(System.Drawing.Bitmap.FromHbitmap(New System.IntPtr(iconHandle)))
            m_iconExtractor.DeleteBitmap(iconHandle)

            ' Get the large bitmap
            If remote = True Then
                m_iconExtractor.GetIconFromName(strName, -1, iconHandle)
            Else
                m_iconExtractor.GetIconFromFilename(strName, -1, iconHandle, displayName)
            End If
            imgIconsLarge.Images.Add(System.Drawing.Bitmap.FromHbitmap(New System.IntPtr(iconHandle)))
            m_iconExtractor.DeleteBitmap(iconHandle)

            ' After InitBitmaps's five icons, the first new extension, for example ".TXT", is
            ' stored and returned as index 5.
            colExtensions.Add(imgIconsSmall.Images.Count - 1, ext)
            Return imgIconsSmall.Images.Count - 1
        End If
    End Function

    Public Sub RefreshList()
        Dim i As Integer
        Dim newItem As System.Windows.Forms.ListViewItem
        Dim de As DirEntry
        ' Rows and bars are cleared together, so bar names restart at "Progressbar1" for each
        ' batch.
        listFileTransfer.Items.Clear()
        listFileTransfer.removeAllBars()

        If (imgIconsSmall.Images.Count = 0) Then
            InitBitmaps()
        End If

        Dim colFiles As Collection = m_frmMain.GetColFilesToTransfer()

        ' The collection is 1-based. Directory entries get no row, so row numbers can differ from
        ' positions in colFiles.
        For i = 1 To colFiles.Count
            de = CType(colFiles.Item(i), DirEntry)

            If de.dType <> DirEntryType.DET_DIRECTORY Then
                Dim displayName As String = ""
                Dim imageIndex As Integer

                If action = Actions.Upload Then
                    imageIndex = GetLocalBitmap(de, displayName, False)
                Else
                    imageIndex = GetLocalBitmap(de, displayName, True)
                End If

                ' Row text is the part after the last backslash, or the whole name if there is
                ' none.
                newItem = New System.Windows.Forms.ListViewItem(de.filename.Substring(de.filename.LastIndexOf("\") + 1), imageIndex)

                ' If it is a download
                If action <> Actions.Upload Then
                    Dim currentDirectory As String = m_frmMain.multiXceed.GetCurrentFolder()

                    ' Avoids a double slash at the root. Folder "/pub" with "sub\a.txt" gives
                    ' "/pub/sub/a.txt", and "/" gives "/sub/a.txt".
                    If currentDirectory <> "/" Then
                        currentDirectory = currentDirectory + "/"
                    End If
                    newItem.SubItems.Add(currentDirectory + de.filename.Replace("\", "/"))
                    newItem.SubItems.Add(m_frmMain.GetLocalDirectory & de.filename)
                Else
                    newItem.SubItems.Add(de.fullpath)

                    Dim currentDirectory As String = m_frmMain.multiXceed.GetCurrentFolder()

                    If currentDirectory <> "/" Then
                        currentDirectory = currentDirectory + "/"
                    End If
                    newItem.SubItems.Add(currentDirectory + de.filename.Replace("\", "/"))
                End If

                If de.dType = DirEntryType.DET_DIRECTORY Then
                    newItem.SubItems.Add("")
                ElseIf de.dType = DirEntryType.DET_FILE Then
                    ' Rounds to whole KB. lSize 1536 gives 1.5 + 0.5 = 2 KB. lSize 0 gives
                    ' CLng(0.5), which is 0 under VB's round-half-to-even.
                    newItem.SubItems.Add(FormatBigNum(CLng(de.lSize / 1024 + 0.5)) & " " & ResMan.GetString("KB"))
                End If
                newItem.SubItems.Add("")
                ' The Tag is read back into rowEntries to link rows to bars.
                newItem.Tag = de
                listFileTransfer.Items.Add(newItem)
            End If

        Next

        ' Rows must keep their insertion order, because bars and rowEntries are matched to rows by
        ' position.
        listFileTransfer.ListViewItemSorter = Nothing
    End Sub

    ''' <summary>
    ''' Receives the display names of the first three fixed icons.
    ''' </summary>
    Private permanentDisplayNames(2) As String
    Public Sub InitBitmaps()
        Dim displayname As String = ""
        Dim iconHandle As Long
        ' Guard so the fixed icons are added only once and stay at indices 0 to 4.
        If imgIconsSmall.Images.Count > 0 Then Exit Sub

        ' White is treated as transparent in both lists.
        imgIconsSmall.ColorDepth = ColorDepth.Depth32Bit
        imgIconsSmall.ImageSize = New Size(16, 16)
        imgIconsSmall.TransparentColor = Color.FromArgb(255, 255, 255)

        imgIconsLarge.ColorDepth = ColorDepth.Depth32Bit
        imgIconsLarge.ImageSize = New Size(32, 32)
        imgIconsLarge.TransparentColor = Color.FromArgb(255, 255, 255)

        ' The first pair lands at index 0 in both lists, the position GetLocalBitmap returns as
        ' IMG_DESKTOP. The next two pairs fill indices 1 and 2 the same way.
        m_iconExtractor.GetIconFromCLSID(0, 0, iconHandle, permanentDisplayNames(0))
        imgIconsSmall.Images.Add(System.Drawing.Bitmap.FromHbitmap(New System.IntPtr(iconHandle)))
        m_iconExtractor.DeleteBitmap(iconHandle)
        ' Get the large bitmap
        m_iconExtractor.GetIconFromCLSID(0, -1, iconHandle, permanentDisplayNames(0))
        imgIconsLarge.Images.Add(System.Drawing.Bitmap.FromHbitmap(New System.IntPtr(iconHandle)))
        m_iconExtractor.DeleteBitmap(iconHandle)


        m_iconExtractor.GetIconFromCLSID(5, 0, iconHandle, permanentDisplayNames(1))
        imgIconsSmall.Images.Add(System.Drawing.Bitmap.FromHbitmap(New System.IntPtr(iconHandle)))
        m_iconExtractor.DeleteBitmap(iconHandle)

        ' Get the large bitmap
        m_iconExtractor.GetIconFromCLSID(5, -1, iconHandle, permanentDisplayNames(1))
        imgIconsLarge.Images.Add(System.Drawing.Bitmap.FromHbitmap(New System.IntPtr(iconHandle)))
        m_iconExtractor.DeleteBitmap(iconHandle)

        m_iconExtractor.GetIconFromCLSID(17, 0, iconHandle, permanentDisplayNames(2))
        imgIconsSmall.Images.Add(System.Drawing.Bitmap.FromHbitmap(New System.IntPtr(iconHandle)))
        m_iconExtractor.DeleteBitmap(iconHandle)

        ' Get the large bitmap
        m_iconExtractor.GetIconFromCLSID(17, -1, iconHandle, permanentDisplayNames(2))
        imgIconsLarge.Images.Add(System.Drawing.Bitmap.FromHbitmap(New System.IntPtr(iconHandle)))
        m_iconExtractor.DeleteBitmap(iconHandle)

        ' This fourth pair lands at IMG_FOLDER: the icon of the program's own folder, which
        ' exists on every system (Program Files has no path under Mono).
        m_iconExtractor.GetIconFromFilename(Application.StartupPath, 0, iconHandle, displayname)
        imgIconsSmall.Images.Add(System.Drawing.Bitmap.FromHbitmap(New System.IntPtr(iconHandle)))
        m_iconExtractor.DeleteBitmap(iconHandle)

        ' Get the large bitmap
        m_iconExtractor.GetIconFromFilename(Application.StartupPath, -1, iconHandle, displayname)
        imgIconsLarge.Images.Add(System.Drawing.Bitmap.FromHbitmap(New System.IntPtr(iconHandle)))
        m_iconExtractor.DeleteBitmap(iconHandle)

        ' The fifth pair fills index 4 (IMG_CONNECTION). Its display name goes into the local
        ' variable and is not kept.
        m_iconExtractor.GetIconFromCLSID(18, 0, iconHandle, displayname)
        imgIconsSmall.Images.Add(System.Drawing.Bitmap.FromHbitmap(New System.IntPtr(iconHandle)))
        m_iconExtractor.DeleteBitmap(iconHandle)

        ' Get the large bitmap
        m_iconExtractor.GetIconFromCLSID(18, -1, iconHandle, displayname)
        imgIconsLarge.Images.Add(System.Drawing.Bitmap.FromHbitmap(New System.IntPtr(iconHandle)))
        m_iconExtractor.DeleteBitmap(iconHandle)

        ' Attached only after all five fixed icons exist, so indices from GetLocalBitmap are valid
        ' in the list.
        listFileTransfer.SmallImageList = imgIconsSmall
        listFileTransfer.LargeImageList = imgIconsLarge
    End Sub

    Public Enum Actions
        Download
        Upload
        Execute
    End Enum

    ''' <summary>
    ''' Set by the caller before showing the form. RefreshList reads it for column layout and icon
    ''' source, and Shown reads it to choose which transfer to start.
    ''' </summary>
    Public action As Actions
    Private n As Integer
    ''' <summary>
    ''' Shown is raised each time the dialog is shown for a batch, and starts that batch. Any action
    ''' other than Download or Upload runs StartExecute.
    ''' </summary>
    Private Async Sub FormProgress_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Each Await that does not complete at once returns control to the message loop, so the
        ' bars and the Abort button keep responding while FormMain runs the batch.
        If action = Actions.Download Then
            Await m_frmMain.StartDownload()
        ElseIf action = Actions.Upload Then
            Await m_frmMain.StartUpload()
        Else
            Await m_frmMain.StartExecute()
        End If
    End Sub
End Class
