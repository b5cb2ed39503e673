''' <summary>
''' An owner-drawn combo box for choosing a local location. It lists three fixed shell entries, the
''' folders on the user's and all-users desktops, the logical drives, and the step-by-step path down
''' to the current directory. Setting CurrentDir normalizes the path and raises SelectionChanging,
''' which may veto the change. It then rebuilds every row through RefreshComboItems and raises
''' SelectionChanged. User picks in the list go through ComboBox1_SelectedIndexChanged back into
''' that setter, and m_inCurrentDirFunction stops the rebuild's own selection changes from
''' re-entering it. imgSmallIcons keeps the three constructor icons at indexes 0 to 2, and each
''' rebuild trims everything after them and appends fresh icons whose indexes the rows store.
''' </summary>
Public Class LMSystemCombo

    ''' <summary>
    ''' These values double as positions in imgSmallIcons and permanentDisplayNames, so the
    ''' constructor must add the fixed icons in this order, and RefreshComboItems keeps exactly the
    ''' first three images.
    ''' </summary>
    Private Enum IMAGE_INDEXES
        IMG_DESKTOP
        IMG_MY_DOCUMENTS
        IMG_MY_COMPUTER
    End Enum

    ''' <summary>
    ''' Path-step entries get levels past FOLDER (FOLDER plus their depth), so a level also sets
    ''' indent depth and how ChangeToParentDir climbs.
    ''' </summary>
    Public Enum LM_ENTRY_LEVEL
        DESKTOP
        COMPUTER
        DRIVES
        FOLDER
    End Enum

    ''' <summary>
    ''' One list row: DrawItem reads the text, image index and level, while m_fullPath is matched
    ''' against m_currentDir to pick the selected row and is handed back to CurrentDir when the user
    ''' picks it. Normalizing it with FixDirBackSlash makes those string comparisons line up with
    ''' the normalized current directory.
    ''' </summary>
    Public Class LMSystemComboItem
        Inherits Object
        Public m_text As String
        Public m_imgIndex As Integer
        Public m_level As LM_ENTRY_LEVEL
        Public m_fullPath As String

        Public Sub New(ByVal text As String, ByVal imgIndex As Integer, ByVal level As LM_ENTRY_LEVEL, ByVal fullpath As String)
            m_text = text
            m_imgIndex = imgIndex
            m_level = level
            m_fullPath = FixDirBackSlash(fullpath)
        End Sub
    End Class


    ''' <summary>
    ''' Handlers receive the already normalized path and can set cancel to True to keep the old
    ''' directory; the list is rebuilt either way.
    ''' </summary>
    Public Event SelectionChanging(ByVal newSelection As String, ByRef cancel As Boolean)
    Public Event SelectionChanged()

    ''' <summary>
    ''' Virtual locations begin with "&lt;", which is what makes FixDirBackSlash pass them through
    ''' unchanged.
    ''' </summary>
    Public Const VD_DESKTOP As String = "<DESKTOP>"
    Public Const VD_MY_COMPUTER As String = "<MY.COMPUTER>"
    Public Const VD_MY_NETWORK_PLACES As String = "<MY.NETWORK.PLACES>"

    Private m_currentDir As String
    ''' <summary>
    ''' True only while the CurrentDir setter runs, so selection changes made by its rebuild do not
    ''' call the setter again.
    ''' </summary>
    Private m_inCurrentDirFunction As Boolean = False
    Private imgSmallIcons As New ImageList

    ''' <summary>
    ''' Shell display names for the three fixed rows, indexed by IMAGE_INDEXES and filled once in
    ''' the constructor.
    ''' </summary>
    Private permanentDisplayNames(2) As String

    Private m_iconExtractor As New LMFTPUtilWRP.CLMSystem

    Public Shared Function FixDirBackSlash(ByVal directory As String) As String
        ' Virtual locations pass through. Real paths other than the root "/" get a trailing "\" and
        ' an upper-case first letter, so "c:\temp" becomes "C:\temp\".
        If Mid(directory, 1, 1) = "<" Then
            Return directory
        Else
            Try
                ' For an empty string Len is 0, so this Mid call gets start 0 and throws; the
                ' empty Catch then returns the input unchanged.
                If Mid(directory, Len(directory), 1) <> "\" And directory <> "/" Then
                    directory = directory & "\"
                End If

                directory = UCase(Mid(directory, 1, 1)) & Mid(directory, 2)
            Catch
            End Try
            Return directory
        End If
    End Function

    Public Property CurrentDir() As String
        Get
            Return m_currentDir
        End Get
        Set(ByVal Value As String)
            ' Nothing selects the desktop entry.
            If Value Is Nothing Then
                Value = VD_DESKTOP
            End If

            m_inCurrentDirFunction = True

            Value = FixDirBackSlash(Value)
            Dim cancel As Boolean
            RaiseEvent SelectionChanging(Value, cancel)
            If cancel = True Then
                ' Even when vetoed, the rebuild re-selects the row for the unchanged m_currentDir,
                ' undoing the pick the user made in the list.
                RefreshComboItems()
                m_inCurrentDirFunction = False
            Else
                ' Stored before rebuilding because RefreshComboItems reads m_currentDir to add
                ' path steps and choose the selection; SelectionChanged fires only once the list
                ' matches.
                m_currentDir = Value
                RefreshComboItems()

                RaiseEvent SelectionChanged()

                m_inCurrentDirFunction = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Climbs one level based on the selected row's level: fixed entries and desktop folders go to
    ''' the desktop, drives go to My Computer, and the desktop does nothing. Path steps cut the
    ''' current directory at its last separator, so "C:\a\b\" drops its final "\" to "C:\a\b" and
    ''' then keeps "C:\a\". Taking the larger of the two separator positions lets "/"-style paths
    ''' climb too.
    ''' </summary>
    Public Sub ChangeToParentDir()
        Dim comboEntry As LMSystemComboItem
        comboEntry = Me.ComboBox1.SelectedItem

        Select Case comboEntry.m_level
            Case LM_ENTRY_LEVEL.COMPUTER
                Me.CurrentDir = LMSystemCombo.VD_DESKTOP
            Case LM_ENTRY_LEVEL.DRIVES
                Me.CurrentDir = LMSystemCombo.VD_MY_COMPUTER
            Case LM_ENTRY_LEVEL.FOLDER
                Me.CurrentDir = LMSystemCombo.VD_DESKTOP
            Case LM_ENTRY_LEVEL.DESKTOP
            Case Else
                Dim tmpStr As String
                tmpStr = Mid(CurrentDir, 1, Len(CurrentDir) - 1)
                tmpStr = Mid(tmpStr, 1, Math.Max(InStrRev(tmpStr, "\"), InStrRev(tmpStr, "/")))
                Me.CurrentDir = tmpStr
        End Select
    End Sub

    ''' <summary>
    ''' The icon extractor fills displayName by reference, and the bitmap is appended to
    ''' imgSmallIcons. The returned index is that new last image, valid until the next rebuild trims
    ''' the list.
    ''' </summary>
    Private Function GetBitmap(ByVal itemName As String, ByRef displayName As String) As Integer

        Dim iconHandle As Long

        m_iconExtractor.GetIconFromFilename(itemName, 0, iconHandle, displayName)
        imgSmallIcons.Images.Add(Image.FromHbitmap(New IntPtr(iconHandle)))

        Return imgSmallIcons.Images.Count - 1
    End Function

    ''' <summary>
    ''' Rows are built in this order: the fixed rows, then desktop folders with any path steps below
    ''' them, then all-users desktop folders. Next come path steps under My Documents, inserted
    ''' after that row, and then drives, each followed by its path steps. Finally the row whose path
    ''' equals m_currentDir is selected, or row 0 if none matches.
    ''' </summary>
    Public Sub RefreshComboItems()

        ' Drops icons from the previous rebuild and keeps only the three fixed ones added by the
        ' constructor.
        While imgSmallIcons.Images.Count > 3
            imgSmallIcons.Images.RemoveAt(imgSmallIcons.Images.Count - 1)
        End While

        Me.ComboBox1.Items.Clear()

        Me.ComboBox1.Items.Add(New LMSystemComboItem(permanentDisplayNames(IMAGE_INDEXES.IMG_DESKTOP), IMAGE_INDEXES.IMG_DESKTOP, LM_ENTRY_LEVEL.DESKTOP, LMSystemCombo.VD_DESKTOP))

        ' My Documents gets COMPUTER level so ChangeToParentDir returns to the desktop; being a
        ' real path, it receives a trailing "\".
        Me.ComboBox1.Items.Add(New LMSystemComboItem(permanentDisplayNames(IMAGE_INDEXES.IMG_MY_DOCUMENTS), IMAGE_INDEXES.IMG_MY_DOCUMENTS, LM_ENTRY_LEVEL.COMPUTER, Environment.GetFolderPath(Environment.SpecialFolder.Personal)))

        Me.ComboBox1.Items.Add(New LMSystemComboItem(permanentDisplayNames(IMAGE_INDEXES.IMG_MY_COMPUTER), IMAGE_INDEXES.IMG_MY_COMPUTER, LM_ENTRY_LEVEL.COMPUTER, VD_MY_COMPUTER))

        Dim displayName As String = ""
        Dim desktopPath As String = FixDirBackSlash(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))

        ' With the Directory attribute, Dir also returns plain files, hence the GetAttr test
        ' below; it returns "" when the listing is exhausted.
        Dim strEntry As String = Dir(desktopPath & "*.*", FileAttribute.Directory)
        Dim driveImgIndex As String
        Dim entriesCnt As Integer

        While strEntry <> ""
            ' A failure on one entry, in GetAttr or icon extraction, skips only that entry.
            Try
                If CBool(GetAttr(desktopPath & strEntry) And FileAttribute.Directory) Then
                    driveImgIndex = GetBitmap(desktopPath & strEntry, displayName)

                    Me.ComboBox1.Items.Add(New LMSystemComboItem(displayName, driveImgIndex, LM_ENTRY_LEVEL.COMPUTER, desktopPath & strEntry))

                    ' Path steps are added only when the current directory lies inside this
                    ' desktop folder.
                    If (Not m_currentDir Is Nothing) AndAlso m_currentDir.StartsWith(desktopPath & strEntry & "\") Then
                        ' The rest of the path starts and ends with "\", so the split has empty
                        ' first and last parts. "\a\b\" gives {"", "a", "b", ""} and adds "...\a\"
                        ' then "...\a\b\", at levels 4 and 5.
                        Dim pathBrdns() As String = m_currentDir.Substring((desktopPath & strEntry).Length).Split("\")
                        Dim newPath As String = desktopPath & strEntry & "\"
                        Dim j As Int32
                        ' Starting at 1 and stopping one short of the upper bound skips the empty
                        ' first and last parts of the split.
                        For j = 1 To UBound(pathBrdns) - 1
                            newPath = FixDirBackSlash(newPath + pathBrdns(j))

                            driveImgIndex = GetBitmap(newPath, displayName)
                            Me.ComboBox1.Items.Add(New LMSystemComboItem(displayName, driveImgIndex, CType(LM_ENTRY_LEVEL.FOLDER + j, LM_ENTRY_LEVEL), newPath))
                        Next
                    End If
                End If

            Catch
            End Try

            ' Dir with no arguments continues the enumeration begun by the last pattern call.
            strEntry = Dir()
        End While

        Try
            Using shellFolders As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", False)
                ' The registry value has no trailing separator, so one is appended before entry
                ' names are joined to it.
                desktopPath = CType(shellFolders.GetValue("Common Desktop") + "\", String)
            End Using
            ' A new pattern restarts the enumeration, this time over the all-users desktop. Without
            ' one (Mono has none), strEntry stays "" and the loop below is skipped.
            strEntry = Dir(desktopPath & "*.*", FileAttribute.Directory)
        Catch
        End Try

        Dim driveIndex As Int32
        ' Repeats the desktop pass for the all-users desktop, again at COMPUTER level.
        While strEntry <> ""
            Try
                If CBool(GetAttr(desktopPath & strEntry) And FileAttribute.Directory) Then
                    driveImgIndex = GetBitmap(desktopPath & strEntry, displayName)

                    Me.ComboBox1.Items.Add(New LMSystemComboItem(displayName, driveImgIndex, LM_ENTRY_LEVEL.COMPUTER, desktopPath & strEntry))

                    If (Not m_currentDir Is Nothing) AndAlso m_currentDir.StartsWith(desktopPath & strEntry & "\") Then
                        Dim pathBrdns() As String = m_currentDir.Substring((desktopPath & strEntry).Length).Split("\")
                        Dim newPath As String = desktopPath & strEntry & "\"
                        For driveIndex = 1 To UBound(pathBrdns) - 1
                            newPath = FixDirBackSlash(newPath + pathBrdns(driveIndex))

                            driveImgIndex = GetBitmap(newPath, displayName)
                            Me.ComboBox1.Items.Add(New LMSystemComboItem(displayName, driveImgIndex, CType(LM_ENTRY_LEVEL.FOLDER + driveIndex, LM_ENTRY_LEVEL), newPath))
                        Next
                    End If
                End If
            Catch
            End Try

            strEntry = Dir()
        End While

        ' First selection pass over the rows added so far; a match here suppresses the My
        ' Documents and drive path steps below.
        For entriesCnt = 0 To Me.ComboBox1.Items.Count - 1
            If CType(Me.ComboBox1.Items(entriesCnt), LMSystemComboItem).m_fullPath = m_currentDir Then
                Me.ComboBox1.SelectedIndex = entriesCnt
                Exit For
            End If
        Next

        Dim drivesBrdns() As String
        Dim newDrivePath As String
        Dim brdnsCnt As Int32
        Dim maxRecurse As Int32
        ' Starting at 1 makes driveCnt 0 when no steps are added. After the loop, maxRecurse sits
        ' one past its last value, so driveCnt equals the number of inserted steps. For example,
        ' Documents plus "\a\b\" splits into four parts, inserts two steps at indexes 2 and 3, and
        ' ends with maxRecurse 3 and driveCnt 2.
        maxRecurse = 1
        If Me.ComboBox1.SelectedIndex = -1 And (Not m_currentDir Is Nothing) AndAlso m_currentDir.StartsWith(Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\") Then
            drivesBrdns = m_currentDir.Substring(Environment.GetFolderPath(Environment.SpecialFolder.Personal).Length).Split("\")

            newDrivePath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\"

            For maxRecurse = 1 To UBound(drivesBrdns) - 1
                newDrivePath = FixDirBackSlash(newDrivePath + drivesBrdns(maxRecurse))

                driveImgIndex = GetBitmap(newDrivePath, displayName)
                ' Inserting at 1 + maxRecurse places the steps in order right after My Documents
                ' at index 1, ahead of My Computer.
                Me.ComboBox1.Items.Insert(1 + maxRecurse, _
                    New LMSystemComboItem(displayName, driveImgIndex, CType(LM_ENTRY_LEVEL.FOLDER + maxRecurse, LM_ENTRY_LEVEL), newDrivePath))
            Next
        End If

        Dim strHdEntry As String
        Dim logicalDrives As String()

        ' Drives start at index 3 plus the number of My Documents steps, directly after My
        ' Computer and before the desktop folders.
        Dim driveCnt As Int32 = maxRecurse - 1

        logicalDrives = System.IO.Directory.GetLogicalDrives()

        For driveIndex = 0 To logicalDrives.Length - 1
            strHdEntry = logicalDrives(driveIndex)

            driveImgIndex = GetBitmap(strHdEntry, displayName)

            ' Each drive goes after the previous drive and its path steps, which keeps
            ' GetLogicalDrives order.
            Me.ComboBox1.Items.Insert(3 + driveCnt, _
                New LMSystemComboItem(displayName, driveImgIndex, LM_ENTRY_LEVEL.DRIVES, strHdEntry))
            driveCnt = driveCnt + 1

            ' Runs only if the first selection pass found no row and there is a current directory.
            If Me.ComboBox1.SelectedIndex = -1 And m_currentDir <> "" Then
                ' Matches the drive root, such as "C:\" or "/", but not the root itself. "C:\a\b\"
                ' leaves "a\b\", split to {"a", "b", ""}, the loop stops at the trailing empty part,
                ' and the steps get levels 4 and 5.
                If UCase(Mid(m_currentDir, 1, Len(strHdEntry))) = strHdEntry And UCase(m_currentDir) <> strHdEntry Then
                    Dim subpathBrdns() As String = m_currentDir.Substring(Len(strHdEntry)).Split("\")
                    Dim newSubDrivePath As String = strHdEntry

                    For brdnsCnt = 0 To UBound(subpathBrdns)
                        If subpathBrdns(brdnsCnt) = "" Then
                            Exit For
                        End If
                        newSubDrivePath = FixDirBackSlash(newSubDrivePath + subpathBrdns(brdnsCnt))

                        driveImgIndex = GetBitmap(newSubDrivePath, displayName)

                        Me.ComboBox1.Items.Insert(3 + driveCnt, _
                            New LMSystemComboItem(displayName, driveImgIndex, CType(LM_ENTRY_LEVEL.FOLDER + 1 + brdnsCnt, LM_ENTRY_LEVEL), newSubDrivePath))
                        driveCnt = driveCnt + 1
                    Next
                End If
            End If
        Next

        ' Second pass: now that all path steps exist, select the row whose path equals
        ' m_currentDir.
        For entriesCnt = 0 To Me.ComboBox1.Items.Count - 1
            Dim itemData As LMSystemComboItem = CType(Me.ComboBox1.Items(entriesCnt), LMSystemComboItem)
            If m_currentDir = itemData.m_fullPath Then
                Me.ComboBox1.SelectedIndex = entriesCnt
                Exit For
            End If
        Next

        ' Falls back to the desktop row when nothing matches, for example in the constructor where
        ' m_currentDir is still Nothing.
        If Me.ComboBox1.SelectedIndex = -1 Then
            Me.ComboBox1.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Keeps the inner combo filling the control's width, and sizes the control to the combo's
    ''' height.
    ''' </summary>
    Private Sub LMSystemCombo_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Height = ComboBox1.Height
        ComboBox1.Left = 0
        ComboBox1.Top = 0
        ComboBox1.Width = Me.Width
    End Sub

    ''' <summary>
    ''' Owner draw: in the drop-down each row is indented 10 pixels per level (a DRIVES row at level
    ''' 2 sits 20 pixels in), while the closed box has no indent. The icon is drawn 2 pixels past
    ''' the margin and the text after the icon width plus 5. The highlight covers only the measured
    ''' text, not the whole row.
    ''' </summary>
    Private Sub ComboBox1_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ComboBox1.DrawItem
        If e.Index <> -1 Then
            Dim itemStr As LMSystemComboItem = CType(Me.ComboBox1.Items(e.Index), LMSystemComboItem)
            ' The masked flag converts to True whenever it is nonzero.
            Dim isSelected As Boolean = CType(e.State And DrawItemState.Selected, Boolean)
            Dim isInDropDown As Boolean = Not CType(e.State And DrawItemState.ComboBoxEdit, Boolean)

            Dim msg1 As String

            ' The closed box shows the full path for FOLDER level and deeper, and the display name
            ' otherwise.
            If Not isInDropDown And Not itemStr.m_level < LM_ENTRY_LEVEL.FOLDER Then
                msg1 = itemStr.m_fullPath
            Else
                msg1 = itemStr.m_text
            End If

            Dim itemMargin As Int32
            If Not isInDropDown Then
                itemMargin = 0
            Else
                itemMargin = itemStr.m_level * 10
            End If
            Dim textSize As SizeF = e.Graphics.MeasureString(msg1, Me.ComboBox1.Font)

            Dim r1 As Rectangle = New Rectangle(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)

            ' A disabled combo draws its rows on the Control background; the Enabled property
            ' refreshes the control so this takes effect.
            If Me.ComboBox1.Enabled Then
                e.Graphics.FillRectangle(SystemBrushes.Window, r1)
            Else
                e.Graphics.FillRectangle(SystemBrushes.Control, r1)
            End If

            Dim br As Brush
            If isSelected Then
                br = SystemBrushes.HighlightText
            Else
                br = SystemBrushes.ControlText
            End If

            If isSelected Then
                r1 = New Rectangle(itemMargin + e.Bounds.Left + Me.imgSmallIcons.ImageSize.Width + 5, e.Bounds.Top + 1, CInt(textSize.Width), CInt(textSize.Height))
                e.Graphics.FillRectangle(SystemBrushes.Highlight, r1)
            End If
            e.Graphics.DrawImage(Me.imgSmallIcons.Images(itemStr.m_imgIndex), itemMargin + e.Bounds.Left + 2, e.Bounds.Top)

            e.Graphics.DrawString(msg1, Me.ComboBox1.Font, br, itemMargin + e.Bounds.Left + Me.imgSmallIcons.ImageSize.Width + 5, e.Bounds.Top + 1)
        End If
    End Sub

    ''' <summary>
    ''' Routes user picks through the CurrentDir setter so SelectionChanging can veto them, but not
    ''' while the setter's own rebuild is changing the selection.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If Not m_inCurrentDirFunction Then
            Dim selectedItem As LMSystemComboItem = Me.ComboBox1.Items(Me.ComboBox1.SelectedIndex)
            Me.CurrentDir = selectedItem.m_fullPath
        End If
    End Sub

    ''' <summary>
    ''' Loads the three fixed icons and names in IMAGE_INDEXES order, which RefreshComboItems relies
    ''' on, then builds the initial list with no current directory.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        Dim iconHandle As Long
        Dim permanentDisplayName As String = ""

        imgSmallIcons.ColorDepth = ColorDepth.Depth32Bit
        ' 16-by-16 images match the icon width DrawItem uses to offset the text.
        imgSmallIcons.ImageSize = New Size(16, 16)
        ' White pixels in the extracted bitmaps are drawn as transparent.
        imgSmallIcons.TransparentColor = Color.FromArgb(255, 255, 255)

        m_iconExtractor.GetIconFromCLSID(0, 0, iconHandle, permanentDisplayName)
        imgSmallIcons.Images().Add(Image.FromHbitmap(New IntPtr(iconHandle)))
        permanentDisplayNames(IMAGE_INDEXES.IMG_DESKTOP) = permanentDisplayName

        m_iconExtractor.GetIconFromCLSID(5, 0, iconHandle, permanentDisplayName)
        imgSmallIcons.Images().Add(Image.FromHbitmap(New IntPtr(iconHandle)))
        permanentDisplayNames(IMAGE_INDEXES.IMG_MY_DOCUMENTS) = permanentDisplayName

        m_iconExtractor.GetIconFromCLSID(17, 0, iconHandle, permanentDisplayName)
        imgSmallIcons.Images().Add(Image.FromHbitmap(New IntPtr(iconHandle)))
        permanentDisplayNames(IMAGE_INDEXES.IMG_MY_COMPUTER) = permanentDisplayName

        RefreshComboItems()

    End Sub

    ''' <summary>
    ''' Shadows the base property so only the inner combo is toggled, and Refresh redraws its rows
    ''' with the matching background.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean

        Get
            Return Me.ComboBox1.Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.ComboBox1.Enabled = value
            Me.ComboBox1.Refresh()
        End Set
    End Property

End Class
