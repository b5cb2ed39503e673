' Dialog that collects a source directory, a destination directory and an optional date/time
' filter for a site upload, and remembers them in the registry between uses. The caller builds it
' with the main form, may call LoadPreviousDateTime and SetSourceDir, shows it, and then reads
' blnOkPressed once it hides. OK checks that the source directory exists before saving the values
' and setting the flag. Both OK and Cancel hide the form rather than close it, so the caller can
' still read its controls.
Option Explicit On

Imports FTPSiteManager3.Globals
Imports System.IO

Public Class FormUploadSite
    Inherits DialogForm

    ''' <summary>
    ''' This is the caller's only sign of the outcome; it becomes True only after validation passes
    ''' and the settings are saved.
    ''' </summary>
    Public blnOkPressed As Boolean = False
    Public m_frmmain As FormMain

    Public Sub New(ByVal frmmain As FormMain)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        m_frmmain = frmmain

        'Read in default registry values for source and destination directory 
        'These values are the last directory used.
        txtSourceDir.text = GetSetting("DALSATIX FTP Site Manager", "SiteUpload", "SrcDir", "")
        ' Only the directories are restored here; the date and time pickers are restored by
        ' LoadPreviousDateTime.
        txtDestDir.text = GetSetting("DALSATIX FTP Site Manager", "SiteUpload", "DestDir", "")
    End Sub

    Private Sub butOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOK.Click
        Dim dirinfo As DirectoryInfo

        If txtSourceDir.Text = "" Then
            MsgBox(ResMan.GetString("NoSourceDir"), MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If

        '----- Check if directory exists -----
        dirinfo = New DirectoryInfo(txtSourceDir.Text)

        If dirinfo.Exists = False Then
            MsgBox(ResMan.GetString("InvalidSourceDir"), MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If

        'Save previous values
        SaveSetting("DALSATIX FTP Site Manager", "SiteUpload", "LastDate", Format(dtDate.value, "yyyy-MM-dd 00:00:00"))
        SaveSetting("DALSATIX FTP Site Manager", "SiteUpload", "LastTime", Format(dtTime.value, "2000-01-01 HH:mm:ss"))
        SaveSetting("DALSATIX FTP Site Manager", "SiteUpload", "SrcDir", txtSourceDir.Text)
        SaveSetting("DALSATIX FTP Site Manager", "SiteUpload", "DestDir", txtDestDir.Text)

        blnOkPressed = True
        Me.Hide()
    End Sub

    Private Sub butCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCancel.Click
        blnOkPressed = False
        Me.Hide()
    End Sub

    Public Sub LoadPreviousDateTime()
        Dim strVal As String

        'Read previous values (from registry)
        dtDate.value = GetSetting("DALSATIX FTP Site Manager", "SiteUpload", "LastDate", Now)
        ' The saved strings are converted to dates implicitly, and Now is used when nothing was
        ' saved yet.
        dtTime.value = GetSetting("DALSATIX FTP Site Manager", "SiteUpload", "LastTime", Now)
        strVal = GetSetting("DALSATIX FTP Site Manager", "SiteUpload", "SrcDir", "")
        ' A non-empty saved directory overwrites any value set earlier by SetSourceDir.
        If strVal <> "" Then
            txtSourceDir.Text = strVal
        End If
        strVal = GetSetting("DALSATIX FTP Site Manager", "SiteUpload", "DestDir", "")
        If strVal <> "" Then
            txtDestDir.Text = strVal
        End If
    End Sub

    Public Sub SetSourceDir(ByVal dir As String)
        txtSourceDir.Text = dir
    End Sub

    Private Sub butBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butBrowse.Click
        Dim dlg As New FolderDialog
        dlg.DisplayDialog("Select directory")
        txtSourceDir.Text = dlg.Path
    End Sub

    Private Sub radByDateTime_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radByDateTime.CheckedChanged
        dtDate.Enabled = radByDateTime.Checked
        dtTime.Enabled = radByDateTime.Checked
    End Sub

    'Help dialog entry
    Private Sub HelpDlg()
        m_frmmain.OpenHelp(4)
    End Sub

    Private Sub ButHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButHelp.Click
        HelpDlg()
    End Sub

    Private Sub FormUploadSite_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        HelpDlg()
    End Sub

    ''' <summary>
    ''' Enter and Escape go to the button handlers, so Enter runs the same validation as OK;
    ''' returning True stops any further handling of the key.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            butCancel_Click(Nothing, Nothing)
            Return True
        End If
        If keyData = Keys.Enter Then
            butOK_Click(Nothing, Nothing)
            Return True
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function
End Class
