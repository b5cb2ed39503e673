Friend Class FormConfig
    Inherits DialogForm
    ''' <summary>
    ''' Set only by OK or Cancel. The dialog is hidden rather than closed, so this stays readable
    ''' afterwards.
    ''' </summary>
    Public blnOkPressed As Boolean
    Private m_frmmain As FormMain

#Region " Windows Form Designer generated code"

    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal frmmain As FormMain)
        MyBase.New()

        InitializeComponent()

        'Copy the reference of the main form
        'There is no problems because of the visibility of FormMain (friend)
        m_frmmain = frmmain

    End Sub

#End Region

    ''' <summary>
    ''' Validation runs before any g_ftpConfig field is written, so leaving early keeps the stored
    ''' settings unchanged and the dialog open.
    ''' </summary>
    Private Sub butOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOK.Click
        'Fired when clicked

        'First, validate
        If chkUseProxy.Checked = True Then
            If txtFirewallAddress.Text = "" Then
                'Blank firewall address
                MsgBox(ResMan.GetString("FirewallEmptyError"), MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            If ValidatePort(txtFirewallPort.Text) = False Then
                'Blank firewall port
                MsgBox(ResMan.GetString("FirewallPortError"), MsgBoxStyle.Exclamation)
                Exit Sub
            End If
        End If

        Dim maxFileSize As Integer
        If Not Integer.TryParse(txtMaxFileSize.Text, maxFileSize) Then
            'Blank, non-numeric or too large maximum file size (the settings read it back as an Integer)
            MsgBox("Enter a number for the maximum file size.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        'Then, make changes

        'Default transfer mode
        If radBinary.Checked = True Then
            ' Image is the binary transfer representation.
            g_ftpConfig.defTransferMode = Xceed.Ftp.RepresentationType.Image
        Else
            g_ftpConfig.defTransferMode = Xceed.Ftp.RepresentationType.Ascii
        End If

        'Text file extensions
        Dim i As Integer
        ' A new Collection replaces the old one so that removed extensions are dropped. VB
        ' Collections are 1-based, while the list box is 0-based.
        g_ftpConfig.colTextExt = New Collection
        For i = 0 To lbTextExtensions.Items.Count - 1
            g_ftpConfig.colTextExt.Add(lbTextExtensions.Items(i))
        Next

        'Use firewall
        g_ftpConfig.useFirewall = chkUseProxy.Checked

        'Firewall address
        g_ftpConfig.firewallAddress = txtFirewallAddress.Text

        'Firewall port (an invalid one is left out: it is checked above only when the firewall is used)
        If ValidatePort(txtFirewallPort.Text) Then g_ftpConfig.firewallPort = CShort(CInt(txtFirewallPort.Text))

        'Firewall username
        g_ftpConfig.firewallUsername = txtUsername.Text

        'Firewall password
        g_ftpConfig.firewallPassword = txtPassword.Text

        'Maximum file size
        g_ftpConfig.warningFileSize = maxFileSize

        'Confirm on disconnect
        If chkConfirmDisconnect.Checked = True Then
            ' Stored as 1 or 0 rather than Boolean; loading treats any nonzero value as checked.
            g_ftpConfig.confirmDisconnect = 1
        Else
            g_ftpConfig.confirmDisconnect = 0
        End If

        'Open on double click
        If radOpenExecute.Checked = True Then
            g_ftpConfig.openOnLocalDblClick = 1
        Else
            g_ftpConfig.openOnLocalDblClick = 0
        End If

        'Return TRUE
        blnOkPressed = True

        'Hide the dialog
        Me.Hide()

    End Sub

    Private Sub butCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCancel.Click
        'Fired when cancel is clicked
        blnOkPressed = False
        Me.Hide()
    End Sub

    Private Sub FormConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Set the default tranfer mode
        If g_ftpConfig.defTransferMode = Xceed.Ftp.RepresentationType.Image Then
            radBinary.Checked = True
        Else
            radText.Checked = True
        End If

        'Fill the listbox of text file extensions
        Dim i As Integer
        ' Collection indexes run from 1 to Count.
        For i = 1 To g_ftpConfig.colTextExt.Count
            lbTextExtensions.Items.Add(g_ftpConfig.colTextExt.Item(i))
        Next

        'Display whether to use a firewall
        chkUseProxy.Checked = g_ftpConfig.useFirewall
        ' Set directly because assigning the same Checked value raises no CheckedChanged event.
        panFirewall.Enabled = g_ftpConfig.useFirewall

        'Display the firewall address
        txtFirewallAddress.Text = g_ftpConfig.firewallAddress

        'Display the firewall port
        txtFirewallPort.Text = CStr(g_ftpConfig.firewallPort)

        'Display the firewall username
        txtUsername.Text = g_ftpConfig.firewallUsername

        'Display the firewall password
        txtPassword.Text = g_ftpConfig.firewallPassword

        'Display the maximum file size
        txtMaxFileSize.Text = CStr(g_ftpConfig.warningFileSize)

        'Display whether to warn when doing a disconnect
        chkConfirmDisconnect.Checked = (g_ftpConfig.confirmDisconnect <> 0)

        'Display the settings wether to open or execute double clicked elements in the local listview
        If g_ftpConfig.openOnLocalDblClick <> 0 Then
            radOpenExecute.Checked = True
        Else
            radUpload.Checked = True
        End If

        ' Nothing means no limit was ever stored, so the lowest allowed value, 1, is shown.
        If g_ftpConfig.nbTransferString Is Nothing Then

            txtMaxTransfer.Text = CStr(1)

        Else

            txtMaxTransfer.Text = g_ftpConfig.nbTransferString

        End If

    End Sub

    Private Sub butAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAdd.Click

        Dim strNewExt As String

        strNewExt = InputBox(ResMan.GetString("AddingNewTextExtension"), ResMan.GetString("AddingNewTextExtensionTitle"))

        ' An empty string, which is also what a cancelled InputBox returns, adds nothing.
        If Not strNewExt = "" Then
            lbTextExtensions.Items.Add(strNewExt)
        End If

    End Sub

    Private Sub butRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butRemove.Click
        'Remove text extension

        'Check if nothing is selected
        If lbTextExtensions.SelectedIndex = -1 Then
            'Nothing is selected
            MsgBox(ResMan.GetString("NoItemSelection"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        'Remove the selected item
        lbTextExtensions.Items.RemoveAt(lbTextExtensions.SelectedIndex)

    End Sub

    Private Sub HelpDlg()
        'Loads the help
        m_frmmain.OpenHelp(HelpID.Configuration)
    End Sub

    Private Sub ButHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButHelp.Click
        HelpDlg()
    End Sub

    Private Sub FormConfig_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        HelpDlg()
    End Sub

    ''' <summary>
    ''' Escape and Enter are caught here so they run the same handlers as the Cancel and OK buttons,
    ''' which are called with Nothing for sender and e and must not use them. Returning True stops
    ''' the default key handling.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

        If keyData = Keys.Escape Then
            butCancel_Click(Nothing, Nothing)
            Return True
        ElseIf keyData = Keys.Enter Then
            butOK_Click(Nothing, Nothing)
            Return True
        End If

        'Return the normal processing for this key
        Return MyBase.ProcessDialogKey(keyData)

    End Function

    ''' <summary>
    ''' Only backspace (8) and the digits 0 to 9 (codes 48 to 57) get through; any other typed
    ''' character is marked handled and dropped.
    ''' </summary>
    Private Sub txtMaxTransfer_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMaxTransfer.KeyPress

        If Asc(e.KeyChar) <> 8 Then

            If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then

                e.Handled = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' Checks the range 1 to 10 after each key is released. Empty text is allowed so the value can
    ''' be cleared and retyped. For example, typing "12" gives 12, which is above 10, so the box is
    ''' reset to "1".
    ''' </summary>
    Private Sub txtMaxTransfer_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMaxTransfer.KeyUp

        If e.KeyCode <> Keys.Delete Then

            Dim tmp As Integer ' Value we will numerically check
            If (Integer.TryParse(txtMaxTransfer.Text, tmp) = False) OrElse tmp < 1 OrElse tmp > 10 Then
                If Not txtMaxTransfer.Text.Equals("") Then
                    MessageBox.Show("Please Enter a Number from 1 to 10")
                    txtMaxTransfer.Text = CStr(1)
                End If
            End If

        End If

    End Sub

    Private Sub chkUseProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseProxy.CheckedChanged
        'Use a firewall changed
        panFirewall.Enabled = chkUseProxy.Checked
    End Sub
End Class
