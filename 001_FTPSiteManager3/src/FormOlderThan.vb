''' <summary>
''' Dialog where the user picks a date and a time, both preset to the current moment on load, and
''' which records whether OK or Cancel ended it. Both buttons hide the form instead of closing it,
''' so the form and its picker values stay in place for the caller to read. Help requests go through
''' the main form passed to the public constructor.
''' </summary>
Public Class FormOlderThan
    Private m_frmmain As FormMain

    Private Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal frmmain As FormMain)
        MyBase.New()
        InitializeComponent()
        m_frmmain = frmmain
    End Sub

    Private Sub FormOlderThan_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dtDate.Value = Now
        dtTime.Value = Now
    End Sub

    ''' <summary>
    ''' Set to True only by OK and to False by Cancel.
    ''' </summary>
    Public blnOkPressed As Boolean = False
    Private Sub butOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOK.Click
        blnOkPressed = True
        Me.Hide()
    End Sub

    Private Sub butCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCancel.Click
        blnOkPressed = False
        Me.Hide()
    End Sub

    Private Sub HelpDlg()
        m_frmmain.OpenHelp(5)
    End Sub

    Private Sub ButHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButHelp.Click
        HelpDlg()
    End Sub

    Private Sub FormOlderThan_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        HelpDlg()
    End Sub

    ''' <summary>
    ''' Enter and Escape are handled here, before the default dialog key processing, and act as OK
    ''' and Cancel; all other keys fall through to the base handler.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            Call butCancel_Click(Nothing, Nothing)
            Return True
        ElseIf keyData = Keys.Enter Then
            Call butOK_Click(Nothing, Nothing)
            Return True
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
