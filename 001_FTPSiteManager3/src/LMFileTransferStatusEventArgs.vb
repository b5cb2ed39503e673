''' <summary>
''' Event data for one file transfer's progress: bytes moved, rate, total, percent and remote file
''' name.
''' </summary>
Public Class LMFileTransferStatusEventArgs
    Inherits EventArgs

    Public Property BytesTransferred As Long
    Public Property BytesPerSecond As Long
    Public Property BytesTotal As Long
    Public Property BytesPercent As Long
    Public Property RemoteFileName As String
End Class
