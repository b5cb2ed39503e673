''' <summary>
''' Event data carrying one server reply: its numeric code and the text that came with it.
''' </summary>
Public Class LMReplyReceivedEventArgs
    Inherits EventArgs

    Public Property ReplyCode As Integer
    Public Property ReplyText As String
End Class
