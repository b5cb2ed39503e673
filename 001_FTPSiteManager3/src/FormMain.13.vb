Imports System.IO
Imports System.Text
Imports System.Drawing.Imaging
Imports Xceed.Ftp

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Private Enum EXISTING_FILE_ACTIONS As Integer
        ASK = 0
        REPLACE_ALL = 1
        SKIL_ALL = 2
    End Enum

    Private Enum IMAGE_INDEXES As Integer
        IMG_DESKTOP = 0
        IMG_MY_DOCUMENTS = 1
        IMG_MY_COMPUTER = 2
        IMG_FOLDER = 3
        IMG_CONNECTION = 4
    End Enum

    Private Enum LMFTP_SELECTION_TYPE As Integer
        NONE = 0
        SINGLE_FILE = 1
        SINGLE_DIR = 2
        MULTIPLE_FILE = 3
        MULTIPLE_DIR = 4
        MULTIPLE_FILE_AND_DIR = 5
    End Enum

    Public Delegate Sub RefreshProgressBarValueDelegate(ByVal progressBarObject As System.Windows.Forms.ProgressBar)
    Public Delegate Sub SetLabelTextDelegate(ByVal LabelObject As System.Windows.Forms.Label, ByVal Value As String)
    Public Delegate Sub SetProgressBarValueDelegate(ByVal progressBarObject As System.Windows.Forms.ProgressBar, ByVal value As Integer)

    Private Async Sub TimerRemoteDrop_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The timer is switched off before the upload starts so that one drop uploads once; a tick
        ' during the awaited upload would otherwise start a second run.
        TimerRemoteDrop.Enabled = False
        Await RemoteUploadFiles(TimerRemoteDropColde, "", 0)
    End Sub

    Private Async Sub listLocal_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles listLocal.ItemActivate

        ' The ".." entry moves the local view to the parent folder. At a drive root Parent is
        ' Nothing; the empty Catch absorbs that and the view stays where it is.
        If listLocal.FocusedItem.Text = ".." Then

            Dim objDir As DirectoryInfo
            Try
                objDir = New DirectoryInfo(LmSystemCombo1.CurrentDir)
                If objDir.Exists AndAlso objDir.Parent.Exists Then LmSystemCombo1.CurrentDir = objDir.Parent.FullName
            Catch
            End Try
            Exit Sub
        End If

        Dim objDir2 As Globals.DirEntry
        objDir2 = listLocal.FocusedItem.Tag

        If objDir2.dType = DirEntryType.DET_FILE Then
            ' A setting of 0 makes activating a local file upload it; any other value opens it
            ' locally instead.
            If g_ftpConfig.openOnLocalDblClick = 0 Then
                Await upload()
            Else
                ExecuteLocal()
            End If
        ElseIf objDir2.dType = DirEntryType.DET_MY_COMPUTER Then
            LmSystemCombo1.CurrentDir = "<MY.COMPUTER>"
        Else
            LmSystemCombo1.CurrentDir = objDir2.fullpath
        End If
    End Sub

    Private Sub Options()


        Dim formCfg As FormConfig = New FormConfig(Me)
        formCfg.ShowDialog()
        If formCfg.blnOkPressed Then
            ' An empty box falls back to one transfer at a time.
            If formCfg.txtMaxTransfer.Text.Equals("") Then
                g_ftpConfig.nbTransferString = 1
            Else
                g_ftpConfig.nbTransferString = formCfg.txtMaxTransfer.Text
            End If

            ' The connection count is applied on a worker thread without waiting, so the settings
            ' are saved and the dialog is disposed before it finishes.
            Task.Run(Async Sub()
                         Await multiXceed.SetConnectionAmount(CInt(g_ftpConfig.nbTransferString))
                     End Sub)

            g_ftpConfig.Save()

        End If
        formCfg.Dispose()
    End Sub

    Public Function EstablishConnection(ByRef con As DALSATIXHostingServer, Optional ByVal showMsgs As Boolean = True) As Boolean

        Dim path As String

        Cursor = Cursors.WaitCursor

        m_abortBatch = False
        EstablishConnection = False
        Try

            ' With showMsgs False, the busy flag, the refreshes, the list clearing, the local
            ' folder change and the exception box are skipped. The connection-failure box below
            ' still shows.
            If showMsgs Then FtpOperationInProgress = True
            If showMsgs Then Me.cboRemoteDir.Refresh()
            If showMsgs Then Me.listLocal.Refresh()
            If showMsgs Then Me.listServer.Refresh()
            ' A new client is created on every call, replacing the previous one, and is chosen by
            ' the connection's authType.
            If con.authType = AuthenticationType.SFTP Then
                multiXceed = New MultiXceedSFtp(Me)
            Else
                multiXceed = New MultiXceedFtp(Me)
            End If
            multiXceed.SetConnection(con)
            Dim outVal As KeyValuePair(Of Integer, String) = multiXceed.Connect()
            ' Key 0 means success; any other key is a failure whose server text is in Value.
            If outVal.Key <> 0 Then
                If outVal.Key = 1 Then
                    MsgBox(ResMan.GetString("ConnectionFailed") & vbCrLf & vbCrLf & ResMan.GetString("ServerMsg") & vbCrLf & outVal.Value, MsgBoxStyle.Exclamation, "")
                Else
                    MsgBox(ResMan.GetString("ConnectionFailed") & vbCrLf & vbCrLf & ResMan.GetString("ServerMsg") & vbCrLf & outVal.Value, MsgBoxStyle.Exclamation, "")
                End If
                Cursor = Me.DefaultCursor
                EstablishConnection = False
                Exit Function
            Else

                Task.Run(Async Sub()
                             Await multiXceed.SetConnectionAmount(CInt(g_ftpConfig.nbTransferString))
                         End Sub)
            End If

            ' The connection is kept only after Connect succeeds, so a failed attempt leaves
            ' m_currentCon unchanged.
            m_currentCon = con
            m_atRootRemote = False
            EstablishConnection = True

            If showMsgs Then Me.listServer.Items.Clear()
            ' A root remote folder, or one that cannot be entered, shows "/" instead.
            If con.remoteDir <> "/" AndAlso multiXceed.SetCurrentFolder(con.remoteDir) Then
                UpdateRemoteBar(con.remoteDir)
            Else
                UpdateRemoteBar("/")
            End If

            Me.listServer.Focus()
            Me.RibbonFile.CurrentTabPage = Me.RibbonTabPage2
            If con.localDir <> "" AndAlso New System.IO.DirectoryInfo(con.localDir).Exists Then
                If showMsgs Then LmSystemCombo1.CurrentDir = con.localDir

            End If

            ' The project path is joined directly to the file name, so it must already end with a
            ' path separator.
            If Not currentProject Is Nothing Then
                WritePrivateProfileString("Connection", "DisplayName", con.displayName, currentProject & "lmftp.ini")
                WritePrivateProfileString("Connection", "RemoteFolder", con.remoteDir, currentProject & "lmftp.ini")
            End If

        Catch When m_abortBatch
        Catch ex As Exception
            ' Exceptions thrown while m_abortBatch is set are caught silently above; only the
            ' others reach this box.
            If showMsgs Then MsgBox(ResMan.GetString("ExceptionMsg") & vbCrLf & ex.Message, MsgBoxStyle.Critical, "")
        Finally

            Cursor = Me.DefaultCursor
            If showMsgs Then Me.FtpOperationInProgress = False
            If showMsgs Then CheckControlContext()
        End Try
        EstablishConnection = True
    End Function

    Private Delegate Sub MsgDisconnectedDelegate()

    Private Async Sub listServer_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles listServer.ItemActivate

        ' While disconnected, the server list shows connection names, so activating one connects
        ' to it.
        If Not CurrentlyConnected() Then
            EstablishConnection(getConnectionFromDisplayName(listServer.SelectedItems(0).Text))
            Exit Sub
        End If
        If listServer.FocusedItem Is Nothing Then Exit Sub
        If listServer.FocusedItem.Text = ".." Then
            Me.Cursor = Cursors.WaitCursor
            If multiXceed.ChangeToParentFolder Then
                ' The previous folder is pushed only when the change succeeded.
                _lastServerFolder.Push(cboRemoteDir.Text)

                UpdateRemoteBar(multiXceed.GetCurrentFolder)
            End If
            Me.Cursor = Me.DefaultCursor
        Else
            Dim de As Globals.DirEntry
            de = listServer.FocusedItem.Tag

            If de.dType <> DirEntryType.DET_FILE Then
                Me.Cursor = Cursors.WaitCursor
                If multiXceed.SetCurrentFolder(de.filename) Then
                    _lastServerFolder.Push(cboRemoteDir.Text)

                    UpdateRemoteBar(multiXceed.GetCurrentFolder)
                End If
                Me.Cursor = Me.DefaultCursor
            Else
                If g_ftpConfig.openOnLocalDblClick = 0 Then
                    Await DownloadServer(GetServerSelection)
                Else
                    ExecuteServer()
                End If
            End If
        End If
    End Sub

End Class
