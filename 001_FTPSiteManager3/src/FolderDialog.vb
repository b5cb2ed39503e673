' Wraps the design-time folder browser so callers can show a folder picker with a description.
' Path then reads the directory the browser holds after a dialog call.
Imports System.Windows.Forms.Design

Public Class FolderDialog
    Inherits FolderNameEditor

    Private fDialog As New FolderNameEditor.FolderBrowser()

    Public Function Browse() As DialogResult
        Return DisplayDialog("select the dir")
    End Function

    Public Function DisplayDialog(ByVal strDescription As String) As DialogResult
        fDialog.Description = strDescription
        Return fDialog.ShowDialog()
    End Function

    Public ReadOnly Property Path() As String
        Get
            Return fDialog.DirectoryPath
        End Get
    End Property
End Class
