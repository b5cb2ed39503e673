''' <summary>
''' Prompts for how to handle a file that already exists, and the caller reads the public flags
''' after the form hides. OK clears the four choice flags and sets exactly one, from the first
''' checked radio button or skip if none is checked. Cancel sets canceled and clears action.
''' </summary>
Public Class FormFileAlreadyExists
    Private m_frmMain As FormMain
    Public canceled As Boolean = False
    Public action As Boolean = False
    Public overwriteNewer As Boolean = False
    Public overwrite As Boolean = False
    Public rename As Boolean = False
    Public skip As Boolean = False

    Public Sub New(ByRef frmMain As FormMain)
        InitializeComponent()
        m_frmMain = frmMain
    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        ' action is only ever set to True here, so it stays True on reuse even if the box is later
        ' unticked, until Cancel clears it.
        If Me.actionCheckbox.Checked = True Then
            action = True
        End If
        overwriteNewer = False
        overwrite = False
        rename = False
        skip = False

        If Me.overwriteNewerRadio.Checked = True Then
            overwriteNewer = True
        ElseIf Me.overwriteRadio.Checked = True Then
            overwrite = True
        ElseIf Me.renameRadio.Checked = True Then
            rename = True
        Else
            skip = True
        End If

        Me.Hide()
    End Sub

    Private Sub cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelBtn.Click
        canceled = True
        action = False

        Me.Hide()
    End Sub
End Class
