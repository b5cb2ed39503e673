' Provides the dialog for editing one connection entry, held in m_server, which the constructor
' receives and the OK handler writes back to. On first activation FillControls copies the entry
' into the controls and ResizeForContents fits the form height to whichever panels are visible.
' The connection-type combo decides which panels show. The fetch buttons (license lookup, demo
' code, sub-domain request) refill m_server from remote results and redisplay it. OK validates the
' name, the type-specific requirements, the host and the port, then copies the controls back into
' m_server and closes with DialogResult.OK; handlers other than FillControls dereference m_server
' without checking it.
Imports System.Windows.Forms
Imports System.Drawing
Imports LMFTPUtilWRP

Public Class FormConnection

#Region "label click event"
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        CLMSystem.OpenURL(ResMan.GetString("LMSOFTHOSTINGURL"))
    End Sub
#End Region

#Region "class declarations"

    ''' <summary>
    ''' The entry being edited; it is updated in place, so on OK the caller's object carries the
    ''' changes.
    ''' </summary>
    Public m_server As DALSATIXHostingServer = Nothing

#End Region

    ''' <summary>
    ''' Guards the one-time fill in the Activated handler, which otherwise would run every time the
    ''' form regains focus and overwrite what the user typed.
    ''' </summary>
    Private m_activated As Boolean = False

    Public Sub New(ByVal serv As DALSATIXHostingServer)

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_server = serv
        Me.Height = 415

    End Sub

#Region "Processing"


    ''' <summary>
    ''' Pushes m_server into the controls; a Nothing server leaves the form as designed. Setting
    ''' ComboBox1 and cbAuthType raises their SelectedIndexChanged handlers, so panel visibility and
    ''' the default port are refreshed as a side effect.
    ''' </summary>
    Private Sub FillControls()

        If (m_server IsNot Nothing) Then
            Me.txtDisplayName.Text = m_server.displayName
            Me.txtHost.Text = m_server.host
            Me.txtPassword.Text = m_server.password
            Me.txtLocalDir.Text = m_server.localDir
            Me.txtRemoteDir.Text = m_server.remoteDir
            Me.txtUsername.Text = m_server.username
            Me.lblDomainWS.Text = m_server.domain
            Me.lblDomainDemo.Text = m_server.domain
            ' The check box shows the inverse of the stored flag: useFirewall 0 gives a checked
            ' "disable firewall" box, and any non-zero value leaves it unchecked.
            Me.chkDisableFirewall.Checked = Not (m_server.useFirewall <> 0)
            Me.chkPassiveMode.Checked = (m_server.passiveMode <> 0)
            Me.cboStartPage.Text = m_server.startPage
            ' The combo items are ordered to match the connection types, so the index chosen here
            ' is read back the same way in ButOK_Click.
            Select Case m_server.type
                Case ConnectionType.WEBSOLUTION
                    Me.ComboBox1.SelectedIndex = 0
                Case ConnectionType.LMSOFTHOSTING
                    Me.ComboBox1.SelectedIndex = 1
                Case ConnectionType.TRIAL
                    Me.ComboBox1.SelectedIndex = 2
                Case ConnectionType.CUSTOM
                    Me.ComboBox1.SelectedIndex = 3
            End Select

            ' Indices 0 to 5 follow the same order used in ButOK_Click and
            ' cbAuthType_SelectedIndexChanged; keep all three in step if an item is added.
            Select Case m_server.authType
                Case AuthenticationType.NONE
                    Me.cbAuthType.SelectedIndex = 0
                Case AuthenticationType.TLS_EXPLICIT
                    Me.cbAuthType.SelectedIndex = 1
                Case AuthenticationType.TLS_IMPLICIT
                    Me.cbAuthType.SelectedIndex = 2
                Case AuthenticationType.SSL_EXPLICIT
                    Me.cbAuthType.SelectedIndex = 3
                Case AuthenticationType.SSL_IMPLICIT
                    Me.cbAuthType.SelectedIndex = 4
                Case AuthenticationType.SFTP
                    Me.cbAuthType.SelectedIndex = 5
            End Select
            ' After the security choice, which puts that mode's default port in the box.
            Me.txtPort.Text = m_server.port.ToString()

            ' Year 1 is what an unset DateTime holds, so it marks an entry with no creation date;
            ' expiry is then shown as not applicable, and so is the domain when that is blank.
            If (m_server.creationDate.Year = 1) Then
                Me.lblExpirationWS.Text = ResMan.GetString("NA")
                Me.lblExpirationDemo.Text = ResMan.GetString("NA")
                If (m_server.domain = "") Then
                    Me.lblDomainWS.Text = ResMan.GetString("NA")
                    Me.lblDomainDemo.Text = ResMan.GetString("NA")
                End If
            Else
                ' Uses only the date part, then adds 90 days for a trial and 365 days for every
                ' other type, so the expiry shown is creation day plus one of those periods.
                Dim d As DateTime = New DateTime(m_server.creationDate.Year, m_server.creationDate.Month, m_server.creationDate.Day)
                If (m_server.type = ConnectionType.TRIAL) Then
                    d = d.Add(New TimeSpan(90, 0, 0, 0))
                Else
                    d = d.Add(New TimeSpan(365, 0, 0, 0))
                End If
                Me.lblExpirationWS.Text = d.ToLongDateString()
                Me.lblExpirationDemo.Text = d.ToLongDateString()
            End If

        End If

    End Sub

    Private Sub ButOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOK.Click

        ' Validation runs in order and stops at the first failure with a message, leaving m_server
        ' untouched.
        If (Me.txtDisplayName.Text = "") Then
            MsgBox(ResMan.GetString("EmptyEntryName"))
            Return
        End If

        ' Names are compared case-insensitively, so "Site" and "SITE" clash. m_server itself is
        ' skipped by reference, so re-saving an entry under its own name passes.
        For Each server As DALSATIXHostingServer In g_connections
            If (server IsNot m_server) Then
                If (server.displayName.ToUpper() = Me.txtDisplayName.Text.ToUpper()) Then
                    MsgBox(ResMan.GetString("ConnectionNameExists"))
                    Return
                End If
            End If
        Next

        ' Index 0 with no creation date means no purchased solution has been loaded into the entry
        ' yet.
        If (Me.ComboBox1.SelectedIndex = 0 And m_server.creationDate.Year = 1) Then
            MsgBox(ResMan.GetString("RES_MUSTBUYWEBSOL"))
            Return
        ElseIf (Me.ComboBox1.SelectedIndex = 2) Then
            If (Me.txtCode.Text = "") Then
                MsgBox("You must enter the code you got my email for this demo hosting plan", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, ResMan.GetString("RES_ERROR"))
                Return
            Else
                ' For a demo the code is checked against the remote service again on OK, and
                ' exactly one returned server counts as success; the result is not copied here,
                ' only butCheck_Click does that.
                Dim lms As DALSATIXHosting = New DALSATIXHosting("", "")
                lms.FetchDemoHosting(Me.txtCode.Text)
                If (lms.m_servers.Count = 1) Then
                Else
                    MsgBox(lms.m_lastError, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, ResMan.GetString("RES_ERROR"))
                    Return
                End If
            End If
        Else
        End If


        If (Me.txtHost.Text = "" Or Me.txtHost.Text = "ftp://") Then
            MsgBox(ResMan.GetString("EmptyHostName"))
            Return
        Else
            If (Not Globals.ValidatePort(Me.txtPort.Text)) Then
                MsgBox(ResMan.GetString("InvalidPort"))
                Return
            End If
        End If

        m_server.displayName = Me.txtDisplayName.Text
        m_server.host = Me.txtHost.Text
        m_server.password = Me.txtPassword.Text
        m_server.localDir = Me.txtLocalDir.Text
        m_server.remoteDir = Globals.FixRemoteDir(Me.txtRemoteDir.Text)
        m_server.username = Me.txtUsername.Text
        m_server.type = Me.ComboBox1.SelectedIndex
        ' Convert.ToInt16 on a Boolean yields 1 or 0, so an unchecked "disable firewall" box
        ' stores 1.
        m_server.useFirewall = Convert.ToInt16(Not Me.chkDisableFirewall.Checked)
        m_server.passiveMode = Convert.ToInt16(Me.chkPassiveMode.Checked)
        m_server.startPage = Me.cboStartPage.Text

        ' This mapping overrides the raw index stored just above, turning any index other than 0,
        ' 1 or 2 into the custom type.
        If (Me.ComboBox1.SelectedIndex = 0) Then
            m_server.type = ConnectionType.WEBSOLUTION
        ElseIf (Me.ComboBox1.SelectedIndex = 1) Then
            m_server.type = ConnectionType.LMSOFTHOSTING
        ElseIf (Me.ComboBox1.SelectedIndex = 2) Then
            m_server.type = ConnectionType.TRIAL
        Else
            m_server.type = ConnectionType.CUSTOM
        End If

        ' Only a custom connection keeps the user's security choice; every other type is forced to
        ' SFTP, matching the fixed port 22 below. No selection (index -1) falls to Case Else and
        ' becomes NONE.
        If (m_server.type = ConnectionType.CUSTOM) Then
            Select Case Me.cbAuthType.SelectedIndex
                Case 0
                    m_server.authType = AuthenticationType.NONE
                Case 1
                    m_server.authType = AuthenticationType.TLS_EXPLICIT
                Case 2
                    m_server.authType = AuthenticationType.TLS_IMPLICIT
                Case 3
                    m_server.authType = AuthenticationType.SSL_EXPLICIT
                Case 4
                    m_server.authType = AuthenticationType.SSL_IMPLICIT
                Case 5
                    m_server.authType = AuthenticationType.SFTP
                Case Else
                    m_server.authType = AuthenticationType.NONE
            End Select
        Else
            m_server.authType = AuthenticationType.SFTP
        End If

        If (Me.ComboBox1.SelectedIndex = 3) Then
            ' TryParse sets portNum to 0 when parsing fails, so the initial 21 does not survive a
            ' bad entry; the 0 check restores 21. For example "2121" stores 2121, while "abc" or
            ' "0" store 21.
            Dim portNum As Integer = 21
            Integer.TryParse(Me.txtPort.Text, portNum)
            If (portNum <> 0) Then
                m_server.port = portNum
            Else
                m_server.port = 21
            End If
        Else
            m_server.port = 22
        End If

        Me.DialogResult = DialogResult.OK

    End Sub

    Private Sub ResizeForContents()

        ' Sums the header, the panels whose visibility depends on the connection type, and the
        ' panels that are always counted, then sets the client height to the total. For index 2
        ' this adds panDemo and panCode but leaves out PanelHost and PanelUserPass.
        Dim newTotalHeight As Integer = Me.PanelHeader.Height
        If (Me.PanelHosting.Visible) Then
            newTotalHeight += Me.PanelHosting.Height
        End If
        If (Me.PanelWebSolution.Visible) Then
            newTotalHeight += Me.PanelWebSolution.Height
        End If
        If (Me.panDemo.Visible()) Then
            newTotalHeight += (Me.panDemo.Height + Me.panCode.Height)
        End If
        newTotalHeight += Me.PanelFTPConfig.Height
        newTotalHeight += Me.panDisplayName.Height
        If (Me.PanelHost.Visible) Then
            newTotalHeight += Me.PanelHost.Height
        End If
        If (Me.PanelUserPass.Visible) Then
            newTotalHeight += Me.PanelUserPass.Height
        End If
        newTotalHeight += Me.PanelFolder.Height
        newTotalHeight += Me.PanelBottom.Height
        newTotalHeight += Me.PanelLocal.Height
        newTotalHeight += Me.PanelPassive.Height
        newTotalHeight += Me.PanelFirewall.Height
        newTotalHeight += Me.PanelStart.Height
        Me.ClientSize = New Size(Me.ClientSize.Width, newTotalHeight)

    End Sub

    Private Sub FormConnection_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If (Not m_activated) Then
            Me.FillControls()
            Me.ResizeForContents()
            m_activated = True
        End If
    End Sub

    Private Sub butDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butDefault.Click

        ' Overwrites whatever remote folder was typed with the entry's default folder.
        Me.txtRemoteDir.Text = Me.m_server.defaultFolder

    End Sub

#End Region

    ''' <summary>
    ''' Runs the registration login dialog and returns the serial as its three parts joined by
    ''' hyphens, plus the activation key parsed from the web reply. The key stays empty when the
    ''' dialog is cancelled or the reply has no usable key, and callers treat an empty key as "do
    ''' nothing".
    ''' </summary>
    Private Function GetLicenseInfo() As License

        Dim lic As License

        lic.serial = ""
        lic.key = ""

        Dim frmLogin As FormRegLogin = New FormRegLogin()
        frmLogin.ShowDialog(Me)
        If (frmLogin.DialogResult = Windows.Forms.DialogResult.OK) Then
            lic.serial = frmLogin.TextSERIALNO1.Text + "-" + frmLogin.TextSERIALNO2.Text + "-" + frmLogin.TextSERIALNO3.Text
            ' The reply is "name=value" pairs separated by "<BR>", which is swapped for "~" so a
            ' single-character split works. A pair containing a second "=" splits into more than
            ' two parts and is ignored.
            Dim assignments As String() = frmLogin.webResp.Replace("<BR>", "~").Split(New Char() {"~"c})
            Dim i As Integer = 0
            For i = 0 To UBound(assignments)
                Dim variousAssignments As String() = assignments(i).Split(New Char() {"="c})
                If ((variousAssignments.Length = 2)) Then
                    If (variousAssignments(0) = "ActivationKey") Then
                        lic.key = variousAssignments(1)
                        Exit For

                    End If
                End If
            Next

        End If

        frmLogin.Dispose()

        Return lic

    End Function

    Private Sub Button2_Click_1(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Dim lic As License = GetLicenseInfo()

        ' An empty key means the login was cancelled or failed, so nothing is fetched and no
        ' message is shown.
        If (lic.key <> "") Then
            Dim lms As DALSATIXHosting = New DALSATIXHosting(lic.serial, lic.key)
            lms.FetchWebSolutions()

            If (lms.m_servers.Count > 0) Then

                ' A single result is applied directly; with several, the user picks one from a
                ' list and the entry is taken from the Tag of the first selected row.
                If (lms.m_servers.Count = 1) Then
                    m_server.DeepCopy(lms.m_servers.Item(0))
                    FillControls()
                Else
                    Dim frm As FormImportedConnections = New FormImportedConnections(lms.m_servers)
                    frm.ShowDialog()
                    If (frm.DialogResult = Windows.Forms.DialogResult.OK) Then
                        m_server.DeepCopy(frm.ListView1.SelectedItems.Item(0).Tag)
                        FillControls()
                    End If
                    frm.Dispose()
                End If

            Else
                MsgBox(ResMan.GetString("RES_REFRESHWEBSOL"))
            End If

        End If
    End Sub

    Private Sub butBuyNow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butBuyNow.Click
        CLMSystem.OpenURL(ResMan.GetString("WEBSOLUTIONURL"))
    End Sub

    Private Sub LinkLabel3_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked
        CLMSystem.OpenURL(ResMan.GetString("WEBSOLUTIONURL"))
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        CLMSystem.OpenURL(ResMan.GetString("LMSOFTHOSTINGURL"))
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        CLMSystem.OpenURL(ResMan.GetString("LMSOFTHOSTINGURL"))
    End Sub

    Private Sub butCheck_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butCheck.Click
        Dim lms As DALSATIXHosting = New DALSATIXHosting("", "")

        ' Unlike the check in ButOK_Click, this one applies the returned server to m_server and
        ' redisplays it.
        lms.FetchDemoHosting(Me.txtCode.Text)
        If (lms.m_servers.Count = 1) Then
            m_server.DeepCopy(lms.m_servers.Item(0))
            FillControls()
        Else
            MsgBox(lms.m_lastError, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, ResMan.GetString("RES_ERROR"))
        End If
    End Sub

    Private Sub butRequestCode_Click(sender As Object, e As EventArgs) Handles butRequestCode.Click
        Dim frm As FormSubDomain = New FormSubDomain()
        If (frm.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            ' The sub-domain dialog builds its own server entry, which replaces the fields of the
            ' one being edited.
            Me.m_server.DeepCopy(frm.m_server)
            FillControls()
        End If
        frm.Dispose()
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged

        ' Index 0 shows the purchased-solution panel, 1 the hosting panel plus credentials, 2 the
        ' demo and code panels, and 3 the host field plus credentials. The form is resized
        ' afterwards because the set of visible panels has changed.
        Me.PanelWebSolution.Visible = (Me.ComboBox1.SelectedIndex = 0)
        Me.PanelHosting.Visible = (Me.ComboBox1.SelectedIndex = 1)
        Me.panDemo.Visible = (Me.ComboBox1.SelectedIndex = 2)
        Me.panCode.Visible = (Me.ComboBox1.SelectedIndex = 2)
        Me.PanelFTPConfig.Visible = True
        Me.PanelHost.Visible = (Me.ComboBox1.SelectedIndex = 3)

        Me.PanelUserPass.Visible = (Me.ComboBox1.SelectedIndex = 1) Or (Me.ComboBox1.SelectedIndex = 3)
        Me.PanelFolder.Visible = True

        Me.ResizeForContents()

    End Sub

    Private Sub butBrowse_Click(sender As Object, e As EventArgs) Handles butBrowse.Click
        Dim u As CLMSystem = New CLMSystem()
        Dim folder As String = ""
        ' The text box is only changed when the browse call returns a non-empty folder.
        u.Browse(Handle, folder)
        If (folder <> "") Then
            Me.txtLocalDir.Text = folder
        End If
    End Sub

    Private Sub cbAuthType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbAuthType.SelectedIndexChanged
        ' Sets the usual port for each security mode: 990 for the two implicit modes (indices 2
        ' and 4), 22 for SFTP (index 5), and 21 for the rest. FillControls relies on this running
        ' before it writes the stored port.
        Select Case Me.cbAuthType.SelectedIndex

            Case 0
                Me.txtPort.Text = "21"

            Case 1
                Me.txtPort.Text = "21"

            Case 2
                Me.txtPort.Text = "990"

            Case 3
                Me.txtPort.Text = "21"

            Case 4
                Me.txtPort.Text = "990"

            Case 5
                Me.txtPort.Text = "22"

        End Select

    End Sub

End Class
