''' <summary>
''' Plain data holder for one file entry's name, item type, size and date value, plus a flag marking
''' the entry as empty.
''' </summary>
Public Class LMRemoteFile
    Public Property IsEmpty() As Boolean
    Public Property Name() As String
    Public Property Type() As LMFtpItemType
    Public Property Size() As Long
    Public Property DateTime() As Object
End Class
