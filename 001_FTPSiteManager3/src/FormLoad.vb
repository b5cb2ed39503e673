''' <summary>
''' Splash screen that My.Application shows at start; FormMain_Load closes it.
''' </summary>
Public Class FormLoad

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' ResMan is set only by FormMain, which is created after the splash.
        lblName.Text = strings.RES_APPNAME
        lblVersion.Text = Application.ProductVersion
    End Sub

End Class
