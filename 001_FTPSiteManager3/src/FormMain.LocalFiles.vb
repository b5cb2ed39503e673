' Builds the main window and fills its local-file pane. The constructor reads the UI language from
' an INI file beside the executable, applies it as the thread culture, creates the helper dialogs
' and resource manager, then loads settings and fills both panes. RefreshLocalFiles rebuilds the
' local list from LmSystemCombo1's current directory and handles the "<DESKTOP>" and
' "<MY.COMPUTER>" pseudo-paths; GetLocalFiles collects DirEntry records, and GetFileType names
' each file's type from the registry. The in-progress properties tie operation state to modal
' progress dialogs and to CheckControlContext, and AbortFtpOperation flags the batch and aborts
' multiXceed off the UI thread.
Imports Elegant.Ui
Imports System.Globalization
Imports System.Threading
Imports System.IO
Imports System.Runtime.InteropServices
Imports Xceed.FileSystem
Imports System.Runtime.CompilerServices
Imports Xceed.Ftp

Partial Public Class FormMain
    Inherits Form

    Public Sub New()
        ' Set first, before InitializeComponent creates the ribbon controls.
        RibbonLicenser.LicenseKey = "XXXX-XXXX-XXXX-XXXX-XXXX-XXXX-XXXX-XXXX"

        Dim s As String
        Dim fd As Integer
        Try
            fd = FreeFile()
            FileOpen(fd, Application.StartupPath & "\FTPSiteManager3.INI", OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
            s = ""
            ' Input reads delimited fields in order. Only the second field is kept, and Mid$ drops
            ' its first five characters, so m_lang is that field from its sixth character on. If
            ' the file is missing or too short, the empty Catch leaves m_lang unchanged.
            Input(fd, s)
            Input(fd, s)
            m_lang = Mid$(s, 6)
        Catch
        Finally
            ' Closed whether the read worked or not. FreeFile gives 1 or more: FileClose(0) would
            ' close every open file.
            If fd > 0 Then FileClose(fd)
        End Try

        ' This is outside the Try, so a name that CultureInfo does not recognise makes the
        ' constructor throw.
        m_cultureInfo = New CultureInfo(m_lang)
        ' Both cultures are set before any dialog or resource string is created, so later
        ' ResMan.GetString calls pick the chosen language.
        Thread.CurrentThread.CurrentCulture = m_cultureInfo
        Thread.CurrentThread.CurrentUICulture = m_cultureInfo

        m_frmTextPopup = New FormTextPopup(Me)
        m_frmProgress = New FormProgress(Me)
        m_frmDeleteProgress = New FormDeleteProgress(Me)
        m_frmFileAlreadyExists = New FormFileAlreadyExists(Me)
        m_frmFileAlreadyExists.StartPosition = FormStartPosition.CenterParent
        m_frmLog = New FormTransferLog(Me)
        ResMan = New System.Resources.ResourceManager("FTPSiteManager3.strings", Me.GetType().Assembly)
        'Ce constructeur d'appel est requis par le concepteur.
        InitializeComponent()

        g_ftpConfig = New FtpConfig
        g_ftpConfig.Load()
        Form1_Load()
        Me.RibbonFile.CurrentTabPage = RibbonTabConnection
        Me.UpdateListViewRecent()
        LmSystemCombo1.CurrentDir = My.Computer.FileSystem.SpecialDirectories.MyDocuments
    End Sub

    Private m_iconExtractor As New LMFTPUtilWRP.CLMSystem
    ''' <summary>
    ''' Field initializers run in declaration order, so m_iconExtractor already holds its object
    ''' when m_help is initialized from it.
    ''' </summary>
    Private m_help As LMFTPUtilWRP.CLMSystem = m_iconExtractor

    Public Property TransferInProgress() As Boolean
        Get
            ' m_transferStart is nonzero only between setting this property to True and setting it
            ' to False.
            If m_transferStart > 0 Then
                TransferInProgress = True
            Else
                TransferInProgress = False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ' ShowDialog throws on a form that is already visible, so the dialog is hidden
                ' first.
                m_frmProgress.Hide()
                m_transferStart = GetTickCount()
                ' The last-update time starts at the transfer start, so the first progress
                ' interval is measured from the start.
                m_lastUpdate = m_transferStart
                m_frmProgress.lblFilename.Text = ResMan.GetString("NA")
                m_frmProgress.lblAllBytes.Text = ResMan.GetString("NA")
                m_frmProgress.lblAllFiles.Text = ResMan.GetString("NA")
                m_frmProgress.lblAllTime.Text = ResMan.GetString("NA")
                m_frmProgress.lblCurrentBytes.Text = ResMan.GetString("NA")
                m_frmProgress.lblCurrentTime.Text = ResMan.GetString("NA")
                m_frmProgress.pbCurrent.Value = 0
                m_frmProgress.pbAll.Value = 0
                m_totalTransfered = 0
                m_frmProgress.TransferComplete = False
                ' Blocks this setter until the dialog closes.
                m_frmProgress.ShowDialog()
            Else
                m_transferStart = 0
                ' Only marks the dialog complete; closing it is left to the dialog.
                m_frmProgress.TransferComplete = True
            End If
        End Set
    End Property

    Private Property DeleteInProgress() As Boolean
        Get
            ' Reflects dialog visibility, not a stored flag, so it stays True after the setter's
            ' False until the dialog hides itself.
            Return m_frmDeleteProgress.Visible
        End Get
        Set(ByVal value As Boolean)
            If value Then
                m_frmDeleteProgress.lblFile.Text = ResMan.GetString("NA")
                m_frmDeleteProgress.DeleteComplete = False
                m_frmDeleteProgress.ShowDialog()
            Else
                m_frmDeleteProgress.DeleteComplete = True
            End If
        End Set
    End Property

    Private Property FtpOperationInProgress() As Boolean
        Get
            ' The getter and setter are independent. The getter asks multiXceed, while the setter
            ' keeps a nesting count.
            Return multiXceed IsNot Nothing AndAlso multiXceed.IsBusy
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ' A nesting counter: True, True, False gives counts 1, 2, 1, and
                ' CheckControlContext runs only on the 0→1 and 1→0 transitions. A False at zero
                ' throws instead of going negative.
                g_ftpOperationInProgress += 1
                If g_ftpOperationInProgress = 1 Then
                    CheckControlContext()
                End If
            Else
                If g_ftpOperationInProgress = 0 Then
                    Throw New Exception("Abort requested but no operation is in progress")
                End If
                g_ftpOperationInProgress -= 1
                If g_ftpOperationInProgress = 0 Then
                    CheckControlContext()
                End If
            End If
        End Set
    End Property

    Private Sub Form1_Load()
        ' Ribbon commands and the XP buttons share the same handlers, so both paths behave alike.
        AddHandler ApplicationCommands.Disconnect.Executed, AddressOf contextualBoutonDisconnectServer_Click
        AddHandler ApplicationCommands.Upload.Executed, AddressOf contextualBoutonUploadLocal_Click
        AddHandler ApplicationCommands.Download.Executed, AddressOf downloadServer_click
        AddHandler butUploadXP.Click, AddressOf contextualBoutonUploadLocal_Click
        AddHandler butDownloadXP.Click, AddressOf downloadServer_click
        Call LoadConnections()
        Dim i As Integer
        For i = 0 To 25
            ' Index 0 gives "A:\" (Chr 65), and index 25 gives "Z:\".
            DriveDirectory(i) = Chr(i + 65) & ":\"
        Next
        Call SwitchToRootRemote()
        Call RefreshRemoteFiles()
        Call RefreshLocalFiles()
        Call CheckControlContext()
        ' The panes are refreshed again after both view styles are set to index 2.
        localViewStyle.SelectedIndex = 2
        serverViewStyle.SelectedIndex = 2
        Call RefreshLocalFiles()
        Call RefreshRemoteFiles()
        Call CheckControlContext()
    End Sub

    Private Sub RefreshLocalFiles()
        Dim Files As Microsoft.VisualBasic.Collection
        Dim DirFile As DirEntry
        Dim ListItem As ListViewItem
        Dim i As Integer
        Dim szLocalFile As String
        Dim di As DirectoryInfo

        ' Any filter text is cleared because the list is rebuilt from scratch.
        searchText.Text = ""

        ' The image lists are filled lazily on the first refresh.
        If imgIconsSmall.Images.Count = 0 Then
            InitBitmaps()
        End If

        ' A leading "<" marks a pseudo-path. "<DESKTOP>" continues below, where GetLocalFiles
        ' expands it. Any unrecognised pseudo-path leaves the list as it was.
        If Mid(LmSystemCombo1.CurrentDir, 1, 1) = "<" Then
            Select Case LmSystemCombo1.CurrentDir
                Case "<DESKTOP>"
                    'fall through to non special folder
                Case "<MY.COMPUTER>"
                    listLocal.Items.Clear()
                    Dim drives() As String = Directory.GetLogicalDrives

                    For Each drive In drives
                        Dim name As String = ""
                        Dim f As New DirEntry
                        Dim iIconIndex As Integer
                        f.dType = DirEntryType.DET_DRIVE
                        f.filename = name
                        f.fullpath = drive
                        f.lSize = 0
                        f.sDate = ""
                        ' The item text is whatever name holds after GetLocalBitmap returns, since
                        ' name starts empty.
                        iIconIndex = GetLocalBitmap(f, name, False)

                        ListItem = listLocal.Items.Add(name)
                        ListItem.ImageIndex = iIconIndex
                        ListItem.Tag = f
                        ListItem.SubItems.Add("")

                        i += 1
                    Next
                    CheckControlContext()
                    Exit Sub
                Case Else
                    CheckControlContext()
                    Exit Sub
            End Select
        End If

        'Get the local files
        Files = New Microsoft.VisualBasic.Collection
        ' GetLocalFiles replaces Files through ByRef because append is False.
        GetLocalFiles(Files, GetLocalDirectory)

        'Remove old files from display
        listLocal.Items.Clear()

        'Add Special directories if on desktop
        If GetLocalDirectory() = "<DESKTOP>" Then
            'Add my docs
            ListItem = listLocal.Items.Add(permanentDisplayNames(1))
            ListItem.ImageIndex = IMAGE_INDEXES.IMG_MY_DOCUMENTS 'system folder
            DirFile = New DirEntry
            DirFile.dType = DirEntryType.DET_MY_DOCUMENTS
            DirFile.filename = permanentDisplayNames(1)
            ' A trailing "\" matches the form GetLocalFiles gives directory paths.
            DirFile.fullpath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) + "\"
            DirFile.lSize = 0
            di = New DirectoryInfo(DirFile.fullpath)
            ' Every date uses this fixed format, so the strings sort chronologically as text.
            DirFile.sDate = Format(di.CreationTime, "yyyy-MM-dd HH:mm:ss")
            di = Nothing

            ListItem.Tag = DirFile
            ListItem.SubItems.Add("")
            ListItem.SubItems.Add(ResMan.GetString("SystemFolder"))

            'add my computer
            ListItem = listLocal.Items.Add(permanentDisplayNames(2))
            ListItem.ImageIndex = IMAGE_INDEXES.IMG_MY_COMPUTER 'computer
            DirFile = New DirEntry
            DirFile.dType = DirEntryType.DET_MY_COMPUTER
            DirFile.filename = permanentDisplayNames(2)
            DirFile.fullpath = ""
            DirFile.lSize = 0
            DirFile.sDate = ""
            ListItem.Tag = DirFile
            ListItem.SubItems.Add("")
            ListItem.SubItems.Add(ResMan.GetString("SystemFolder"))
        End If

        Dim str As String
        ' Collection indexes start at 1.
        For i = 1 To Files.Count
            DirFile = Files.Item(i)
            str = ""
            Dim iIconIndex As Integer
            iIconIndex = GetLocalBitmap(DirFile, str, False)
            ListItem = New ListViewItem(DirFile.filename, iIconIndex)

            'Add data items Name, Size, Type, Modified
            If DirFile.dType = DirEntryType.DET_DIRECTORY Then
                ListItem.SubItems.Add("")
            ElseIf DirFile.dType = DirEntryType.DET_FILE Then
                ' Adding 0.5 before CLng rounds up most partial kilobytes: 100 bytes gives 0.598,
                ' shown as 1 KB, and 1536 bytes gives 2.0, shown as 2 KB. A 0-byte file gives 0.5,
                ' which CLng's banker's rounding turns into 0.
                ListItem.SubItems.Add(FormatBigNum(CLng(DirFile.lSize / 1024 + 0.5)) & " " & ResMan.GetString("KB"))
            End If
            If DirFile.dType = DirEntryType.DET_FILE Then
                ListItem.SubItems.Add(GetFileType(DirFile.filename))
            Else
                ListItem.SubItems.Add(ResMan.GetString("FileFolder"))
            End If
            ListItem.SubItems.Add(DirFile.sDate)
            ListItem.Tag = DirFile
            listLocal.Items.Add(ListItem)
        Next
        ' Assigning a sorter sorts the items once, including the desktop entries. Clearing it
        ' again keeps that order and stops later inserts from being re-sorted, so ".." stays at
        ' index 0.
        listLocal.ListViewItemSorter = localSorter
        listLocal.ListViewItemSorter = Nothing

        'Display special '..' entry if not at the root dir 
        Try
            di = New DirectoryInfo(LmSystemCombo1.CurrentDir)
            ' ".." appears only for an existing directory whose parent exists. Any exception, such
            ' as one from a pseudo-path, is swallowed and the entry is left out. This item has no
            ' Tag.
            If di.Exists AndAlso Not di.Parent Is Nothing AndAlso di.Parent.Exists Then
                ListItem = listLocal.Items.Insert(0, "..")
                ListItem.ImageIndex = IMAGE_INDEXES.IMG_FOLDER
            End If
        Catch
        End Try

        Call CheckControlContext()
    End Sub

    Public Function AbortFtpOperation(ByVal confirm As Boolean) As Boolean
        If confirm Then
            ' Returns False only when the user declines the confirmation.
            If (MsgBox(ResMan.GetString("AbortConfirm"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") <> MsgBoxResult.Yes) Then
                AbortFtpOperation = False
                Return False
            End If
        End If

        ' The batch flag is set before the abort, so a batch loop that checks it stops instead of
        ' starting the next file.
        m_abortBatch = True
        ' Abort runs on a pool thread so the UI thread does not wait for it. The function returns
        ' True without waiting for the abort to finish.
        Task.Run(Sub() multiXceed.Abort())
        AbortFtpOperation = True
    End Function

    Private Sub GetLocalFiles(ByRef colFiles As Microsoft.VisualBasic.Collection, ByVal path As String, Optional ByVal append As Boolean = False)
        Dim FileName As String
        Dim DirFile As DirEntry
        Dim di As DirectoryInfo

        If Not append Then colFiles = New Microsoft.VisualBasic.Collection

        If path = "<DESKTOP>" Then
            ' The user's desktop is listed first, replacing colFiles. Entries from the All Users
            ' desktop are then appended. If the registry lookup fails, only the user's desktop is
            ' listed.
            GetLocalFiles(colFiles, System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) + "\")
            'Also get potential desktop items from All Users profile
            Try
                Dim shellFolders As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders")
                Dim path2 As String = shellFolders.GetValue("Common Desktop") + "\"
                shellFolders.Close()
                GetLocalFiles(colFiles, path2, True)
            Catch
            End Try
        Else
            ' path must end in "\" because names are appended directly, e.g. "C:\Temp\" + "a.txt".
            ' Directories and hidden entries are included, and Dir() with no arguments continues
            ' this same enumeration.
            FileName = Dir(path & "*.*", vbDirectory Or vbHidden)
            Do While FileName <> ""
                DirFile = New DirEntry
                ' relativeLocalPath prefixes only the display filename; fullpath still uses the
                ' bare name.
                If relativeLocalPath <> "" Then ' skal opprette rett relative path.
                    DirFile.filename = relativeLocalPath + "\" + FileName
                Else
                    DirFile.filename = FileName
                End If
                DirFile.fullpath = path & FileName
                ' Directories get size 0, a creation date and a trailing "\". Files get their
                ' length and their last-modified time.
                If GetAttr(path & FileName) And FileAttribute.Directory Then
                    di = New DirectoryInfo(path & FileName)
                    DirFile.dType = DirEntryType.DET_DIRECTORY
                    DirFile.lSize = 0
                    DirFile.sDate = Format(di.CreationTime, "yyyy-MM-dd HH:mm:ss")
                    DirFile.fullpath &= "\"
                Else
                    DirFile.dType = DirEntryType.DET_FILE
                    DirFile.lSize = FileLen(path & FileName)
                    DirFile.sDate = Format(FileDateTime(path & FileName), "yyyy-MM-dd HH:mm:ss")
                End If
                colFiles.Add(DirFile)
                FileName = Dir()
            Loop
        End If
    End Sub

    Public Function GetLocalDirectory() As String
        GetLocalDirectory = LmSystemCombo1.CurrentDir
    End Function

    Public Function GetColFilesToTransfer() As Microsoft.VisualBasic.Collection
        GetColFilesToTransfer = colFilestoTransfer
    End Function

    Private Function GetFileType(ByVal filename As String) As String
        Dim registryval As Microsoft.Win32.RegistryKey
        Dim classname As String
        Dim s(), extension As String
        ' The text after the last dot is the extension: "Report.Final.DOCX" gives ".docx". A name
        ' with no dot gives the generic "File" string.
        s = filename.Split(New Char() {"."c})
        If UBound(s) = 0 Then 'no extension
            GetFileType = ResMan.GetString("File")
        Else
            extension = "." & LCase(s(UBound(s)))
            ' The default value of HKCR\.ext names a class, and the default value of that class
            ' key is the description shown.
            registryval = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(extension)
            If registryval Is Nothing Then
                ' "ZZZ" in the resource string is replaced by the extension without its dot, in
                ' upper case, e.g. "DOCX".
                GetFileType = ResMan.GetString("UnknownExtension").Replace("ZZZ", UCase(Mid(extension, 2)))
            Else
                classname = registryval.GetValue(Nothing)
                registryval.Close()
                ' In VB, comparing a string with Nothing is True for both Nothing and "", so an
                ' empty default value counts as unknown.
                If classname = Nothing Then
                    GetFileType = ResMan.GetString("UnknownExtension").Replace("ZZZ", UCase(extension.Substring(1)))
                Else
                    registryval = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(classname)
                    If registryval Is Nothing Then
                        ' A class with no key of its own gives Nothing, which leaves the type
                        ' column empty.
                        GetFileType = Nothing
                    Else
                        GetFileType = registryval.GetValue(Nothing)
                        registryval.Close()
                    End If
                End If
            End If
        End If
    End Function

End Class
