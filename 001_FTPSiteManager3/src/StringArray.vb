''' <summary>
''' Splits text into trimmed lines and offers a case-insensitive search for the first line
''' containing a tag, plus extraction of the value after a colon.
''' </summary>
Public Class StringArray : Inherits ArrayList
    Public Sub New(ByVal buff As String)
        Dim st As String() = buff.Split(Chr(10))
        For Each line As String In st
            Add(line.Trim)
        Next
    End Sub

    Public Function LocateTag(ByVal tag As String) As Integer
        Return LocateTag(tag, 0)
    End Function

    Public Function LocateTag(ByVal tag As String, ByVal start As Integer) As Integer
        Dim i As Integer
        For i = start To Count - 1
            If Me(i).ToString.ToUpper.Contains(tag.ToUpper) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Function ParseValue(ByVal tag As String) As String
        Dim i As Integer = tag.IndexOf(":")
        If i = -1 Then Return ""
        ' Takes everything after the first colon, so for the line "name": "abc", the result is
        ' abc.
        Return tag.Substring(i + 1).Trim(" "c, Chr(34), ","c)
    End Function
End Class
