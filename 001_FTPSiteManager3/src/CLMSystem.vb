Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Global.LMFTPUtilWRP

    ''' <summary>
    ''' Shell helper: icons and display names of local files, folders, drives and the special
    ''' folders, shortcut targets, opening a file with its program, help topics and the folder
    ''' picker. Icons come back as bitmap handles (GetHbitmap) that the caller copies with
    ''' Bitmap.FromHbitmap and then frees with DeleteBitmap. size 0 asks for a 16 pixel icon, -1
    ''' for a 32 pixel one. Icons are looked up in the desktop's icon theme (freedesktop.org
    ''' layout under the XDG data folders), file types in its shared MIME database.
    ''' </summary>
    Public Class CLMSystem

        <DllImport("gdiplus")>
        Private Shared Function GdipDisposeImage(image As IntPtr) As Integer
        End Function

        <DllImport("gdi32")>
        Private Shared Function DeleteObject(hObject As IntPtr) As Boolean
        End Function

        Private Shared ReadOnly IsUnix As Boolean = Environment.OSVersion.Platform = PlatformID.Unix OrElse Environment.OSVersion.Platform = PlatformID.MacOSX
        Private Shared s_lock As New Object
        ' icon name -> (pixel size -> png file), MIME globs, MIME type -> generic icon name
        Private Shared s_icons As Dictionary(Of String, SortedList(Of Integer, String))
        Private Shared s_extensions As Dictionary(Of String, String)
        Private Shared s_patterns As List(Of KeyValuePair(Of String, String))
        Private Shared s_genericIcons As Dictionary(Of String, String)

        ''' <summary>
        ''' csidl: 0 Desktop, 5 My Documents, 17 My Computer, 18 Network.
        ''' </summary>
        Public Sub GetIconFromCLSID(ByVal csidl As Integer, ByVal size As Integer, ByRef hBitmap As Long, ByRef displayName As String)
            Select Case csidl
                Case 0
                    displayName = FolderName(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
                    hBitmap = MakeHandle(size, "user-desktop", "folder")
                Case 5
                    Dim docs As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                    displayName = FolderName(docs)
                    hBitmap = MakeHandle(size, If(IsHome(docs), "user-home", "folder-documents"), "folder")
                Case 17
                    displayName = If(FTPSiteManager3.strings.MyComputer, Environment.MachineName)
                    hBitmap = MakeHandle(size, "computer", "drive-harddisk")
                Case Else
                    displayName = Environment.UserDomainName
                    hBitmap = MakeHandle(size, "network-workgroup", "network-server")
            End Select
        End Sub

        ''' <summary>
        ''' Icon and display name of an existing file, folder or drive. A path that does not exist
        ''' gets the icon of its name's type.
        ''' </summary>
        Public Sub GetIconFromFilename(ByVal path As String, ByVal size As Integer, ByRef hBitmap As Long, ByRef displayName As String)
            GetDisplayNameFromFilename(path, displayName)
            If IsRoot(path) Then
                Dim kind As DriveType = DriveType.Fixed
                Try
                    kind = New DriveInfo(path).DriveType
                Catch
                End Try
                Select Case kind
                    Case DriveType.CDRom
                        hBitmap = MakeHandle(size, "media-optical", "drive-harddisk")
                    Case DriveType.Removable
                        hBitmap = MakeHandle(size, "drive-removable-media", "drive-harddisk")
                    Case DriveType.Network
                        hBitmap = MakeHandle(size, "folder-remote", "drive-harddisk")
                    Case Else
                        hBitmap = MakeHandle(size, "drive-harddisk", "folder")
                End Select
            ElseIf Directory.Exists(path) Then
                Dim desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                If IsHome(path) Then
                    hBitmap = MakeHandle(size, "user-home", "folder")
                ElseIf desktop <> "" AndAlso SamePath(path, desktop) Then
                    hBitmap = MakeHandle(size, "user-desktop", "folder")
                Else
                    hBitmap = MakeHandle(size, "folder")
                End If
            Else
                GetIconFromName(path, size, hBitmap)
            End If
        End Sub

        ''' <summary>
        ''' Icon of a file type, from the name alone (the file need not exist).
        ''' </summary>
        Public Sub GetIconFromName(ByVal fileName As String, ByVal size As Integer, ByRef hBitmap As Long)
            Dim mime As String = MimeTypeOf(FolderName(fileName))
            If mime Is Nothing Then
                hBitmap = MakeHandle(size, "application-x-generic", "text-x-generic")
                Exit Sub
            End If
            Dim generic As String = Nothing
            s_genericIcons.TryGetValue(mime, generic)
            hBitmap = MakeHandle(size, mime.Replace("/", "-"), generic, mime.Substring(0, mime.IndexOf("/"c)) & "-x-generic", "application-x-generic")
        End Sub

        ''' <summary>
        ''' The name as the file manager shows it: the last part of the path, and for a drive its
        ''' volume label, or its root when it has none.
        ''' </summary>
        Public Sub GetDisplayNameFromFilename(ByVal path As String, ByRef displayName As String)
            If IsRoot(path) Then
                displayName = path
                Try
                    Dim label As String = New DriveInfo(path).VolumeLabel
                    If label <> "" AndAlso label <> path Then displayName = label & " (" & path & ")"
                Catch
                End Try
            Else
                displayName = FolderName(path)
            End If
        End Sub

        ''' <summary>
        ''' Frees a handle that an icon call returned, once Bitmap.FromHbitmap has copied it.
        ''' </summary>
        Public Sub DeleteBitmap(ByVal hBitmap As Long)
            If hBitmap = 0 Then Exit Sub
            If IsUnix Then
                ' Under Mono the handle is a GDI+ image of its own (libgdiplus).
                GdipDisposeImage(New IntPtr(hBitmap))
            Else
                DeleteObject(New IntPtr(hBitmap))
            End If
        End Sub

        ''' <summary>
        ''' Target of a Windows shortcut (.lnk, the Shell Link binary format): its local base path,
        ''' else its relative path taken from the shortcut's folder. "" when the file is no
        ''' shortcut or its target does not exist.
        ''' </summary>
        Public Sub LnkResolve(ByVal hwnd As IntPtr, ByVal lnkPath As String, ByRef target As String)
            target = ""
            Dim data As Byte()
            Try
                data = File.ReadAllBytes(lnkPath)
            Catch
                Exit Sub
            End Try
            If data.Length < &H4C OrElse BitConverter.ToInt32(data, 0) <> &H4C Then Exit Sub

            Dim candidates As New List(Of String)
            Try
                Dim flags As Integer = BitConverter.ToInt32(data, &H14)
                Dim pos As Integer = &H4C
                If (flags And &H1) <> 0 Then pos += 2 + BitConverter.ToUInt16(data, pos) ' LinkTargetIDList
                If (flags And &H2) <> 0 Then
                    ' LinkInfo: VolumeIDAndLocalBasePath flag, LocalBasePath + CommonPathSuffix
                    Dim infoSize As Integer = BitConverter.ToInt32(data, pos)
                    Dim headerSize As Integer = BitConverter.ToInt32(data, pos + 4)
                    Dim infoFlags As Integer = BitConverter.ToInt32(data, pos + 8)
                    If (infoFlags And &H1) <> 0 Then
                        Dim basePath As String
                        Dim suffix As String
                        If headerSize >= &H24 Then
                            basePath = ReadZ(data, pos + BitConverter.ToInt32(data, pos + &H1C), True)
                            suffix = ReadZ(data, pos + BitConverter.ToInt32(data, pos + &H20), True)
                        Else
                            basePath = ReadZ(data, pos + BitConverter.ToInt32(data, pos + &H10), False)
                            suffix = ReadZ(data, pos + BitConverter.ToInt32(data, pos + &H18), False)
                        End If
                        candidates.Add(basePath & suffix)
                    End If
                    pos += infoSize
                End If
                ' StringData: NAME_STRING, then RELATIVE_PATH
                Dim unicode As Boolean = (flags And &H80) <> 0
                Dim charSize As Integer = If(unicode, 2, 1)
                If (flags And &H4) <> 0 Then pos += 2 + BitConverter.ToUInt16(data, pos) * charSize
                If (flags And &H8) <> 0 Then
                    Dim count As Integer = BitConverter.ToUInt16(data, pos)
                    Dim relative As String = If(unicode, Encoding.Unicode.GetString(data, pos + 2, count * 2), Encoding.Default.GetString(data, pos + 2, count))
                    relative = relative.Replace("\"c, Path.DirectorySeparatorChar)
                    candidates.Add(Path.GetFullPath(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(lnkPath)), relative)))
                End If
            Catch
                ' A damaged shortcut keeps what was read before the damage.
            End Try

            For Each candidate As String In candidates
                If candidate <> "" AndAlso (File.Exists(candidate) OrElse Directory.Exists(candidate)) Then
                    target = candidate
                    Exit Sub
                End If
            Next
        End Sub

        ''' <summary>
        ''' Opens or runs a file with the program the desktop associates with it. An empty verb is
        ''' the default action. On Linux the desktop's opener (xdg-open) does it.
        ''' </summary>
        Public Sub ShellExecuteA(ByVal verb As String, ByVal path As String)
            Try
                If IsUnix Then
                    ' The program joins local paths with "\"; the opener gets the path the file system
                    ' knows (GetFullPath turns them to "/" where MONO_IOMAP maps them).
                    OpenURL(IO.Path.GetFullPath(path))
                Else
                    Dim psi As New ProcessStartInfo(path) With {.UseShellExecute = True}
                    If verb <> "" Then psi.Verb = verb
                    Process.Start(psi)
                End If
            Catch ex As System.ComponentModel.Win32Exception
                ' As the shell does, a file that cannot be opened is reported to the user.
                MsgBox(path & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Opens a web address, or on Unix a file's path, with the desktop's opener: xdg-open on
        ''' Unix, where Process.Start does not hand a URL on; elsewhere the shell.
        ''' </summary>
        Public Shared Sub OpenURL(ByVal url As String)
            If IsUnix Then
                Process.Start(New ProcessStartInfo("xdg-open", """" & url.Replace("""", "\""") & """") With {.UseShellExecute = False})
            Else
                Process.Start(url)
            End If
        End Sub

        ''' <summary>
        ''' Shows a topic of the help file, opened with the desktop's program for it; an HTML help
        ''' file is opened at the anchor named by the topic number. A missing help file is reported.
        ''' </summary>
        Public Sub WinHelpA(ByVal hwnd As IntPtr, ByVal helpFile As String, ByVal topic As Integer)
            If Not File.Exists(helpFile) Then
                MsgBox(New FileNotFoundException(Nothing, helpFile).Message, MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            Dim ext As String = Path.GetExtension(helpFile).ToLowerInvariant()
            If ext = ".htm" OrElse ext = ".html" Then
                OpenURL(New Uri(Path.GetFullPath(helpFile)).AbsoluteUri & "#" & topic)
            ElseIf IsUnix Then
                ShellExecuteA("", helpFile)
            Else
                Help.ShowHelp(Control.FromHandle(hwnd), helpFile, HelpNavigator.TopicId, topic.ToString())
            End If
        End Sub

        ''' <summary>
        ''' Folder picker owned by the window hwnd; folder is "" when the user cancels.
        ''' </summary>
        Public Sub Browse(ByVal hwnd As IntPtr, ByRef folder As String)
            Using dlg As New FolderBrowserDialog
                If dlg.ShowDialog(Control.FromHandle(hwnd)) = DialogResult.OK Then
                    folder = dlg.SelectedPath
                Else
                    folder = ""
                End If
            End Using
        End Sub

        ' ---- helpers ----

        ''' <summary>
        ''' The last part of a path joined with "\" or "/"; "" for "" or a root.
        ''' </summary>
        Private Shared Function FolderName(ByVal path As String) As String
            If path Is Nothing Then Return ""
            Dim trimmed As String = path.TrimEnd("\"c, "/"c)
            Return trimmed.Substring(trimmed.LastIndexOfAny({"\"c, "/"c}) + 1)
        End Function

        Private Shared Function IsRoot(ByVal path As String) As Boolean
            If String.IsNullOrEmpty(path) Then Return False
            Dim trimmed As String = path.TrimEnd("\"c, "/"c)
            Return trimmed = "" OrElse (trimmed.Length = 2 AndAlso trimmed(1) = ":"c)
        End Function

        Private Shared Function SamePath(ByVal a As String, ByVal b As String) As Boolean
            Return String.Equals(a.Replace("\"c, "/"c).TrimEnd("/"c), b.Replace("\"c, "/"c).TrimEnd("/"c), If(IsUnix, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Shared Function IsHome(ByVal path As String) As Boolean
            Dim home As String = Environment.GetEnvironmentVariable("HOME")
            Return IsUnix AndAlso home <> "" AndAlso SamePath(path, home)
        End Function

        Private Shared Function ReadZ(ByVal data As Byte(), ByVal offset As Integer, ByVal unicode As Boolean) As String
            Dim ending As Integer = offset
            If unicode Then
                While BitConverter.ToUInt16(data, ending) <> 0
                    ending += 2
                End While
                Return Encoding.Unicode.GetString(data, offset, ending - offset)
            End If
            While data(ending) <> 0
                ending += 1
            End While
            Return Encoding.Default.GetString(data, offset, ending - offset)
        End Function

        Private Shared Function DataFolders() As List(Of String)
            Dim folders As New List(Of String)
            Dim home As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
            If String.IsNullOrEmpty(home) Then home = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".local/share")
            folders.Add(home)
            Dim dirs As String = Environment.GetEnvironmentVariable("XDG_DATA_DIRS")
            If String.IsNullOrEmpty(dirs) Then dirs = "/usr/local/share:/usr/share"
            folders.AddRange(dirs.Split(":"c))
            Return folders
        End Function

        ''' <summary>
        ''' Reads the icon themes (Adwaita, then hicolor) and the MIME database once.
        ''' </summary>
        Private Shared Sub LoadTables()
            SyncLock s_lock
                If s_icons IsNot Nothing Then Exit Sub
                Dim icons As New Dictionary(Of String, SortedList(Of Integer, String))
                Dim extensions As New Dictionary(Of String, String)
                Dim patterns As New List(Of KeyValuePair(Of String, String))
                Dim genericIcons As New Dictionary(Of String, String)
                For Each theme As String In {"Adwaita", "hicolor"}
                    For Each folder As String In DataFolders()
                        Dim themeDir As String = Path.Combine(folder, "icons", theme)
                        If Not Directory.Exists(themeDir) Then Continue For
                        For Each sizeDir As String In Directory.GetDirectories(themeDir)
                            Dim px As Integer
                            Dim sizeName As String = Path.GetFileName(sizeDir)
                            If sizeName.IndexOf("x"c) < 1 OrElse Not Integer.TryParse(sizeName.Substring(0, sizeName.IndexOf("x"c)), px) Then Continue For
                            For Each file As String In Directory.GetFiles(sizeDir, "*.png", SearchOption.AllDirectories)
                                Dim name As String = Path.GetFileNameWithoutExtension(file)
                                If Not icons.ContainsKey(name) Then icons(name) = New SortedList(Of Integer, String)
                                If Not icons(name).ContainsKey(px) Then icons(name)(px) = file
                            Next
                        Next
                    Next
                Next
                For Each folder As String In DataFolders()
                    Dim globs As String = Path.Combine(folder, "mime", "globs2")
                    If File.Exists(globs) Then
                        ' weight:type:pattern, highest weight first
                        For Each line As String In File.ReadAllLines(globs)
                            Dim parts As String() = line.Split(":"c)
                            If line.StartsWith("#") OrElse parts.Length < 3 Then Continue For
                            Dim pattern As String = parts(2).ToLowerInvariant()
                            If pattern.StartsWith("*.") AndAlso pattern.IndexOfAny({"*"c, "?"c, "["c}, 1) < 0 Then
                                If Not extensions.ContainsKey(pattern.Substring(2)) Then extensions(pattern.Substring(2)) = parts(1)
                            Else
                                patterns.Add(New KeyValuePair(Of String, String)(pattern, parts(1)))
                            End If
                        Next
                    End If
                    Dim generic As String = Path.Combine(folder, "mime", "generic-icons")
                    If File.Exists(generic) Then
                        For Each line As String In File.ReadAllLines(generic)
                            Dim parts As String() = line.Split(":"c)
                            If parts.Length = 2 AndAlso Not genericIcons.ContainsKey(parts(0)) Then genericIcons(parts(0)) = parts(1)
                        Next
                    End If
                Next
                s_extensions = extensions
                s_patterns = patterns
                s_genericIcons = genericIcons
                s_icons = icons
            End SyncLock
        End Sub

        ''' <summary>
        ''' MIME type of a file name: the longest known extension ("a.tar.gz" tries "tar.gz", then
        ''' "gz"), then the other patterns. Nothing when none matches.
        ''' </summary>
        Private Shared Function MimeTypeOf(ByVal name As String) As String
            LoadTables()
            Dim lower As String = name.ToLowerInvariant()
            Dim dot As Integer = lower.IndexOf("."c)
            While dot >= 0
                Dim mime As String = Nothing
                If s_extensions.TryGetValue(lower.Substring(dot + 1), mime) Then Return mime
                dot = lower.IndexOf("."c, dot + 1)
            End While
            For Each pattern As KeyValuePair(Of String, String) In s_patterns
                Try
                    ' glob to Like: "[^" negates as "[!", and "#" is a plain character
                    If lower Like pattern.Key.Replace("[^", "[!").Replace("#", "[#]") Then Return pattern.Value
                Catch
                End Try
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Draws the first theme icon found among names at 16 (size 0) or 32 pixels (size -1) and
        ''' returns it as a bitmap handle. Without any, the system's application icon is drawn.
        ''' </summary>
        Private Shared Function MakeHandle(ByVal size As Integer, ByVal ParamArray names As String()) As Long
            LoadTables()
            Dim px As Integer = If(size = -1, 32, 16)
            Using canvas As New Bitmap(px, px, Imaging.PixelFormat.Format32bppArgb)
                Using g As Graphics = Graphics.FromImage(canvas)
                    g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    Dim file As String = Nothing
                    For Each name As String In names
                        Dim sizes As SortedList(Of Integer, String) = Nothing
                        If name Is Nothing OrElse Not s_icons.TryGetValue(name, sizes) Then Continue For
                        ' the exact size, else the smallest larger one, else the largest
                        file = sizes.Values(sizes.Count - 1)
                        For Each entry As KeyValuePair(Of Integer, String) In sizes
                            If entry.Key >= px Then
                                file = entry.Value
                                Exit For
                            End If
                        Next
                        Exit For
                    Next
                    If file IsNot Nothing Then
                        Using img As New Bitmap(file)
                            g.DrawImage(img, 0, 0, px, px)
                        End Using
                    Else
                        g.DrawIcon(New Icon(SystemIcons.Application, px, px), New Rectangle(0, 0, px, px))
                    End If
                End Using
                Return canvas.GetHbitmap(Color.White).ToInt64()
            End Using
        End Function

    End Class

End Namespace
