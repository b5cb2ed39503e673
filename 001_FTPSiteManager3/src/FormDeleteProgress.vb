''' <summary>
''' Runs a delete on a background task when the form is first shown, calling the main form's
''' multiXceed.DeleteFiles with the collection and age filter from SetParameters, then hides itself.
''' SetParameters must be called before showing, or DeleteFiles gets Nothing. The abort button and a
''' user close both ask the main form to abort rather than closing the window.
''' </summary>
Public Class FormDeleteProgress

    Private m_frmMain As FormMain

    Private _col As Collection
    Private _olderThan As String

    Sub New(ByRef frmMain As FormMain)

        m_frmMain = frmMain
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub SetParameters(ByVal col As Collection, ByVal olderThan As String)
        _col = col
        _olderThan = olderThan
    End Sub


    ''' <summary>
    ''' Get returns Visible, not a stored flag, and Set acts only on True by hiding the form; False
    ''' is ignored.
    ''' </summary>
    Public Property DeleteComplete() As Boolean
        Get
            Return Me.Visible
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                Hide()
            End If
        End Set
    End Property


    Private Sub butAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAbort.Click
        m_frmMain.AbortFtpOperation(True)
    End Sub

    Private Sub FormDeleteProgress_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            ' Cancelling keeps the form open so the background delete can still hide it. Abort is
            ' requested only while the form is visible.
            e.Cancel = True

            If Me.Visible Then
                butAbort_Click(Nothing, Nothing)
            End If
        End If
    End Sub


    Private Async Sub FormDeleteProgress_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Await Task.Run(Sub()
                           Me.m_frmMain.multiXceed.DeleteFiles(_col, _olderThan)
                       End Sub)
        Me.Hide()
    End Sub
End Class
