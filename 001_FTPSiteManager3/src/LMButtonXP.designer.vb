Imports System.ComponentModel
Partial Class LMButtonXP
    Inherits System.Windows.Forms.PictureBox

    'Control overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents PictureBoxBackGround24 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxBackGround31 As System.Windows.Forms.PictureBox

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(LMButtonXP))
        Me.PictureBoxBackGround24 = New System.Windows.Forms.PictureBox()
        Me.PictureBoxBackGround31 = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        '
        'PictureBoxBackGround24
        '
        Me.PictureBoxBackGround24.Image = CType(resources.GetObject("PictureBoxBackGround24.Image"), System.Drawing.Bitmap)
        Me.PictureBoxBackGround24.Location = New System.Drawing.Point(54, 43)
        Me.PictureBoxBackGround24.Name = "PictureBoxBackGround24"
        Me.PictureBoxBackGround24.Size = New System.Drawing.Size(104, 48)
        Me.PictureBoxBackGround24.TabIndex = 1
        Me.PictureBoxBackGround24.TabStop = False
        '
        'PictureBoxBackGround31
        '
        Me.PictureBoxBackGround31.Image = CType(resources.GetObject("PictureBoxBackGround31.Image"), System.Drawing.Bitmap)
        Me.PictureBoxBackGround31.Location = New System.Drawing.Point(68, 83)
        Me.PictureBoxBackGround31.Name = "PictureBoxBackGround31"
        Me.PictureBoxBackGround31.Size = New System.Drawing.Size(104, 48)
        Me.PictureBoxBackGround31.TabIndex = 1
        Me.PictureBoxBackGround31.TabStop = False
        '
        'LMButtonXP
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.PictureBoxBackGround24})
        Me.Size = New System.Drawing.Size(24, 30)
        Me.ResumeLayout(False)

    End Sub

End Class
