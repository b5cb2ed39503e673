' Stand-in for Xceed SSH's SFtpSession, SFtpFolder and SFtpFile (Xceed.SSH.Client), which can't be had. A session
' is one SSH.NET SftpClient; folders and files are paths on it. The program roots every remote path at the login
' folder, which it shows as "/": "", "." and "/" are that folder, and "./x", "/x", "//x", "x" and "x\y" lie below it.
Imports System.IO
Imports System.Threading
Imports Renci.SshNet
Imports Renci.SshNet.Sftp
Imports Xceed.FileSystem

Namespace SSH.Client

    Public Class SFtpSession
        Friend ReadOnly Client As SftpClient

        Public Sub New(sshClient As SSHClient)
            Client = sshClient.OpenSftpClient()
        End Sub

        Public Property TraceWriter As TextWriter

        ''' <summary>Seconds an SFTP request waits for the server's answer.</summary>
        Public WriteOnly Property Timeout As Integer
            Set(value As Integer)
                Client.OperationTimeout = TimeSpan.FromSeconds(value)
            End Set
        End Property

        Friend Sub Trace(text As String)
            Dim writer = TraceWriter
            If writer Is Nothing Then
                Return
            End If
            Try
                SyncLock writer
                    writer.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss ") & text)
                    writer.Flush()
                End SyncLock
            Catch
            End Try
        End Sub

        ''' <summary>The path relative to the login folder with "/" between names, "." for the login folder itself.</summary>
        Friend Shared Function Resolve(path As String) As String
            Dim names = path.Replace("\"c, "/"c).Split("/"c).Where(Function(n) n <> "" AndAlso n <> ".").ToArray()
            Return If(names.Length = 0, ".", String.Join("/", names))
        End Function

        Friend Sub Rename(path As String, newName As String)
            Dim target = path.Substring(0, path.LastIndexOf("/"c) + 1) & newName
            Trace("RENAME " & path & " " & target)
            Client.RenameFile(path, target)
        End Sub
    End Class

    Public Class SFtpFolder
        Inherits AbstractFolder
        Private ReadOnly _path As String
        Private _attributes As SftpFileAttributes

        Public Sub New(session As SFtpSession, path As String)
            Me.New(session, SFtpSession.Resolve(path), Nothing, Nothing)
        End Sub

        Friend Sub New(session As SFtpSession, path As String, name As String, attributes As SftpFileAttributes)
            MyBase.New(If(name, path.Substring(path.LastIndexOf("/"c) + 1)))
            Me.Session = session
            _path = path
            _attributes = attributes
        End Sub

        Public ReadOnly Property Session As SFtpSession

        Public Overrides ReadOnly Property Exists As Boolean
            Get
                Return Session.Client.Exists(_path)
            End Get
        End Property

        Public Overrides ReadOnly Property LastWriteDateTime As Date
            Get
                If _attributes Is Nothing Then
                    _attributes = Session.Client.GetAttributes(_path)
                End If
                Return _attributes.LastWriteTime
            End Get
        End Property

        Public Overrides Sub Create()
            Session.Trace("MKDIR " & _path)
            Session.Client.CreateDirectory(_path)
        End Sub

        Public Overrides Sub Delete()
            Session.Trace("RMDIR " & _path)
            Session.Client.DeleteDirectory(_path)
        End Sub

        Public Overrides Sub SetName(events As FileSystemEvents, userData As Object, newName As String)
            Session.Rename(_path, newName)
        End Sub

        ''' <summary>The file or folder named (a name or a relative path) need not exist.</summary>
        Public Overrides Function GetFile(name As String) As AbstractFile
            Return New SFtpFile(Session, SFtpSession.Resolve(_path & "/" & name), name, Nothing)
        End Function

        Public Overrides Function GetFolder(name As String) As AbstractFolder
            Return New SFtpFolder(Session, SFtpSession.Resolve(_path & "/" & name), name, Nothing)
        End Function

        Public Overrides Function GetFiles(recursive As Boolean) As AbstractFile()
            Dim files = List().Where(Function(f) f.IsRegularFile).Select(Function(f) New SFtpFile(Session, SFtpSession.Resolve(_path & "/" & f.Name), f.Name, f.Attributes))
            Return If(recursive, files.Concat(GetFolders(False).SelectMany(Function(d) d.GetFiles(True))), files).ToArray()
        End Function

        Public Overrides Function GetFolders(recursive As Boolean) As AbstractFolder()
            Dim folders = List().Where(Function(f) f.IsDirectory).Select(Function(f) New SFtpFolder(Session, SFtpSession.Resolve(_path & "/" & f.Name), f.Name, f.Attributes)).ToArray()
            Return If(recursive, folders.Concat(folders.SelectMany(Function(d) d.GetFolders(True))), folders).ToArray()
        End Function

        Private Function List() As IEnumerable(Of ISftpFile)
            Session.Trace("LIST " & _path)
            Return Session.Client.ListDirectory(_path).Where(Function(f) f.Name <> "." AndAlso f.Name <> "..")
        End Function
    End Class

    Public Class SFtpFile
        Inherits AbstractFile
        Private ReadOnly _path As String
        Private _attributes As SftpFileAttributes

        Friend Sub New(session As SFtpSession, path As String, name As String, attributes As SftpFileAttributes)
            MyBase.New(name)
            Me.Session = session
            _path = path
            _attributes = attributes
        End Sub

        Public ReadOnly Property Session As SFtpSession

        Public Overrides ReadOnly Property Exists As Boolean
            Get
                Return Session.Client.Exists(_path)
            End Get
        End Property

        Public Overrides ReadOnly Property LastWriteDateTime As Date
            Get
                Return Attributes().LastWriteTime
            End Get
        End Property

        Public Overrides ReadOnly Property Size As Long
            Get
                Return Attributes().Size
            End Get
        End Property

        Private Function Attributes() As SftpFileAttributes
            If _attributes Is Nothing Then
                _attributes = Session.Client.GetAttributes(_path)
            End If
            Return _attributes
        End Function

        Public Overrides Sub Create()
            Session.Trace("CREATE " & _path)
            Session.Client.Create(_path).Dispose()
        End Sub

        Public Overrides Sub Delete()
            Session.Trace("DELETE " & _path)
            Session.Client.DeleteFile(_path)
        End Sub

        Public Overrides Sub SetName(events As FileSystemEvents, userData As Object, newName As String)
            Session.Rename(_path, newName)
        End Sub

        ''' <summary>Downloads to a DiskFile.</summary>
        Public Overrides Sub CopyTo(events As FileSystemEvents, userData As Object, destination As FileSystemItem, replaceExisting As Boolean)
            ' Only a DiskFile is accepted as the destination in this stub, and any other item, a
            ' folder included, makes the cast throw. Xceed FileSystem's CopyTo also takes folders
            ' and other kinds of files as the destination.
            Transfer(CType(destination, DiskFile), False, events, replaceExisting)
        End Sub

        ''' <summary>
        ''' Copies between this file and a local one, blocking until done. Meanwhile ByteProgression is raised on this
        ''' thread about four times a second, and once at the end, with this remote file as the current item.
        ''' </summary>
        Friend Sub Transfer(local As DiskFile, upload As Boolean, events As FileSystemEvents, replace As Boolean)
            Dim connection = Session.Client
            Dim total = If(upload, New FileInfo(local.FullName).Length, Session.Client.GetAttributes(_path).Size)
            Dim done As Long = 0
            Dim progress As Action(Of ULong) = Sub(n) Interlocked.Exchange(done, CLng(n))
            Dim reported As Long = -1
            Dim report = Sub()
                             Dim n = Interlocked.Read(done)
                             If n = reported OrElse events Is Nothing Then
                                 Return
                             End If
                             reported = n
                             ' A failing handler must not end a copy whose bytes keep moving on SSH.NET's thread.
                             Try
                                 events.OnByteProgression(If(upload, CObj(local), Me), New ByteProgressionEventArgs(Me, If(upload, CType(Me, FileSystemItem), local), n, total))
                             Catch
                             End Try
                         End Sub
            Session.Trace(If(upload, "PUT ", "GET ") & _path & " " & local.FullName)
            Using stream = If(upload, File.OpenRead(local.FullName), New FileStream(local.FullName, If(replace, FileMode.Create, FileMode.CreateNew)))
                Dim work = If(upload, connection.BeginUploadFile(stream, _path, replace, Nothing, Nothing, progress), connection.BeginDownloadFile(_path, stream, Nothing, Nothing, progress))
                While Not work.AsyncWaitHandle.WaitOne(250)
                    report()
                End While
                If upload Then
                    connection.EndUploadFile(work)
                Else
                    connection.EndDownloadFile(work)
                End If
                ' SSH.NET's last callbacks may come after the end.
                total = stream.Length
                Interlocked.Exchange(done, total)
            End Using
            report()
        End Sub
    End Class

End Namespace
