<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSubDomain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSubDomain))
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.txtSubDomain = New System.Windows.Forms.TextBox()
    Me.ButOK = New System.Windows.Forms.Button()
    Me.butCancel = New System.Windows.Forms.Button()
    Me.linklabelMoreInfo = New System.Windows.Forms.LinkLabel()
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.Panel2 = New System.Windows.Forms.Panel()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.txtFirstName = New System.Windows.Forms.TextBox()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.txtLastName = New System.Windows.Forms.TextBox()
    Me.txtEmail = New System.Windows.Forms.TextBox()
    Me.Label10 = New System.Windows.Forms.Label()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.Label7 = New System.Windows.Forms.Label()
    Me.butRequestCode = New System.Windows.Forms.Button()
    Me.txtCode = New System.Windows.Forms.TextBox()
    Me.Label9 = New System.Windows.Forms.Label()
    Me.GroupBox1 = New System.Windows.Forms.GroupBox()
    Me.GroupBox2 = New System.Windows.Forms.GroupBox()
    Me.Panel1.SuspendLayout
    Me.Panel2.SuspendLayout
    Me.GroupBox1.SuspendLayout
    Me.GroupBox2.SuspendLayout
    Me.SuspendLayout
    '
    'Label2
    '
    resources.ApplyResources(Me.Label2, "Label2")
    Me.Label2.Name = "Label2"
    '
    'Label3
    '
    resources.ApplyResources(Me.Label3, "Label3")
    Me.Label3.Name = "Label3"
    '
    'Label4
    '
    resources.ApplyResources(Me.Label4, "Label4")
    Me.Label4.Name = "Label4"
    '
    'txtSubDomain
    '
    resources.ApplyResources(Me.txtSubDomain, "txtSubDomain")
    Me.txtSubDomain.Name = "txtSubDomain"
    '
    'ButOK
    '
    resources.ApplyResources(Me.ButOK, "ButOK")
    Me.ButOK.Name = "ButOK"
    Me.ButOK.UseVisualStyleBackColor = true
    '
    'butCancel
    '
    resources.ApplyResources(Me.butCancel, "butCancel")
    Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.butCancel.Name = "butCancel"
    Me.butCancel.UseVisualStyleBackColor = true
    '
    'linklabelMoreInfo
    '
    resources.ApplyResources(Me.linklabelMoreInfo, "linklabelMoreInfo")
    Me.linklabelMoreInfo.Name = "linklabelMoreInfo"
    Me.linklabelMoreInfo.TabStop = true
    '
    'Panel1
    '
    resources.ApplyResources(Me.Panel1, "Panel1")
    Me.Panel1.Controls.Add(Me.Panel2)
    Me.Panel1.Name = "Panel1"
    '
    'Panel2
    '
    resources.ApplyResources(Me.Panel2, "Panel2")
    Me.Panel2.Controls.Add(Me.butCancel)
    Me.Panel2.Controls.Add(Me.ButOK)
    Me.Panel2.Name = "Panel2"
    '
    'Label6
    '
    resources.ApplyResources(Me.Label6, "Label6")
    Me.Label6.Name = "Label6"
    '
    'txtFirstName
    '
    resources.ApplyResources(Me.txtFirstName, "txtFirstName")
    Me.txtFirstName.Name = "txtFirstName"
    '
    'Label1
    '
    resources.ApplyResources(Me.Label1, "Label1")
    Me.Label1.Name = "Label1"
    '
    'txtLastName
    '
    resources.ApplyResources(Me.txtLastName, "txtLastName")
    Me.txtLastName.Name = "txtLastName"
    '
    'txtEmail
    '
    resources.ApplyResources(Me.txtEmail, "txtEmail")
    Me.txtEmail.Name = "txtEmail"
    '
    'Label10
    '
    resources.ApplyResources(Me.Label10, "Label10")
    Me.Label10.Name = "Label10"
    '
    'Label5
    '
    resources.ApplyResources(Me.Label5, "Label5")
    Me.Label5.Name = "Label5"
    '
    'Label7
    '
    resources.ApplyResources(Me.Label7, "Label7")
    Me.Label7.Name = "Label7"
    '
    'butRequestCode
    '
    resources.ApplyResources(Me.butRequestCode, "butRequestCode")
    Me.butRequestCode.Name = "butRequestCode"
    Me.butRequestCode.UseVisualStyleBackColor = true
    '
    'txtCode
    '
    resources.ApplyResources(Me.txtCode, "txtCode")
    Me.txtCode.Name = "txtCode"
    '
    'Label9
    '
    resources.ApplyResources(Me.Label9, "Label9")
    Me.Label9.Name = "Label9"
    '
    'GroupBox1
    '
    resources.ApplyResources(Me.GroupBox1, "GroupBox1")
    Me.GroupBox1.Controls.Add(Me.Label3)
    Me.GroupBox1.Controls.Add(Me.Label4)
    Me.GroupBox1.Controls.Add(Me.txtSubDomain)
    Me.GroupBox1.Controls.Add(Me.butRequestCode)
    Me.GroupBox1.Controls.Add(Me.Label10)
    Me.GroupBox1.Controls.Add(Me.txtEmail)
    Me.GroupBox1.Controls.Add(Me.Label7)
    Me.GroupBox1.Controls.Add(Me.txtLastName)
    Me.GroupBox1.Controls.Add(Me.Label5)
    Me.GroupBox1.Controls.Add(Me.Label1)
    Me.GroupBox1.Controls.Add(Me.Label6)
    Me.GroupBox1.Controls.Add(Me.txtFirstName)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.TabStop = false
    '
    'GroupBox2
    '
    resources.ApplyResources(Me.GroupBox2, "GroupBox2")
    Me.GroupBox2.Controls.Add(Me.txtCode)
    Me.GroupBox2.Controls.Add(Me.Label9)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.TabStop = false
    '
    'FormSubDomain
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.GroupBox2)
    Me.Controls.Add(Me.GroupBox1)
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.linklabelMoreInfo)
    Me.Controls.Add(Me.Label2)
    Me.MaximizeBox = false
    Me.MinimizeBox = false
    Me.Name = "FormSubDomain"
    Me.ShowIcon = false
    Me.ShowInTaskbar = false
    Me.Panel1.ResumeLayout(false)
    Me.Panel2.ResumeLayout(false)
    Me.GroupBox1.ResumeLayout(false)
    Me.GroupBox1.PerformLayout
    Me.GroupBox2.ResumeLayout(false)
    Me.GroupBox2.PerformLayout
    Me.ResumeLayout(false)
    Me.PerformLayout

End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtSubDomain As System.Windows.Forms.TextBox
    Friend WithEvents ButOK As System.Windows.Forms.Button
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents linklabelMoreInfo As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtFirstName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtLastName As System.Windows.Forms.TextBox
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents butRequestCode As System.Windows.Forms.Button
    Friend WithEvents txtCode As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
End Class
