''' <summary>
''' Shows the program's name, its version and its service pack; the caller sets m_Version and
''' m_ServicePack before ShowDialog.
''' </summary>
Public Class FormAbout

    Public m_Version As String
    Public m_ServicePack As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub FormAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblName.Text = ResMan.GetString("RES_APPNAME")
        Me.Text = lblName.Text
        lblVersion.Text = "Version " & m_Version & "  SP " & m_ServicePack
    End Sub

End Class
