' Handles the main form's first activation, which sets focus and loads the skin theme once, plus
' the Help button, which opens a link read from resources, and the About button, which shows a
' modal dialog with the application's version.
Imports Xceed.Ftp
Imports Xceed.FileSystem
Imports System.Drawing.Printing

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "Form Events"
    Private Sub FormMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Static keeps this flag across calls, so focus and theme setup run only on the first
        ' activation, not each time the form regains focus.
        Static firstTime As Boolean = True
        If firstTime Then
            GiveLocalFocus()
            firstTime = False
            ' Initialize the theme
            Elegant.Ui.SkinManager.LoadEmbeddedTheme(CType(8, Elegant.Ui.EmbeddedTheme), CType(17, Elegant.Ui.Product))
            Elegant.Ui.SkinManager.LoadEmbeddedTheme(CType(8, Elegant.Ui.EmbeddedTheme), CType(4097, Elegant.Ui.Product))
            Elegant.Ui.SkinManager.LoadEmbeddedTheme(CType(8, Elegant.Ui.EmbeddedTheme), CType(1, Elegant.Ui.Product))
        End If

    End Sub

#End Region

    Private Sub Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butHelp.Click
        ' The link comes from the resource manager under the key HelpLink.
        LMFTPUtilWRP.CLMSystem.OpenURL(ResMan.GetString("HelpLink"))
    End Sub

    Private Sub butAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAbout.Click
        Dim formAbout As FormAbout = New FormAbout
        formAbout.m_Version = Application.ProductVersion
        formAbout.m_ServicePack = "0"
        ' Shown modally with this form as owner, so the main form waits until the dialog closes.
        formAbout.ShowDialog(Me)
    End Sub


End Class
