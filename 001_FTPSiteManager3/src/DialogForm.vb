''' <summary>
''' Base of the dialogs that are shown with ShowDialog and end themselves with Hide, so that one
''' instance serves every batch. Under Mono, hiding a modal form ends ShowDialog but leaves its
''' owner disabled and the next ShowDialog shows nothing; ending the dialog through DialogResult
''' instead behaves as Windows does. The FormClosing that Mono raises for it is not passed on, as a
''' hide never was a close.
''' </summary>
Public Class DialogForm
    Inherits System.Windows.Forms.Form

    Private m_hiding As Boolean

    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        If value Then m_hiding = False
        If Not value AndAlso Me.Modal AndAlso Not m_hiding Then
            m_hiding = True
            Me.DialogResult = DialogResult.Cancel
            Return
        End If
        MyBase.SetVisibleCore(value)
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        If Not m_hiding Then MyBase.OnFormClosing(e)
    End Sub
End Class
