' Gives FormMain a few private helpers and its field declarations. GetAsyncKeyState,
' SetForegroundWindow, GetPrivateProfileString and WritePrivateProfileString keep the return
' conventions of the Windows functions they are named after. They get their results from WinForms
' and plain file I/O. Key state comes from Control.ModifierKeys and from a message filter that is
' installed on first use and records key-down and key-up messages. The profile helpers read and
' rewrite an INI-style file line by line on every call, with no caching between calls. The rest of
' the file declares the form's state and its designer-created controls.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports LMFTPUtilWRP
Imports System.Security.Cryptography
Imports System.Globalization
Imports Xceed.Ftp
Imports Xceed.FtpClient
Imports Xceed.SSH.Client
Imports System.Threading
Imports Globals
Imports FTPSiteManager3.MyExtensions
Imports System.Data.SqlClient
Imports FTPSiteManager3.FTPLib.ftp
Imports Microsoft.Win32
Imports SharedLibrary.Classes
Imports LanguageManager
Imports Elegant.Ui

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region " Private members "

    ''' <summary>
    ''' Permet de verifier l'appui sur une touche du clavier
    ''' </summary>
    Private Shared Function GetAsyncKeyState(vkey As System.Windows.Forms.Keys) As Short
        ' As user32 reports it: bit 15 set while the key is down. Modifiers come from ModifierKeys,
        ' other keys from the key messages KeyStateFilter has seen.
        If m_keyFilter Is Nothing Then
            ' The filter is created and registered only on the first call, so non-modifier keys
            ' pressed before then are not seen. It stays registered for the life of the
            ' application, shared by every caller.
            m_keyFilter = New KeyStateFilter
            Application.AddMessageFilter(m_keyFilter)
        End If
        Dim down As Boolean
        Select Case vkey
            ' Control, Shift and Alt are read live from ModifierKeys, so they are correct even for
            ' presses made before the filter existed. Keys.Menu is the Alt virtual key.
            Case Keys.ControlKey : down = (Control.ModifierKeys And Keys.Control) <> 0
            Case Keys.ShiftKey : down = (Control.ModifierKeys And Keys.Shift) <> 0
            Case Keys.Menu : down = (Control.ModifierKeys And Keys.Alt) <> 0
            ' Other keys are known only from messages passing through this application's message
            ' loop. A key pressed while another application has focus is not recorded, and one
            ' released there may stay marked down.
            Case Else : down = m_keyFilter.m_down.Contains(vkey)
        End Select
        ' Short.MinValue is &H8000, so only bit 15 is ever set. Callers test it with And &H8000 or
        ' a negative check, and the low "pressed since last call" bit is never reported.
        Return If(down, Short.MinValue, 0S)
    End Function

    Private Shared m_keyFilter As KeyStateFilter

    Private Class KeyStateFilter
        Implements IMessageFilter
        ''' <summary>
        ''' A HashSet keeps auto-repeated key-down messages from adding duplicates, so a single
        ''' key-up always clears the key.
        ''' </summary>
        Public m_down As New HashSet(Of Keys)

        Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            ' WM_KEYDOWN, WM_SYSKEYDOWN, WM_KEYUP and WM_SYSKEYUP carry the virtual key in WParam.
            Dim key As Keys = CType(m.WParam.ToInt64() And &HFFFF, Keys)
            Select Case m.Msg
                ' The SYS variants arrive while Alt is held or for F10, so those keys are tracked
                ' too.
                Case &H100, &H104 : m_down.Add(key)
                Case &H101, &H105 : m_down.Remove(key)
            End Select
            ' Returning False lets every message continue to its window, so the filter only
            ' observes.
            Return False
        End Function
    End Class

    Public Shared Function SetForegroundWindow(hwnd As IntPtr) As Integer
        ' FromHandle finds only controls of this process, and TryCast drops non-form controls. A
        ' foreign or non-form handle returns 0, as a failed Windows call would.
        Dim frm As Form = TryCast(Control.FromHandle(hwnd), Form)
        If frm Is Nothing Then Return 0
        frm.Activate()
        Return 1
    End Function

    ''' <summary>
    ''' The whole file is re-read on each call. The default is returned when the file, the section
    ''' or the key is missing, and the first matching key in the section wins.
    ''' </summary>
    Private Shared Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim value As String = lpDefault
        Dim inSection As Boolean = False
        If IO.File.Exists(lpFileName) Then
            For Each line As String In IO.File.ReadAllLines(lpFileName)
                line = line.Trim()
                If line.StartsWith("[") Then
                    ' Every header line resets inSection, so keys are matched only under the named
                    ' section. Brackets and spaces are stripped from the header's ends, so "[ Main
                    ' ]" matches "Main" in any case.
                    inSection = String.Equals(line.Trim("["c, "]"c).Trim(), lpApplicationName, StringComparison.OrdinalIgnoreCase)
                ElseIf inSection AndAlso line.Contains("=") AndAlso String.Equals(line.Substring(0, line.IndexOf("=")).Trim(), lpKeyName, StringComparison.OrdinalIgnoreCase) Then
                    value = line.Substring(line.IndexOf("=") + 1).Trim()
                    ' A value in matching quotes is returned without them.
                    If value.Length > 1 AndAlso (value(0) = """"c OrElse value(0) = "'"c) AndAlso value(value.Length - 1) = value(0) Then value = value.Substring(1, value.Length - 2)
                    Exit For
                End If
            Next
        End If
        ' Copied into the caller's buffer with a terminating null, cut to fit nSize characters.
        If value Is Nothing Then value = ""
        ' nSize counts the terminator. With nSize 5 and value "abcdefg", the result is "abcd", a
        ' null, then padding to 5, and the return is 4. With nSize 0 the value becomes empty and 0
        ' is returned.
        If value.Length > nSize - 1 Then value = value.Substring(0, Math.Max(nSize - 1, 0))
        ' The returned string is padded past the null, so callers must cut at the first vbNullChar
        ' rather than trim spaces.
        lpReturnedString = (value & vbNullChar).PadRight(nSize)
        Return value.Length
    End Function

    ''' <summary>
    ''' Works in three modes: a Nothing key deletes the whole section, a Nothing string deletes the
    ''' key, and otherwise the key is set or appended. The full file is rewritten each time, and any
    ''' exception returns 0 instead of propagating.
    ''' </summary>
    Private Shared Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Try
            Dim lines As New List(Of String)
            If IO.File.Exists(lpFileName) Then lines.AddRange(IO.File.ReadAllLines(lpFileName))
            ' sectionEnd starts at lines.Count, so a section with no later header runs to the end
            ' of the file.
            Dim sectionStart As Integer = -1, sectionEnd As Integer = lines.Count, keyLine As Integer = -1
            For i As Integer = 0 To lines.Count - 1
                Dim line As String = lines(i).Trim()
                If line.StartsWith("[") Then
                    ' Scanning stops at the first header after the target section, so only the
                    ' first section with that name is examined.
                    If sectionStart >= 0 Then sectionEnd = i : Exit For
                    If String.Equals(line.Trim("["c, "]"c).Trim(), lpApplicationName, StringComparison.OrdinalIgnoreCase) Then sectionStart = i
                ElseIf sectionStart >= 0 AndAlso lpKeyName IsNot Nothing AndAlso line.Contains("=") AndAlso String.Equals(line.Substring(0, line.IndexOf("=")).Trim(), lpKeyName, StringComparison.OrdinalIgnoreCase) Then
                    keyLine = i
                End If
            Next
            If lpKeyName Is Nothing Then
                ' The header and everything up to the next header are removed, including blank and
                ' comment lines.
                If sectionStart >= 0 Then lines.RemoveRange(sectionStart, sectionEnd - sectionStart)
            ElseIf lpString Is Nothing Then
                If keyLine >= 0 Then lines.RemoveAt(keyLine)
            ElseIf keyLine >= 0 Then
                ' An existing key is rewritten as key=value without spaces. Its original spacing
                ' and name casing are replaced, and other lines are untouched.
                lines(keyLine) = lpKeyName & "=" & lpString
            ElseIf sectionStart >= 0 Then
                ' After the section's last non-blank line.
                Dim at As Integer = sectionEnd
                ' Trailing blank lines are stepped over, but never above the header. For example,
                ' ["[A]","x=1","","[B]"] inserts y=2 at index 2, which keeps the blank line before
                ' [B].
                While at > sectionStart + 1 AndAlso lines(at - 1).Trim() = ""
                    at -= 1
                End While
                lines.Insert(at, lpKeyName & "=" & lpString)
            Else
                ' A missing section is appended at the end of the file with no blank separator
                ' line.
                lines.Add("[" & lpApplicationName & "]")
                lines.Add(lpKeyName & "=" & lpString)
            End If
            IO.File.WriteAllLines(lpFileName, lines)
            Return 1
        Catch
            ' Any I/O or access failure leaves the file unchanged, because writing happens only
            ' after all edits are made in memory.
            Return 0
        End Try
    End Function
#End Region

#Region " Components "

    ''' <summary>
    ''' Required by the Windows Form Designer
    ''' </summary>
    Private components As System.ComponentModel.IContainer
#End Region

#Region " Control members "
    Dim relativeLocalPath As String
    Dim direc As String
    ''' <summary>
    ''' Declared with upper bound 2, so it holds three elements, indices 0 to 2.
    ''' </summary>
    Dim permanentDisplayNames(2) As String
    Private localSorter As New DirEntryComparer
    Private colFilestoTransfer As New Collection
    Private colExtensions As New Collection
    Dim imgIconsSmall As New System.Windows.Forms.ImageList
    Dim imgIconsLarge As New System.Windows.Forms.ImageList
    Dim m_util As New CLMSystem
    Private TimerRemoteDropColde As New Collection
    Dim local_mdown As Boolean
    Dim remote_mdown As Boolean
    Dim compareBool As Boolean

    Dim remoteSorter As New DirEntryComparer
    Dim m_currentlySkipping As Boolean
#End Region

#Region " Members "
    Public m_cultureInfo As CultureInfo
    Dim colRemoteFiles As Collection
    Dim relativeRemotePath As String
    Dim m_currentCon As DALSATIXHostingServer
    Dim m_abortBatch As Boolean
    Dim m_atRootRemote As Boolean
    Dim m_transferStart As Long
    Dim m_lastUpdate As Long
    Dim m_frmProgress As FormProgress
    Dim m_frmFileAlreadyExists As FormFileAlreadyExists
    Dim m_frmTextPopup As FormTextPopup
    Public m_frmDeleteProgress As FormDeleteProgress
    Public m_frmLog As FormTransferLog
    Dim m_totalTransfered As Long
    Dim m_totalSize As Long
    Dim m_checkForStartPage As Boolean
    Dim m_lang As String
    Dim m_currentFileSize As Long
    Dim m_panLocalRatio As Integer
    Dim m_failSafeTransferActive As Boolean
    ''' <summary>
    ''' Unsigned 32-bit counters, so they cannot go negative and cap at about 4.29 billion.
    ''' </summary>
    Dim m_nbTotalFiles As UInt32
    Dim m_nbTransfered As UInt32
    Dim nbrTransfer As String
    ''' <summary>
    ''' Holds 26 entries, indices 0 to 25.
    ''' </summary>
    Dim DriveDirectory(25) As String
    Dim search As Boolean
    ''' <summary>
    ''' A non-generic Stack holds Object, so popped values need casting. ReadOnly fixes the stack
    ''' instance, not its contents.
    ''' </summary>
    Private ReadOnly _lastFolder As New Stack
    Dim _backed As Boolean
    Private execServer As Boolean
    Private executeDE As DirEntry
    Private renames As New Dictionary(Of String, String)
#End Region
    Private statuses As New Dictionary(Of String, Long)
    ''' <summary>
    ''' A Mutex is thread-affine: it must be released by the same thread that acquired it, or
    ''' ReleaseMutex throws.
    ''' </summary>
    Private ReadOnly _nbTransferedLock As New Mutex
    Private ReadOnly _speeds As New Dictionary(Of Int32, Int64)
    Private ReadOnly _avgSpeed As New Collection
    ''' <summary>
    ''' A separate lock from _nbTransferedLock, so the two locks can be held independently.
    ''' </summary>
    Private ReadOnly _totalTransferedLock As New Threading.Mutex
    Private ReadOnly _lastServerFolder As New Stack
    Dim currentProject As String

#Region " Controls "
    ''' <summary>
    ''' WithEvents lets handlers attach through Handles clauses. Assigning a new object to any of
    ''' these fields moves those handlers from the old object to the new one.
    ''' </summary>
    Friend WithEvents RibbonTabConnection As Elegant.Ui.RibbonTabPage
    Friend WithEvents RibbonGroup1 As Elegant.Ui.RibbonGroup
    Friend WithEvents formFrameSkinner As Elegant.Ui.FormFrameSkinner
    Friend WithEvents RibbonFile As Elegant.Ui.Ribbon
    Friend WithEvents ApplicationMenu1 As Elegant.Ui.ApplicationMenu
    Friend WithEvents ToggleButton1 As Elegant.Ui.ToggleButton
    Friend WithEvents boutonConnect As Elegant.Ui.Button
    Friend WithEvents Separator1 As Elegant.Ui.Separator
    Friend WithEvents boutonAdd As Elegant.Ui.Button
    Friend WithEvents boutonRemove As Elegant.Ui.Button
    Friend WithEvents Separator2 As Elegant.Ui.Separator
    Friend WithEvents boutonProperties As Elegant.Ui.Button
    Friend WithEvents ContextMenuExtenderProvider1 As Elegant.Ui.ContextMenuExtenderProvider
    Friend WithEvents boutonUploadSite As Elegant.Ui.Button
    Friend WithEvents RibbonTabTools As Elegant.Ui.RibbonTabPage
    Friend WithEvents boutonDisconnect As Elegant.Ui.Button
    Friend WithEvents BackstageView1 As Elegant.Ui.BackstageView
    Friend WithEvents BackstageViewPage1 As Elegant.Ui.BackstageViewPage
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents mnuLocalFiles As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuServerFiles As System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' Being WithEvents, replacing multiXceed detaches Handles-bound handlers from the previous
    ''' instance and attaches them to the new one. Setting it to Nothing leaves them unbound.
    ''' </summary>
    Friend WithEvents multiXceed As IMultiXceedFtp

    Friend WithEvents RibbonGroup10 As Elegant.Ui.RibbonGroup
    Friend WithEvents RibbonGroup5 As Elegant.Ui.RibbonGroup
    Friend WithEvents RibbonTabPageLocal As Elegant.Ui.RibbonTabPage
    Friend WithEvents RibbonGroup9 As Elegant.Ui.RibbonGroup
    Friend WithEvents RibbonTabPageLocalServer As Elegant.Ui.RibbonTabPage
    Friend WithEvents listLocal As System.Windows.Forms.ListView
    Friend WithEvents ColumnLocalFile As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnLocalSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnLocalType As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnLocalDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents UpdateServerFilesButton As Elegant.Ui.Button
    Friend WithEvents UpdateLocalFilesButton As Elegant.Ui.Button
    Friend WithEvents Label2 As Elegant.Ui.Label
    Friend WithEvents searchText As Elegant.Ui.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ScreenTip1 As Elegant.Ui.ScreenTip
    Friend WithEvents RibbonGroup12 As Elegant.Ui.RibbonGroup
    Friend WithEvents contextualBoutonUploadLocal As Elegant.Ui.Button
    Friend WithEvents contextualBoutonExecuteLocal As Elegant.Ui.Button
    Friend WithEvents contextualBoutonCreateNewFolderLocal As Elegant.Ui.Button
    Friend WithEvents contextualBoutonRefreshLocal As Elegant.Ui.Button
    Friend WithEvents contextualBoutonRenameLocal As Elegant.Ui.Button
    Friend WithEvents contextualBoutonDeleteLocal As Elegant.Ui.Button
    Friend WithEvents contextualBoutonRefreshServer As Elegant.Ui.Button
    Friend WithEvents contextualBoutonCreateNewFolderServer As Elegant.Ui.Button
    Friend WithEvents contextualBoutonRenameServer As Elegant.Ui.Button
    Friend WithEvents contextualBoutonDownloadServer As Elegant.Ui.Button
    Friend WithEvents contextualBoutonDeleteServer As Elegant.Ui.Button
    Friend WithEvents contextualBoutonExecuteServer As Elegant.Ui.Button
    Friend WithEvents TimerRemoteDrop As System.Windows.Forms.Timer
    Friend WithEvents AdvandcedDelete As Elegant.Ui.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents StatusBar1 As Elegant.Ui.StatusBar
    Friend WithEvents StatusBarNotificationsArea1 As Elegant.Ui.StatusBarNotificationsArea
    Friend WithEvents StatusBarPane2 As Elegant.Ui.StatusBarPane
    Friend WithEvents LabelLocal As Elegant.Ui.Label
    Friend WithEvents StatusBarControlsArea1 As Elegant.Ui.StatusBarControlsArea
    Friend WithEvents StatusBarPane1 As Elegant.Ui.StatusBarPane
    Friend WithEvents LabelNumberLocal As Elegant.Ui.Label
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents LmSystemCombo1 As LMSystemCombo
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents localViewStyle As System.Windows.Forms.ComboBox
    Friend WithEvents butUpDirXP1 As System.Windows.Forms.Button
    Friend WithEvents listServer As System.Windows.Forms.ListView
    Friend WithEvents ColumnServerFile As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnServerSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnServerType As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnServerDate As System.Windows.Forms.ColumnHeader

    Friend WithEvents StatusBar2 As Elegant.Ui.StatusBar
    Friend WithEvents StatusBarNotificationsArea2 As Elegant.Ui.StatusBarNotificationsArea
    Friend WithEvents StatusBarPane4 As Elegant.Ui.StatusBarPane
    Friend WithEvents LabelServer As Elegant.Ui.Label
    Friend WithEvents StatusBarControlsArea2 As Elegant.Ui.StatusBarControlsArea
    Friend WithEvents StatusBarPane3 As Elegant.Ui.StatusBarPane
    Friend WithEvents LabelNumberServer As Elegant.Ui.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents cboRemoteDir As System.Windows.Forms.ComboBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents serverViewStyle As System.Windows.Forms.ComboBox
    Friend WithEvents butUpDirRemoteXP1 As System.Windows.Forms.Button
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents Separator3 As Elegant.Ui.Separator
    Friend WithEvents RibbonTabPage1 As Elegant.Ui.RibbonTabPage
    Friend WithEvents RibbonTabPage2 As Elegant.Ui.RibbonTabPage
    Friend WithEvents RibbonTabPageOptions As Elegant.Ui.RibbonTabPage
    Friend WithEvents RibbonGroup2 As Elegant.Ui.RibbonGroup
    Friend WithEvents RibbonGroup3 As Elegant.Ui.RibbonGroup
    Friend WithEvents RibbonGroup4 As Elegant.Ui.RibbonGroup
    Friend WithEvents RibbonGroup7 As Elegant.Ui.RibbonGroup
    Friend WithEvents RibbonGroup6 As Elegant.Ui.RibbonGroup
    Friend WithEvents RibbonGroup11 As Elegant.Ui.RibbonGroup
    Friend WithEvents BackstageViewSeparator3 As Elegant.Ui.BackstageViewSeparator
    Friend WithEvents BackstageViewSeparator4 As Elegant.Ui.BackstageViewSeparator
    Friend WithEvents ribTabControlOpen As Elegant.Ui.TabControl
    Friend WithEvents Panel12 As Elegant.Ui.Panel
    Friend WithEvents ribButOpenOK As Elegant.Ui.Button
    Friend WithEvents TabPage2 As Elegant.Ui.TabPage
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents TabPage1 As Elegant.Ui.TabPage
    Friend WithEvents ListViewRecent As System.Windows.Forms.ListView
    Friend WithEvents UcExplorerBrowser1 As UCExplorerBrowser
    Friend WithEvents ImageListRecent As System.Windows.Forms.ImageList
    Friend WithEvents RibbonGroup13 As Elegant.Ui.RibbonGroup
    Friend WithEvents butToggleSynchBrowsing As Elegant.Ui.ToggleButton
    Friend WithEvents butToggleDirCompare As Elegant.Ui.ToggleButton
    Friend WithEvents RibbonGroup8 As Elegant.Ui.RibbonGroup
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ImageListBrowse As System.Windows.Forms.ImageList
    Friend WithEvents RibbonGroup14 As Elegant.Ui.RibbonGroup
    Friend WithEvents butOptions As Elegant.Ui.Button
    Friend WithEvents butHelp As Elegant.Ui.Button
    Friend WithEvents butAbout As Elegant.Ui.Button
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents imgToolbars As System.Windows.Forms.ImageList
    Friend WithEvents panelBtnsActionsXP As System.Windows.Forms.Panel
    Friend WithEvents butDownloadXP As LMButtonXP
    Friend WithEvents butUploadXP As LMButtonXP
#End Region
End Class
