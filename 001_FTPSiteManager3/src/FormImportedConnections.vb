''' <summary>
''' Lists connection objects with their domain and remote directory so the user can pick one. The
''' dialog closes with DialogResult OK or Cancel.
''' </summary>
Public Class FormImportedConnections
    Sub New(ByVal connections As ArrayList)
        InitializeComponent()

        ' Every element must be an DALSATIXHostingServer, or the For Each conversion throws. Tag
        ' keeps the object so the chosen item can be read back.
        For Each oSite As DALSATIXHostingServer In connections
            Dim li As ListViewItem = Me.ListView1.Items.Add(oSite.domain)
            li.SubItems.Add(oSite.remoteDir)
            li.Tag = oSite
        Next

    End Sub

    Private Sub ButOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButOK.Click
        ' On a form shown with ShowDialog, setting DialogResult closes it and returns that value
        ' to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub ButQuit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButQuit.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        ' A double-click counts as OK only with exactly one item selected, the same rule that
        ' enables ButOK below.
        If Me.ListView1.SelectedItems.Count = 1 Then ButOK_Click(Nothing, Nothing)
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        If Me.ListView1.SelectedItems.Count = 1 Then
            Me.ButOK.Enabled = True
        Else
            Me.ButOK.Enabled = False
        End If
    End Sub
End Class
