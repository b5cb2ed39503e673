Partial Class FormDeleteProgress
    Inherits DialogForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDeleteProgress))
        Me.butAbort = New System.Windows.Forms.Button()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'butAbort
        '
        resources.ApplyResources(Me.butAbort, "butAbort")
        Me.butAbort.Name = "butAbort"
        '
        'lblFile
        '
        resources.ApplyResources(Me.lblFile, "lblFile")
        Me.lblFile.Name = "lblFile"
        '
        'FormDeleteProgress
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.butAbort)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDeleteProgress"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents butAbort As Button
    Friend WithEvents lblFile As Label
End Class
