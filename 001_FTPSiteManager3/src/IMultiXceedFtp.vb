''' <summary>
''' Declares the operations a remote file-transfer client offers to callers: connecting, moving
''' through remote folders, listing, renaming, executing, and bulk upload, download and delete.
''' Folder operations report success as a Boolean, and bulk operations take a Collection of items.
''' Aborted is the only writable property; the other state properties are read-only.
''' </summary>
Public Interface IMultiXceedFtp
    ''' <summary>
    ''' The result pairs an integer with a string instead of a plain success flag.
    ''' </summary>
    Function Connect() As KeyValuePair(Of Integer, String)
    Function GetCurrentFolder() As String
    Function SetCurrentFolder(ByVal folder As String) As Boolean
    Function ChangeToParentFolder() As Boolean
    Function CreateFolder(ByVal newFolder As String) As Boolean
    Function GetFolderContents(ByVal folderMask As String) As List(Of LMRemoteFile)
    Function RenameFolder(ByVal fileName As String, ByVal newFileName As String) As Boolean
    Function RenameFile(ByVal fileName As String, ByVal newFileName As String) As Boolean
    ''' <summary>
    ''' ExecuteFile and SetConnectionAmount return Tasks, so callers must await them to see
    ''' completion or the result.
    ''' </summary>
    Function ExecuteFile(ByVal entry As Globals.DirEntry) As System.Threading.Tasks.Task(Of Boolean)
    Function SetConnectionAmount(ByVal count As Integer) As System.Threading.Tasks.Task
    Sub ListFolderContents(ByVal folderMask As String)
    Sub SetConnection(c As DALSATIXHostingServer)
    Sub Disconnect()
    Sub Abort()
    Sub ReceiveFile(ByVal remoteFileName As String, ByVal localFileName As String, ByVal entry As Globals.DirEntry)
    Sub UploadFiles(ByVal col As Microsoft.VisualBasic.Collection, ByVal renames As System.Collections.Generic.Dictionary(Of String, String))
    Sub DownloadFiles(ByVal col As Microsoft.VisualBasic.Collection, ByVal renames As System.Collections.Generic.Dictionary(Of String, String), localDir As String)
    ''' <summary>
    ''' olderThan is passed as text, not as a date.
    ''' </summary>
    Sub DeleteFiles(ByVal col As Microsoft.VisualBasic.Collection, olderThan As String)
    Sub Dropped()
    ReadOnly Property IsConnected As Boolean
    ReadOnly Property IsBusy As Boolean
    Property Aborted As Boolean
    ReadOnly Property GetMainConnection As Integer
    ReadOnly Property ServerAddress As String
End Interface
