' Stand-in for Xceed FileSystem's item types and events (Xceed.FileSystem), which can't be had: the members the
' program's SFTP side uses. DiskFile is a local path through System.IO; SFTP copies run in SSH.Client.SFtpFile.
Imports System.IO
Imports Xceed.SSH.Client

Namespace FileSystem

    Public MustInherit Class FileSystemItem
        Protected Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
        Public MustOverride ReadOnly Property Exists As Boolean
        Public MustOverride ReadOnly Property LastWriteDateTime As Date
        Public MustOverride Sub Create()
        Public MustOverride Sub Delete()
        Public MustOverride Sub SetName(events As FileSystemEvents, userData As Object, newName As String)
    End Class

    Public MustInherit Class AbstractFile
        Inherits FileSystemItem

        Protected Sub New(name As String)
            MyBase.New(name)
        End Sub

        Public MustOverride ReadOnly Property Size As Long
        Public MustOverride Sub CopyTo(events As FileSystemEvents, userData As Object, destination As FileSystemItem, replaceExisting As Boolean)
    End Class

    Public MustInherit Class AbstractFolder
        Inherits FileSystemItem

        Protected Sub New(name As String)
            MyBase.New(name)
        End Sub

        Public MustOverride Function GetFile(name As String) As AbstractFile
        Public MustOverride Function GetFolder(name As String) As AbstractFolder
        Public MustOverride Function GetFiles(recursive As Boolean) As AbstractFile()
        Public MustOverride Function GetFolders(recursive As Boolean) As AbstractFolder()
    End Class

    Public Class DiskFile
        Inherits AbstractFile
        Friend ReadOnly FullName As String

        Public Sub New(fullName As String)
            MyBase.New(Path.GetFileName(fullName))
            Me.FullName = fullName
        End Sub

        Public Overrides ReadOnly Property Exists As Boolean
            Get
                Return File.Exists(FullName)
            End Get
        End Property

        Public Overrides ReadOnly Property LastWriteDateTime As Date
            Get
                Return File.GetLastWriteTime(FullName)
            End Get
        End Property

        Public Overrides ReadOnly Property Size As Long
            Get
                Return New FileInfo(FullName).Length
            End Get
        End Property

        Public Overrides Sub Create()
            File.Create(FullName).Dispose()
        End Sub

        Public Overrides Sub Delete()
            File.Delete(FullName)
        End Sub

        Public Overrides Sub SetName(events As FileSystemEvents, userData As Object, newName As String)
            File.Move(FullName, Path.Combine(Path.GetDirectoryName(FullName), newName))
        End Sub

        ''' <summary>Uploads to an SFtpFile.</summary>
        Public Overrides Sub CopyTo(events As FileSystemEvents, userData As Object, destination As FileSystemItem, replaceExisting As Boolean)
            ' Only an SFtpFile is accepted as the destination in this stub, and any other item
            ' makes the cast throw. In Xceed FileSystem, a DiskFile can also be copied to other
            ' kinds of files and folders.
            CType(destination, SFtpFile).Transfer(Me, True, events, replaceExisting)
        End Sub
    End Class

    ''' <summary>
    ''' Only ByteProgression is declared here, and only SFtpFile.Transfer raises it. Xceed
    ''' FileSystem's FileSystemEvents also has item-level events such as ItemProgression and
    ''' ItemException, which no copy in this stub raises.
    ''' </summary>
    Public Class FileSystemEvents
        ''' <summary>Raised during a copy; the sender is the item copied from.</summary>
        Public Event ByteProgression(sender As Object, e As ByteProgressionEventArgs)

        Friend Sub OnByteProgression(sender As Object, e As ByteProgressionEventArgs)
            RaiseEvent ByteProgression(sender, e)
        End Sub
    End Class

    Public Class ByteProgressionEventArgs
        Inherits EventArgs

        Friend Sub New(currentItem As FileSystemItem, targetItem As FileSystemItem, processed As Long, total As Long)
            Me.CurrentItem = currentItem
            Me.TargetItem = targetItem
            CurrentFileBytes = New ByteCount(processed, total)
        End Sub

        Public ReadOnly Property CurrentItem As FileSystemItem
        Public ReadOnly Property TargetItem As FileSystemItem
        Public ReadOnly Property CurrentFileBytes As ByteCount

        Public Class ByteCount
            Friend Sub New(processed As Long, total As Long)
                Me.Processed = processed
                Me.Total = total
                Percent = If(total > 0, CInt(processed * 100 \ total), 100)
            End Sub

            Public ReadOnly Property Processed As Long
            Public ReadOnly Property Total As Long
            Public ReadOnly Property Percent As Integer
        End Class
    End Class

End Namespace
