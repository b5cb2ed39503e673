' Builds the recent-projects list as rounded thumbnail cards and opens a chosen project by
' connecting to the FTP server named in that project's lmftp.ini. The thumbnail path runs from
' UpdateListViewRecent through GetThumbnailFilename and GetPageName, which find the project's
' start page and a "~tn_" image beside it. GetBmpBestFitRect and AddRoundRect then draw each card.
' List items and ImageListRecent stay paired by index, and the selected tab of ribTabControlOpen
' decides which list OpenProject and the OK button read. The rest of the partial class handles
' remote path breadcrumbs, back stacks of visited folders, keyboard shortcuts, ribbon tab
' switching on focus, and error message boxes.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports Elegant.Ui
Imports Xceed.Ftp
Imports System.ComponentModel
Imports System.Runtime.CompilerServices


Partial Public Class FormMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Rebuilds ListViewRecent from the two history lists of RecentWCProjects, first the main list
    ''' and then the MC list. Each entry gets a 255x255 card image and an item whose Tag holds the
    ''' full project path.
    ''' </summary>
    Private Sub UpdateListViewRecent()

        Dim finfoApp = New IO.FileInfo(Application.ExecutablePath)
        ' The directory path ends with a separator, so "notfound.bmp" can be appended directly.
        Dim appPath = finfoApp.Directory.FullName + IO.Path.DirectorySeparatorChar

        ' Both collections are cleared together so that each item's ImageIndex, taken as the image
        ' count minus one, points at the card added just before it.
        ListViewRecent.Items.Clear()
        ImageListRecent.Images.Clear()

        Dim projects As New RecentWCProjects

        ListViewRecent.BeginUpdate()

        Dim maxNb As Integer = projects.GetNbHistoryFiles()
        ' The upper bound is inclusive, so the loop asks for index maxNb too; entries that come
        ' back Nothing or empty are skipped.
        For i = 0 To maxNb
            Dim strPrj As String = projects.GetHistoryFile(i)
            If strPrj Is Nothing Or strPrj = "" Then Continue For

            Dim sSourceImage As Bitmap
            ' If neither the thumbnail nor the fallback bitmap can be loaded, the project is
            ' skipped, and no item or image is added for it. An exception from GetPageName when
            ' opening the project file also lands here.
            Try
                Dim thumbnailPath = GetThumbnailFilename(strPrj)
                If thumbnailPath <> "" Then
                    sSourceImage = New Bitmap(thumbnailPath)
                Else
                    sSourceImage = New Bitmap(appPath & "notfound.bmp")
                End If
            Catch ex As System.Exception
                Continue For
            End Try
            GC.WaitForPendingFinalizers()

            ' The card is 255 pixels square. The image is fitted into 235x235 and shifted by 10 on
            ' each axis, which leaves a margin of at least 10 pixels inside the border (10 + 235 =
            ' 245 of 255).
            Dim bmpThumbnail = New Bitmap(255, 255, Imaging.PixelFormat.Format32bppArgb)
            Dim bmpRect As Rectangle
            GetBmpBestFitRect(sSourceImage, 235, 235, bmpRect)
            Dim g As Graphics
            g = Graphics.FromImage(bmpThumbnail)
            Dim roundRectPath As New GraphicsPath
            ' The path spans 0 to 254 so that the one-pixel border stays within the 255-pixel
            ' bitmap.
            AddRoundRect(roundRectPath, 0, 0, 254, 254, 15)
            Using brush As New SolidBrush(Color.FromArgb(239, 246, 253)), pen As New Pen(Color.FromArgb(139, 160, 188))
                g.FillPath(brush, roundRectPath)

                g.DrawPath(pen, roundRectPath)
            End Using
            ' A drawing failure is ignored, and the card keeps only its background and border.
            Try
                g.DrawImage(sSourceImage, bmpRect.X + 10, bmpRect.Y + 10, bmpRect.Width, bmpRect.Height)

            Catch
            End Try
            g.Dispose()
            roundRectPath.Dispose()
            ' Disposing the source bitmap also releases the file that New Bitmap(path) keeps open.
            sSourceImage.Dispose()
            ImageListRecent.Images.Add(bmpThumbnail)

            Dim prjInfo As New System.IO.FileInfo(strPrj)

            ' The display text is the file name without its extension, so "site.xsc" shows as
            ' "site".
            Dim lvItem = ListViewRecent.Items.Add(prjInfo.Name.Substring(0, prjInfo.Name.Length - prjInfo.Extension.Length))

            lvItem.ToolTipText = prjInfo.FullName
            ' OpenProject later cuts this path back to its directory to find lmftp.ini.
            lvItem.Tag = strPrj
            lvItem.ImageIndex = ImageListRecent.Images.Count - 1
        Next
        ' Same rendering as the loop above, for the MC history list; its items follow the first
        ' list's items.
        Dim maxNbMc As Integer = projects.GetNbHistoryFilesMC()
        For i = 0 To maxNbMc
            Dim strPrj As String = projects.GetHistoryFileMC(i)
            If strPrj Is Nothing Or strPrj = "" Then Continue For

            Dim sSourceImage As Bitmap
            Try
                Dim thumbnailPath = GetThumbnailFilename(strPrj)
                If thumbnailPath <> "" Then
                    sSourceImage = New Bitmap(thumbnailPath)
                Else
                    sSourceImage = New Bitmap(appPath & "notfound.bmp")
                End If
            Catch ex As System.Exception
                Continue For
            End Try
            GC.WaitForPendingFinalizers()

            Dim bmpThumbnail = New Bitmap(255, 255, Imaging.PixelFormat.Format32bppArgb)
            Dim bmpRect As Rectangle
            GetBmpBestFitRect(sSourceImage, 235, 235, bmpRect)
            Dim g As Graphics
            g = Graphics.FromImage(bmpThumbnail)
            Dim roundRectPath As New GraphicsPath
            AddRoundRect(roundRectPath, 0, 0, 254, 254, 15)
            Using brush As New SolidBrush(Color.FromArgb(239, 246, 253)), pen As New Pen(Color.FromArgb(139, 160, 188))
                g.FillPath(brush, roundRectPath)

                g.DrawPath(pen, roundRectPath)
            End Using
            Try
                g.DrawImage(sSourceImage, bmpRect.X + 10, bmpRect.Y + 10, bmpRect.Width, bmpRect.Height)

            Catch
            End Try
            g.Dispose()
            roundRectPath.Dispose()
            sSourceImage.Dispose()
            ImageListRecent.Images.Add(bmpThumbnail)

            Dim prjInfo As New System.IO.FileInfo(strPrj)

            Dim lvItem = ListViewRecent.Items.Add(prjInfo.Name.Substring(0, prjInfo.Name.Length - prjInfo.Extension.Length))

            lvItem.ToolTipText = prjInfo.FullName
            lvItem.Tag = strPrj
            lvItem.ImageIndex = ImageListRecent.Images.Count - 1
        Next
        ListViewRecent.EndUpdate()
        ' Selecting the first item lets the SelectedIndexChanged handler enable the OK button when
        ' the recent tab is active.
        If ListViewRecent.Items.Count > 0 Then ListViewRecent.Items(0).Selected = True
    End Sub

    ''' <summary>
    ''' Fits the bitmap into the destination box, keeping its aspect ratio and centring it on the
    ''' short axis. Example: a 400x200 source in 235x235 has ratios 0.5875 and 1.175, so the else
    ''' branch runs. Height = Int(117.5 + 0.5) = 118 and Y = Int(117 / 2) = 58, giving (0, 58, 235,
    ''' 118).
    ''' </summary>
    Public Sub GetBmpBestFitRect(ByVal bmp As Bitmap, ByVal nDestWidth As Integer, ByVal nDestHeight As Integer, ByRef rect As Rectangle)
        rect.X = 0
        rect.Y = 0
        rect.Width = nDestWidth
        rect.Height = nDestHeight
        Dim nSourceWidth As Integer = bmp.Width
        Dim nSourceHeight As Integer = bmp.Height
        ' A zero dimension leaves the full destination rectangle, so the image is stretched to
        ' fill it.
        If nSourceWidth = 0 Or nSourceHeight = 0 Or nDestWidth = 0 Or nDestHeight = 0 Then Exit Sub
        If nDestWidth / nSourceWidth = nDestHeight / nSourceHeight Then Exit Sub
        ' "/" is floating division here, so the ratios compare exactly. The larger ratio means
        ' height is the limiting side, so width shrinks and is centred.
        If nDestWidth / nSourceWidth > nDestHeight / nSourceHeight Then
            rect.Width = CInt(Int(nDestHeight * nSourceWidth / nSourceHeight + 0.5))
            rect.X = CInt(Int((nDestWidth - rect.Width) / 2))
        Else
            rect.Height = CInt(Int(nDestWidth * nSourceHeight / nSourceWidth + 0.5))
            rect.Y = CInt(Int((nDestHeight - rect.Height) / 2))
        End If
    End Sub

    ''' <summary>
    ''' Returns the path of the project's start-page thumbnail, or "" when there is no start page or
    ''' no thumbnail file.
    ''' </summary>
    Public Function GetThumbnailFilename(ByVal prj As String) As String
        Dim prjInfo As New System.IO.FileInfo(prj)
        Dim prjDir As String = prjInfo.DirectoryName
        Dim startPage As String = GetPageName(prj)
        If startPage = "" Then
            Return ""
        End If
        ' A start page given as ".\name" is resolved against the project's folder. For example,
        ' ".\index.htm" for a project in C:\Sites\A becomes C:\Sites\A\index.htm. Other relative
        ' forms go to FileInfo as they are.
        If startPage.StartsWith(".\") Then startPage = prjDir & "\" & startPage.Substring(2)

        Dim pageInfo As New System.IO.FileInfo(startPage)
        Dim pureName As String = Mid(pageInfo.Name, 1, Len(pageInfo.Name) - Len(pageInfo.Extension))
        ' A PNG is tried before a GIF. A page "index.htm" gives "~tn_index.png", then
        ' "~tn_index.gif", in the page's own folder.
        Dim thumbnailPath As String = IO.Path.Combine(pageInfo.DirectoryName, "~tn_" & pureName & ".png")
        If System.IO.File.Exists(thumbnailPath) Then
            Return thumbnailPath
        End If
        thumbnailPath = IO.Path.Combine(pageInfo.DirectoryName, "~tn_" & pureName & ".gif")
        If System.IO.File.Exists(thumbnailPath) Then
            Return thumbnailPath
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Adds a closed rounded rectangle clockwise: top edge, then top-right, bottom-right,
    ''' bottom-left and top-left corners, each a 90-degree arc in a box of twice the radius.
    ''' GraphicsPath joins consecutive segments with lines. Every coordinate is truncated to an
    ''' integer, and a radius of 0 adds the four edges only.
    ''' </summary>
    Public Sub AddRoundRect(ByVal gp As GraphicsPath, ByVal X As Double, ByVal Y As Double, ByVal width As Double, ByVal height As Double, ByVal radius As Double)
        gp.AddLine(CInt(Int(X + radius)), CInt(Int(Y)), CInt(Int(X + width - (radius * 2))), CInt(Int(Y)))
        If radius > 0 Then gp.AddArc(CInt(Int(X + width - (radius * 2))), CInt(Int(Y)), CInt(Int(radius * 2)), CInt(Int(radius * 2)), 270, 90)
        gp.AddLine(CInt(Int(X + width)), CInt(Int(Y + radius)), CInt(Int(X + width)), CInt(Int(Y + height - (radius * 2))))
        If radius > 0 Then gp.AddArc(CInt(Int(X + width - (radius * 2))), CInt(Int(Y + height - (radius * 2))), CInt(Int(radius * 2)), CInt(Int(radius * 2)), 0, 90)
        gp.AddLine(CInt(Int(X + width - (radius * 2))), CInt(Int(Y + height)), CInt(Int(X + radius)), CInt(Int(Y + height)))
        If radius > 0 Then gp.AddArc(CInt(Int(X)), CInt(Int(Y + height - (radius * 2))), CInt(Int(radius * 2)), CInt(Int(radius * 2)), 90, 90)
        gp.AddLine(CInt(Int(X)), CInt(Int(Y + height - (radius * 2))), CInt(Int(X)), CInt(Int(Y + radius)))
        If radius > 0 Then gp.AddArc(CInt(Int(X)), CInt(Int(Y)), CInt(Int(radius * 2)), CInt(Int(radius * 2)), 180, 90)
        gp.CloseFigure()

    End Sub
    ''' <summary>
    ''' Reads the start page from a project file. For ".xsc" it returns the text after the first
    ''' "FirstNode=" on a trimmed line; otherwise it returns the trimmed line after a line exactly
    ''' "GENERAL {". It returns "" when nothing matches or a read fails. The ".xsc" test is
    ''' case-sensitive, so ".XSC" takes the GENERAL branch. An error when opening the file is raised
    ''' before any Try and reaches the caller.
    ''' </summary>
    Private Function GetPageName(ByVal projectname As String) As String
        Dim sr = New IO.StreamReader(projectname, System.Text.Encoding.UTF8)
        If projectname.EndsWith(".xsc") Then

            Try
                While Not sr.EndOfStream
                    Dim strLine As String = sr.ReadLine.Trim
                    Dim pos = InStr(strLine, "FirstNode=")
                    If pos > 0 Then
                        ' InStr is 1-based and "FirstNode=" is 10 characters long. So
                        ' "FirstNode=.\index.htm" gives pos 1, and Mid from 11 returns
                        ' ".\index.htm".
                        Dim pageName As String = Mid(strLine, pos + 10)
                        sr.Close()
                        Return pageName
                    End If
                End While
                sr.Close()
            Catch ex As System.Exception
                sr.Close()
                Return ""
            End Try
        Else
            'look for general section
            Try
                While Not sr.EndOfStream
                    If sr.ReadLine.Trim = "GENERAL {" Then
                        ' If "GENERAL {" is the last line, ReadLine returns Nothing and Trim
                        ' throws; the Catch below then returns "".
                        Dim pageName As String = sr.ReadLine.Trim
                        sr.Close()
                        Return pageName
                    End If
                End While
                sr.Close()

            Catch ex As System.Exception
                sr.Close()
                Return ""
            End Try
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Turning synchronized browsing on also presses the compare toggle and moves the remote side
    ''' to the root, unless it is already there.
    ''' </summary>
    Private Sub butToggleSynchBrowsing_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles butToggleSynchBrowsing.PressedChanged
        If butToggleSynchBrowsing.Pressed Then
            butToggleDirCompare.Pressed = True
            If cboRemoteDir.Text <> "/" Then AttemptRemoteDirChange("/")

        End If
    End Sub

    ''' <summary>
    ''' Sets compareBool from the toggle and refreshes both file lists in either state. When
    ''' comparison turns on while the default mode is binary, the user is offered a switch to ASCII.
    ''' </summary>
    Private Sub butToggleDirCompare_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles butToggleDirCompare.PressedChanged
        If butToggleDirCompare.Pressed Then
            compareBool = True
            If g_ftpConfig.defTransferMode = RepresentationType.Binary Then
                Dim resu As MsgBoxResult = MsgBox("For better results, do you want to change the upload type de ASCII?",
                                                  CType(MsgBoxStyle.Question + MsgBoxStyle.YesNo, MsgBoxStyle), "")
                If resu = MsgBoxResult.Yes Then
                    g_ftpConfig.defTransferMode = RepresentationType.Ascii
                End If
            End If

        Else
            compareBool = False
        End If
        RefreshLocalFiles()
        RefreshRemoteFiles()
    End Sub
    ''' <summary>
    ''' Brings the main window to the front and closes the splash screen through Invoke on the form.
    ''' </summary>
    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetForegroundWindow(Handle)
        Me.Invoke(New Action(Sub()
                                 My.Application.SplashScreen.Close()
                             End Sub))

    End Sub

    Private Sub FormMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.WindowState = FormWindowState.Maximized
    End Sub

    ''' <summary>
    ''' Goes back to the previously visited local folder. _backed is set before CurrentDir changes,
    ''' so it is already set while that change is processed.
    ''' </summary>
    Private Sub butUpDirXP1_Click(sender As Object, e As EventArgs) Handles butUpDirXP1.Click
        If (_lastFolder.Count > 0) Then
            _backed = True
            LmSystemCombo1.CurrentDir = CStr(_lastFolder.Pop)
        End If

    End Sub

    Private Sub contextualBoutonRefreshLocal_Click_1(sender As Object, e As EventArgs) Handles contextualBoutonRefreshLocal.Click
        RefreshLocalFiles()

    End Sub

    Private Sub listLocal_Leave(sender As Object, e As EventArgs) Handles listLocal.Leave
        listLocal.SelectedItems.Clear()
    End Sub

    Private Sub listServer_Leave(sender As Object, e As EventArgs) Handles listServer.Leave
        listServer.SelectedItems.Clear()
    End Sub

    ''' <summary>
    ''' While connected, focusing or clicking the server list switches the ribbon to RibbonTabPage2;
    ''' the local list does the same for RibbonTabPage1.
    ''' </summary>
    Private Sub listServer_GotFocus(sender As Object, e As EventArgs) Handles listServer.GotFocus,
                                                                              listServer.MouseDown

        If Not RibbonFile.CurrentTabPage Is RibbonTabPage2 AndAlso CurrentlyConnected() Then
            RibbonFile.CurrentTabPage = RibbonTabPage2
        End If
    End Sub

    Private Sub list_MouseDown(sender As Object, e As MouseEventArgs) Handles listLocal.MouseDown, listServer.MouseDown
        ' Mono starts the label edit of a clicked selected item inside its mouse-down, and ends an
        ' edit that BeforeLabelEdit cancels with DoEvents, which handles the mouse-up too early and
        ' makes the click throw. While the click runs the edit is left to F2 and Rename.
        Dim list As ListView = CType(sender, ListView)
        list.LabelEdit = False
        ' BeginInvoke queues the re-enable behind the messages already pending, so it takes effect
        ' after the click has been handled.
        list.BeginInvoke(Sub() list.LabelEdit = True)
    End Sub

    Private Sub listLocal_GotFocus(sender As Object, e As EventArgs) Handles listLocal.MouseDown,
                                                                            listLocal.GotFocus

        If Not RibbonFile.CurrentTabPage Is RibbonTabPage1 AndAlso CurrentlyConnected() Then
            RibbonFile.CurrentTabPage = RibbonTabPage1
        End If
    End Sub

    ''' <summary>
    ''' Fills the remote path combo with each cumulative prefix and shows the full path. For
    ''' "/pub/www" the items are "/", "/pub" and "/pub/www". The first character is dropped without
    ''' a check, so the path must start with "/".
    ''' </summary>
    Private Sub UpdateRemoteBar(remotePath As String)
        cboRemoteDir.Items.Clear()
        Dim str As String = "/"
        Dim pos As Integer = 0
        Do Until pos = -1
            If str <> "/" Then str += "/"
            str += remotePath.Substring(0, pos)
            remotePath = remotePath.Remove(0, pos + 1)
            pos = remotePath.IndexOf("/", System.StringComparison.Ordinal)
            cboRemoteDir.Items.Add(str)
        Loop
        If str <> "/" Then
            cboRemoteDir.Items.Add(str & "/" & remotePath)
            cboRemoteDir.Text = str & "/" & remotePath
        ElseIf remotePath.Length > 0 Then
            cboRemoteDir.Items.Add(str & remotePath)
            cboRemoteDir.Text = str & remotePath
        Else
            cboRemoteDir.Text = str
        End If

        RefreshRemoteFiles()
    End Sub

    Private Sub cboRemoteDir_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cboRemoteDir.SelectionChangeCommitted
        ' The current folder is pushed before the change. On success it stays on the stack for the
        ' back button; on failure it is popped back into the combo text.
        _lastServerFolder.Push(multiXceed.GetCurrentFolder)
        Me.Cursor = Cursors.WaitCursor
        If multiXceed.SetCurrentFolder(cboRemoteDir.Text) Then
            UpdateRemoteBar(cboRemoteDir.Text)
        Else
            cboRemoteDir.Text = CStr(_lastServerFolder.Pop())
        End If
        Me.Cursor = DefaultCursor
    End Sub

    ''' <summary>
    ''' Returns 0 once the transfer has been aborted, so no prompt appears. Otherwise it returns the
    ''' Abort, Retry or Ignore result as an Integer.
    ''' </summary>
    Public Function DeleteFailure(fileName As String) As Integer
        If multiXceed.Aborted = True Then
            Return 0
        End If
        Return MsgBox(ResMan.GetString("remoteDeleteFailure") & " " & fileName, MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Exclamation)
    End Function

    Public Sub Disconnected()
        CheckControlContext()
    End Sub

    ''' <summary>
    ''' Shows the inner exception's message when there is one, and marshals to the UI thread when
    ''' called from another thread.
    ''' </summary>
    Public Sub Exception(ex As System.Exception)
        If InvokeRequired Then
            Invoke(New Action(Sub()
                                  If (ex.InnerException IsNot Nothing) Then
                                      ex = ex.InnerException
                                  End If
                                  MsgBox(ResMan.GetString("ExceptionMsg") & vbCrLf & ex.Message, MsgBoxStyle.Critical, "")
                              End Sub))
        Else

            If (ex.InnerException IsNot Nothing) Then
                ex = ex.InnerException
            End If
            MsgBox(ResMan.GetString("ExceptionMsg") & vbCrLf & ex.Message, MsgBoxStyle.Critical, "")

        End If
    End Sub

    Private Sub butUpDirRemoteXP1_Click(sender As Object, e As EventArgs) Handles butUpDirRemoteXP1.Click
        If (_lastServerFolder.Count > 0) Then
            Me.Cursor = Cursors.WaitCursor
            ' The folder is popped before the change is tried, so a failed change drops it from
            ' the stack and leaves the bar as it was.
            If (multiXceed.SetCurrentFolder(CStr(_lastServerFolder.Pop()))) Then

                UpdateRemoteBar(multiXceed.GetCurrentFolder)
            End If
            Me.Cursor = DefaultCursor
        End If

    End Sub

    Private Sub GlobalKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F1 opens help; F5 refreshes the local list and then the server list.
        If e.KeyCode = Keys.F1 Then
            Help_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F5 Then
            refresh_click(Nothing, Nothing)
            refreshServer_click(Nothing, Nothing)
        End If

    End Sub
    Private Sub listLocal_KeyDown(sender As Object, e As KeyEventArgs) Handles listLocal.KeyDown

        If e.KeyCode = Keys.A AndAlso e.Control Then
            ' MultiSelect is switched on before Ctrl+A selects every item, since selecting more
            ' than one item needs it.
            listLocal.MultiSelect = True
            For Each itm As ListViewItem In listLocal.Items
                itm.Selected = True
            Next
            CheckControlContext()
        ElseIf e.KeyCode = Keys.Delete Then
            delete_click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F2 Then
            rename_click(Nothing, Nothing)
        End If
    End Sub

    Private Sub listServer_KeyDown(sender As Object, e As KeyEventArgs) Handles listServer.KeyDown


        If e.KeyCode = Keys.A AndAlso e.Control Then
            listServer.MultiSelect = True
            For Each itm As ListViewItem In listServer.Items
                itm.Selected = True
            Next
            CheckControlContext()
        ElseIf e.KeyCode = Keys.Delete Then
            deleteServer_click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F2 Then
            renameServer_click(Nothing, Nothing)
        End If
    End Sub

    Private Sub ListViewRecent_ItemActivate(sender As Object, e As EventArgs) Handles ListViewRecent.ItemActivate
        OpenProject()
    End Sub

    Private Sub ListView1_ItemActivate(sender As Object, e As EventArgs) Handles ListView1.ItemActivate
        OpenProject()
    End Sub

    ''' <summary>
    ''' Disconnects any current session, then reads the selected project's lmftp.ini to find the
    ''' matching connection and connect to it. An item must be selected in the list of the active
    ''' tab; the OK button is enabled only when one is.
    ''' </summary>
    Private Sub OpenProject()
        Dim boolOpenConnection As Boolean = False
        If CurrentlyConnected() Then
            Disconnect(False, True)
        End If

        Dim currentItem As ListViewItem
        If ribTabControlOpen.SelectedTabPage.Name = ribTabControlOpen.TabPages(0).Name Then
            currentItem = ListViewRecent.SelectedItems(0)
        Else
            currentItem = ListView1.SelectedItems(0)
        End If

        ' Cuts the tagged path after its last slash or backslash, so "C:\Sites\A\site.xsc" becomes
        ' "C:\Sites\A\".
        Dim str As String = currentItem.Tag.ToString.Remove(currentItem.Tag.ToString.LastIndexOfAny("\/".ToCharArray()) + 1)
        currentProject = str
        Dim strFichini As String = str & "lmftp.ini"
        ' GetPrivateProfileString writes into a 250-character buffer and ends the value with
        ' Chr(0), which is cut off below.
        Dim strValeur As String = Space(250)
        Dim strSection As String = "Connection"
        Dim strKey As String = "DisplayName"
        Dim strDefault As String = ""
        GetPrivateProfileString(strSection, strKey, strDefault, strValeur, 250, strFichini)

        Dim connName As String = strValeur.Remove(strValeur.IndexOf(Chr(0).ToString(), System.StringComparison.Ordinal))
        If connName <> "" Then
            Dim i As Integer
            ' g_connections is 1-based. The loop keeps going after a match, so each connection
            ' with that display name is set up and connected in turn.
            For i = 1 To g_connections.Count
                Dim serveur As DALSATIXHostingServer = CType(g_connections.Item(i), DALSATIXHostingServer)
                If serveur.displayName = connName Then
                    ' An empty local folder defaults to the project's "Web" subfolder.
                    If serveur.localDir = "" Then serveur.localDir = str & "Web"

                    ' get remote directory
                    strValeur = Space(250)
                    strSection = "Connection"
                    strKey = "RemoteFolder"
                    strDefault = ""
                    GetPrivateProfileString(strSection, strKey, strDefault, strValeur, 250, strFichini)
                    serveur.remoteDir = FixRemoteDir(strValeur.Remove(strValeur.IndexOf(Chr(0).ToString(), System.StringComparison.Ordinal)))

                    ' If the connection fails, the ribbon shows the connection tab.
                    If EstablishConnection(serveur, True) = False Then
                        RibbonFile.CurrentTabPage = RibbonTabConnection
                    End If
                    BackstageView1.Hide()
                    boolOpenConnection = True
                End If
            Next
        End If
        ' No connection matched the display name in lmftp.ini, or the file gave none.
        If boolOpenConnection = False Then
            MsgBox(ResMan.GetString("noProjectFTP"), MsgBoxStyle.Exclamation)
        Else
            If Not CurrentlyConnected() Then RibbonFile.CurrentTabPage = RibbonTabConnection
            BackstageView1.Hide()
            If g_connections.Count = 0 Then AddConnection(True)
        End If
    End Sub
    Private Sub ListViewRecent_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewRecent.SelectedIndexChanged
        ' OK is enabled only when the recent tab is active and exactly one recent item is
        ' selected.
        If ribTabControlOpen.SelectedTabPage.Name = ribTabControlOpen.TabPages(0).Name And
     ListViewRecent.SelectedItems.Count = 1 Then
            ribButOpenOK.Enabled = True
        Else
            ribButOpenOK.Enabled = False
        End If


    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        ' The same rule for ListView1, which applies when any tab other than the first is active.
        If ribTabControlOpen.SelectedTabPage.Name <> ribTabControlOpen.TabPages(0).Name And
 ListView1.SelectedItems.Count = 1 Then
            ribButOpenOK.Enabled = True
        Else
            ribButOpenOK.Enabled = False
        End If

    End Sub

    Private Sub ribButOpenOK_Click(sender As Object, e As EventArgs) Handles ribButOpenOK.Click
        OpenProject()


    End Sub
End Class
