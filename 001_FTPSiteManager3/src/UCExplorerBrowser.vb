Imports System.IO

''' <summary>
''' The local folders as a tree: the documents folder and the drives, each folder read when it is
''' expanded. Picking a folder raises SelectionChanged with its path (Nothing when it no longer
''' exists); GetProjects then lists the website builder's project files in it.
''' </summary>
Public Class UCExplorerBrowser

    Public Event SelectionChanged(ByVal newFolder As String)

    Private m_selectedFolder As String
    Private m_folderImage As Integer
    Private m_iconExtractor As New LMFTPUtilWRP.CLMSystem

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' the temporary folder is a plain folder: its icon serves every sub-folder
        m_folderImage = AddImage(Path.GetTempPath(), "")
        Dim roots As New List(Of String)
        roots.Add(Environment.GetFolderPath(Environment.SpecialFolder.Personal))
        For Each drive As DriveInfo In DriveInfo.GetDrives()
            Select Case drive.DriveType
                Case DriveType.Fixed, DriveType.Removable, DriveType.Network, DriveType.CDRom
                    If drive.IsReady Then roots.Add(drive.RootDirectory.FullName)
            End Select
        Next
        For Each root As String In roots
            Dim displayName As String = ""
            Dim node As TreeNode = AddFolderNode(TreeView1.Nodes, root, AddImage(root, displayName))
            node.Text = displayName
        Next
    End Sub

    ''' <summary>
    ''' Full paths of the project files in the selected folder: the .xsc files and the files with a
    ''' "GENERAL {" section.
    ''' </summary>
    Public Function GetProjects() As String()
        Dim projects As New List(Of String)
        If m_selectedFolder Is Nothing Then Return projects.ToArray()
        Dim files As String()
        Try
            files = Directory.GetFiles(m_selectedFolder)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return projects.ToArray()
        End Try
        Array.Sort(files, StringComparer.OrdinalIgnoreCase)
        For Each file As String In files
            If file.EndsWith(".xsc") OrElse HasGeneralSection(file) Then
                projects.Add(file)
            End If
        Next
        Return projects.ToArray()
    End Function

    Private Shared Function HasGeneralSection(ByVal file As String) As Boolean
        Try
            For Each line As String In IO.File.ReadLines(file, System.Text.Encoding.UTF8)
                ' a NUL character means a binary file
                If line.IndexOf(ChrW(0)) >= 0 Then Return False
                If line.Trim = "GENERAL {" Then Return True
            Next
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
        End Try
        Return False
    End Function

    Private Function AddImage(ByVal folder As String, ByRef displayName As String) As Integer
        Dim hBitmap As Long
        m_iconExtractor.GetIconFromFilename(folder, 0, hBitmap, displayName)
        imgFolders.Images.Add(Bitmap.FromHbitmap(New IntPtr(hBitmap)))
        m_iconExtractor.DeleteBitmap(hBitmap)
        Return imgFolders.Images.Count - 1
    End Function

    ''' <summary>
    ''' A folder node gets an empty child so that it shows as expandable until it is read.
    ''' </summary>
    Private Function AddFolderNode(ByVal nodes As TreeNodeCollection, ByVal folder As String, ByVal imageIndex As Integer) As TreeNode
        Dim node As TreeNode = nodes.Add(Path.GetFileName(folder.TrimEnd("\"c, "/"c)))
        node.Tag = folder
        node.ImageIndex = imageIndex
        node.SelectedImageIndex = imageIndex
        node.Nodes.Add(New TreeNode())
        Return node
    End Function

    Private Sub TreeView1_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles TreeView1.BeforeExpand
        If e.Node.Nodes.Count <> 1 OrElse e.Node.Nodes(0).Tag IsNot Nothing Then Exit Sub
        e.Node.Nodes.Clear()
        Dim subFolders As String()
        Try
            subFolders = Directory.GetDirectories(CStr(e.Node.Tag))
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Exit Sub
        End Try
        Array.Sort(subFolders, StringComparer.OrdinalIgnoreCase)
        TreeView1.BeginUpdate()
        For Each subFolder As String In subFolders
            If (New DirectoryInfo(subFolder).Attributes And FileAttributes.Hidden) = 0 Then
                AddFolderNode(e.Node.Nodes, subFolder, m_folderImage)
            End If
        Next
        TreeView1.EndUpdate()
    End Sub

    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeView1.AfterSelect
        Dim folder As String = CStr(e.Node.Tag)
        If folder IsNot Nothing AndAlso Directory.Exists(folder) Then
            m_selectedFolder = folder
        Else
            m_selectedFolder = Nothing
        End If
        RaiseEvent SelectionChanged(m_selectedFolder)
    End Sub

End Class
