' Handles any unhandled exception by showing a form built from it. Choosing Cancel there keeps the
' application running instead of letting it exit.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            Dim frm As New FormUnhandledException(e.Exception)
            If frm.ShowDialog() = DialogResult.Cancel Then
                e.ExitApplication = False
            End If
        End Sub

    End Class
End Namespace
