<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormRegLogin
#Region "Windows Form Designer generated code "
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormRegLogin))
		Me.Label6 = New System.Windows.Forms.Label
		Me.Label3 = New System.Windows.Forms.Label
		Me.TextSERIALNO1 = New System.Windows.Forms.TextBox
		Me.TextEmail = New System.Windows.Forms.TextBox
		Me.TextSERIALNO3 = New System.Windows.Forms.TextBox
		Me.Label5 = New System.Windows.Forms.Label
		Me.Label9 = New System.Windows.Forms.Label
		Me.TextSERIALNO2 = New System.Windows.Forms.TextBox
		Me.ButOK = New System.Windows.Forms.Button
		Me.ButCancel = New System.Windows.Forms.Button
		Me.Label1 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		resources.ApplyResources(Me.Label6, "Label6")
		Me.Label6.Name = "Label6"
		resources.ApplyResources(Me.Label3, "Label3")
		Me.Label3.Name = "Label3"
		resources.ApplyResources(Me.TextSERIALNO1, "TextSERIALNO1")
		Me.TextSERIALNO1.BackColor = System.Drawing.SystemColors.Window
		Me.TextSERIALNO1.Name = "TextSERIALNO1"
		resources.ApplyResources(Me.TextEmail, "TextEmail")
		Me.TextEmail.BackColor = System.Drawing.SystemColors.Window
		Me.TextEmail.Name = "TextEmail"
		resources.ApplyResources(Me.TextSERIALNO3, "TextSERIALNO3")
		Me.TextSERIALNO3.BackColor = System.Drawing.SystemColors.Window
		Me.TextSERIALNO3.Name = "TextSERIALNO3"
		resources.ApplyResources(Me.Label5, "Label5")
		Me.Label5.Name = "Label5"
		resources.ApplyResources(Me.Label9, "Label9")
		Me.Label9.Name = "Label9"
		resources.ApplyResources(Me.TextSERIALNO2, "TextSERIALNO2")
		Me.TextSERIALNO2.BackColor = System.Drawing.SystemColors.Window
		Me.TextSERIALNO2.Name = "TextSERIALNO2"
		resources.ApplyResources(Me.ButOK, "ButOK")
		Me.ButOK.Name = "ButOK"
		resources.ApplyResources(Me.ButCancel, "ButCancel")
		Me.ButCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.ButCancel.Name = "ButCancel"
		resources.ApplyResources(Me.Label1, "Label1")
		Me.Label1.Name = "Label1"
		resources.ApplyResources(Me, "$this")
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.ButOK)
		Me.Controls.Add(Me.ButCancel)
		Me.Controls.Add(Me.Label6)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.TextSERIALNO1)
		Me.Controls.Add(Me.TextEmail)
		Me.Controls.Add(Me.TextSERIALNO3)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me.Label9)
		Me.Controls.Add(Me.TextSERIALNO2)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FormRegLogin"
		Me.ShowInTaskbar = False
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Private components As System.ComponentModel.IContainer
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents TextSERIALNO1 As System.Windows.Forms.TextBox
	Friend WithEvents TextEmail As System.Windows.Forms.TextBox
	Friend WithEvents TextSERIALNO3 As System.Windows.Forms.TextBox
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents Label9 As System.Windows.Forms.Label
	Friend WithEvents TextSERIALNO2 As System.Windows.Forms.TextBox
	Friend WithEvents ButOK As System.Windows.Forms.Button
	Friend WithEvents ButCancel As System.Windows.Forms.Button
	Friend WithEvents Label1 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
#End Region
End Class
