''' <summary>
''' Groups a serial and a key string; Dim makes both fields public.
''' </summary>
Friend Structure License
    Dim serial As String
    Dim [key] As String
End Structure
