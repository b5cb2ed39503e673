Option Explicit On

''' <summary>
''' Stays above other windows and shows no control box or icon.
''' </summary>
Public Class FormWait

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


End Class
