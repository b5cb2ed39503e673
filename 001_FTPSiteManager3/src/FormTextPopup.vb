''' <summary>
''' Prompts for a line of text: OK or Enter stores a non-empty entry and hides the form, while
''' Cancel or Esc hides it and sets canceled, so a caller checks canceled before reading
''' getnameText.
''' </summary>
Public Class FormTextPopup
    Inherits DialogForm

    Private m_frmMain As FormMain
    Public canceled As Boolean = False
    Private nameText As String = ""

    Public Function getnameText() As String
        Return nameText
    End Function

    Public Sub New(ByRef frmMain As FormMain)
        InitializeComponent()
        m_frmMain = frmMain

    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' listen for key events

        If keyData = Keys.Escape Then
            ' handle ESC screen

            buttonCancel_Click(Nothing, Nothing)

            ' Returning True marks the key as handled, so the base form does not process it again.
            Return True

        ElseIf keyData = Keys.Enter Then
            ' handle ENTER key
            buttonOk_Click(Nothing, Nothing)
            Return True

        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If

    End Function

    Private Sub buttonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOk.Click

        ' An empty box leaves the form open and nameText unchanged, so pressing Enter on empty
        ' input does nothing.
        If Me.textName.Text <> "" Then
            nameText = Me.textName.Text
            Me.Hide()
        End If

    End Sub

    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
        Me.Hide()
        canceled = True
    End Sub


End Class
