' Keeps the main window's buttons, labels and view settings in step with the FTP connection state,
' the pending transfer flag, the search flag and what is selected in the local and server lists.
' CheckControlContext is the central re-evaluation, and it always runs on the window's thread. It
' first notices a dropped connection and tears down the remote view, then recomputes every enabled
' state. The search box handler sets the shared search flag, which stops CheckControlContext from
' touching selection-driven buttons while results are shown. ExtractFilename turns a path into a
' bare file name only when the file really exists.
Imports System.IO
Imports Xceed.FileSystem
Imports System.Security
Imports Xceed.Ftp
Imports System.Text
Imports Xceed.SSH
Imports System.Threading
Imports Xceed.Utils.Collections

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Recomputes the whole control state from scratch on each call, so callers can invoke it after
    ''' any change without tracking what changed. Later steps read m_currentCon, TransferInProgress
    ''' and search, so those must already hold their new values.
    ''' </summary>
    Private Sub CheckControlContext()
        ' A worker thread (a delete batch listing a folder) hands the whole update to the window's
        ' thread: Mono's controls fail when they are changed from two threads.
        If Me.InvokeRequired Then
            ' Invoke waits until the UI thread has run the method, so the caller sees the updated
            ' state on return; Exit Sub stops the worker thread from running the rest itself.
            Me.Invoke(New MethodInvoker(AddressOf CheckControlContext))
            Exit Sub
        End If
        ' A connection object that exists but no longer reports connected means the link was lost.
        ' Clearing m_currentCon before the refresh makes the rest of this method, and the
        ' refreshed remote view, treat the window as disconnected. The message box appears only
        ' once per loss, because the next call finds m_currentCon is Nothing.
        If m_currentCon IsNot Nothing AndAlso Not CurrentlyConnected() Then
            MsgBoxDisconnected()
            m_currentCon = Nothing
            LabelServer.Text = ResMan.GetString("NotConnected")
            SwitchToRootRemote()
            RefreshRemoteFiles()
        End If

        If CurrentlyConnected() Then
            ' Compare runs before the counters below, so the labels reflect the lists as they are
            ' after the comparison.
            Compare()
        End If

        If listLocal.SelectedItems.Count = 0 Then
            ' The label reads as "selected / total", for example 3 of 12 items gives "3 / 12"
            ' followed by the localized word for items.
            LabelNumberLocal.Text = "0  / " & listLocal.Items.Count.ToString & " " & ResMan.GetString("Items")
        Else
            LabelNumberLocal.Text = listLocal.SelectedItems.Count.ToString & " / " & listLocal.Items.Count.ToString & " " & ResMan.GetString("Items")
        End If
        If listServer.SelectedItems.Count = 0 Then
            LabelNumberServer.Text = "0 / " & listServer.Items.Count.ToString & " " & ResMan.GetString("Items")
        Else
            LabelNumberServer.Text = listServer.SelectedItems.Count.ToString & " / " & listServer.Items.Count.ToString & " " & ResMan.GetString("Items")
        End If


        If CurrentlyConnected() Then

            LabelLocal.Text = ResMan.GetString("Ready")
            LabelServer.Text = ResMan.GetString("Connected") & " " & multiXceed.ServerAddress
            boutonUploadSite.Enabled = True


            butToggleSynchBrowsing.Enabled = True

            butToggleDirCompare.Enabled = True
            ' Refreshing either side is blocked while a transfer runs, so a listing does not
            ' compete with the transfer for the connection.
            If TransferInProgress Then
                UpdateServerFilesButton.Enabled = False
                UpdateLocalFilesButton.Enabled = False
            Else
                UpdateServerFilesButton.Enabled = True
                UpdateLocalFilesButton.Enabled = True
            End If
            butUpDirRemoteXP1.Enabled = True
            serverViewStyle.Enabled = True
            ' Connected: the remote list view style is forced to the third entry each time, so a
            ' user's choice is reset on every call.
            serverViewStyle.SelectedIndex = 2
        Else
            ' Disconnected: the server list goes back to large icons, with the matching first
            ' entry in the style box.
            listServer.View = View.LargeIcon
            serverViewStyle.SelectedIndex = 0
            LabelLocal.Text = ResMan.GetString("Ready")
            LabelServer.Text = ResMan.GetString("NotConnected")

            ' This requires cboRemoteDir to hold at least one item, since index 0 is selected on
            ' every disconnected pass.
            cboRemoteDir.SelectedIndex = 0
            boutonUploadSite.Enabled = False


            ' The toggle is released before it is disabled, so synchronised browsing and directory
            ' compare are never left switched on while there is no connection.
            butToggleSynchBrowsing.Pressed = False
            butToggleSynchBrowsing.Enabled = False

            butToggleDirCompare.Enabled = False
            butToggleDirCompare.Pressed = False
            UpdateServerFilesButton.Enabled = False
            UpdateLocalFilesButton.Enabled = False
            butUpDirRemoteXP1.Enabled = False
            serverViewStyle.Enabled = False


        End If

        ' While search results are shown, this whole block is skipped and the selection-driven
        ' buttons keep whatever state they had before the search began.
        If Not search Then
            If CurrentlyConnected() Then
                boutonDisconnect.Enabled = True

                ' Local side when connected: none selected disables all actions. One selected
                ' allows rename, delete, execute and upload. Several selected allow only delete
                ' and upload, and upload is held back while a transfer is running.
                If listLocal.SelectedItems.Count = 0 Then
                    contextualBoutonDeleteLocal.Enabled = False
                    contextualBoutonRenameLocal.Enabled = False
                    contextualBoutonExecuteLocal.Enabled = False
                    contextualBoutonUploadLocal.Enabled = False
                    butUploadXP.Enabled = False
                ElseIf listLocal.SelectedItems.Count = 1 Then
                    contextualBoutonRenameLocal.Enabled = True
                    contextualBoutonDeleteLocal.Enabled = True
                    contextualBoutonExecuteLocal.Enabled = True
                    If TransferInProgress Then
                        contextualBoutonUploadLocal.Enabled = False
                        butUploadXP.Enabled = False
                    Else
                        contextualBoutonUploadLocal.Enabled = True
                        butUploadXP.Enabled = True
                    End If
                Else
                    contextualBoutonRenameLocal.Enabled = False
                    contextualBoutonDeleteLocal.Enabled = True
                    contextualBoutonExecuteLocal.Enabled = False
                    If TransferInProgress Then
                        contextualBoutonUploadLocal.Enabled = False
                        butUploadXP.Enabled = False
                    Else
                        contextualBoutonUploadLocal.Enabled = True
                        butUploadXP.Enabled = True
                    End If
                End If


                ' CurrentlyConnected is asked again here instead of reusing the earlier answer. A
                ' False result falls back to the disconnected layout, where only Add is usable and
                ' Connect/Disconnect are both off.
                If listServer.SelectedItems.Count = 0 Then
                    If CurrentlyConnected() Then
                        contextualBoutonDeleteServer.Enabled = False
                        AdvandcedDelete.Enabled = False
                        contextualBoutonRenameServer.Enabled = False
                        contextualBoutonDownloadServer.Enabled = False
                        butDownloadXP.Enabled = False
                        ' With nothing selected on the server, a new folder can still be created
                        ' in the current remote directory. Connect and the site-list buttons stay
                        ' off while a session is open.
                        contextualBoutonCreateNewFolderServer.Enabled = True
                        contextualBoutonExecuteServer.Enabled = False
                        boutonProperties.Enabled = False
                        boutonRemove.Enabled = False
                        boutonAdd.Enabled = False
                        boutonConnect.Enabled = False
                        boutonDisconnect.Enabled = True
                        ApplicationCommands.Connect.Enabled = False
                        ApplicationCommands.Disconnect.Enabled = True
                    Else
                        contextualBoutonDeleteServer.Enabled = False
                        AdvandcedDelete.Enabled = False
                        contextualBoutonRenameServer.Enabled = False
                        contextualBoutonDownloadServer.Enabled = False
                        butDownloadXP.Enabled = False
                        contextualBoutonCreateNewFolderServer.Enabled = False
                        contextualBoutonExecuteServer.Enabled = False
                        boutonProperties.Enabled = False
                        boutonRemove.Enabled = False
                        boutonAdd.Enabled = True
                        boutonConnect.Enabled = False
                        boutonDisconnect.Enabled = False
                        ApplicationCommands.Connect.Enabled = False
                        ApplicationCommands.Disconnect.Enabled = False


                    End If
                ElseIf listServer.SelectedItems.Count = 1 Then

                    If CurrentlyConnected() Then
                        ' A single remote item allows every action, including execute and rename.
                        ' Download is blocked during a transfer, like upload on the local side.
                        contextualBoutonCreateNewFolderServer.Enabled = True
                        contextualBoutonExecuteServer.Enabled = True
                        contextualBoutonRenameServer.Enabled = True
                        contextualBoutonDeleteServer.Enabled = True
                        AdvandcedDelete.Enabled = True
                        If TransferInProgress Then
                            contextualBoutonDownloadServer.Enabled = False
                            butDownloadXP.Enabled = False
                        Else
                            contextualBoutonDownloadServer.Enabled = True
                            butDownloadXP.Enabled = True
                        End If
                        boutonProperties.Enabled = False
                        boutonRemove.Enabled = False
                        boutonAdd.Enabled = False
                        boutonConnect.Enabled = False
                        boutonDisconnect.Enabled = True
                        ApplicationCommands.Connect.Enabled = False
                        ApplicationCommands.Disconnect.Enabled = True

                    Else
                        contextualBoutonExecuteServer.Enabled = False
                        contextualBoutonDeleteServer.Enabled = False
                        AdvandcedDelete.Enabled = False
                        contextualBoutonRenameServer.Enabled = False
                        contextualBoutonDownloadServer.Enabled = False
                        butDownloadXP.Enabled = False
                        contextualBoutonCreateNewFolderServer.Enabled = False
                        boutonProperties.Enabled = False
                        boutonRemove.Enabled = False
                        boutonAdd.Enabled = True
                        boutonConnect.Enabled = False
                        boutonDisconnect.Enabled = False
                        ApplicationCommands.Connect.Enabled = False
                        ApplicationCommands.Disconnect.Enabled = False


                    End If
                Else

                    If CurrentlyConnected() Then
                        ' Several remote items keep delete, advanced delete and download, but drop
                        ' rename and execute, which need exactly one target.
                        contextualBoutonCreateNewFolderServer.Enabled = True
                        contextualBoutonExecuteServer.Enabled = False
                        contextualBoutonRenameServer.Enabled = False
                        contextualBoutonDeleteServer.Enabled = True
                        AdvandcedDelete.Enabled = True
                        If TransferInProgress Then
                            contextualBoutonDownloadServer.Enabled = False
                            butDownloadXP.Enabled = False
                        Else
                            contextualBoutonDownloadServer.Enabled = True
                            butDownloadXP.Enabled = True
                        End If
                        boutonProperties.Enabled = False
                        boutonRemove.Enabled = False
                        boutonAdd.Enabled = False
                        boutonConnect.Enabled = False
                        boutonDisconnect.Enabled = True
                        ApplicationCommands.Connect.Enabled = False
                        ApplicationCommands.Disconnect.Enabled = True

                    Else
                        contextualBoutonExecuteServer.Enabled = False
                        contextualBoutonDeleteServer.Enabled = False
                        AdvandcedDelete.Enabled = False
                        contextualBoutonRenameServer.Enabled = False
                        contextualBoutonDownloadServer.Enabled = False
                        butDownloadXP.Enabled = False
                        contextualBoutonCreateNewFolderServer.Enabled = False
                        boutonProperties.Enabled = False
                        boutonRemove.Enabled = False
                        boutonAdd.Enabled = True
                        boutonConnect.Enabled = False
                        boutonDisconnect.Enabled = False
                        ApplicationCommands.Connect.Enabled = False
                        ApplicationCommands.Disconnect.Enabled = False

                    End If
                End If
            Else
                ' Disconnected: every remote file action is off. The server list's selection now
                ' drives the site buttons below.
                ApplicationCommands.Disconnect.Enabled = False
                boutonDisconnect.Enabled = False
                contextualBoutonUploadLocal.Enabled = False
                butUploadXP.Enabled = False
                contextualBoutonDeleteServer.Enabled = False
                AdvandcedDelete.Enabled = False
                contextualBoutonRenameServer.Enabled = False
                contextualBoutonDownloadServer.Enabled = False
                butDownloadXP.Enabled = False
                contextualBoutonExecuteServer.Enabled = False
                contextualBoutonCreateNewFolderServer.Enabled = False
                ' Site buttons by selection count: 0 allows only Add. 1 allows Properties, Remove,
                ' Add and Connect. 2 or more allow Remove and Add, since Properties and Connect
                ' need a single entry.
                If listServer.SelectedItems.Count = 0 Then
                    boutonProperties.Enabled = False
                    boutonRemove.Enabled = False
                    boutonAdd.Enabled = True
                    boutonConnect.Enabled = False
                    ApplicationCommands.Connect.Enabled = False
                ElseIf listServer.SelectedItems.Count = 1 Then
                    boutonProperties.Enabled = True
                    boutonRemove.Enabled = True
                    boutonAdd.Enabled = True
                    boutonConnect.Enabled = True
                    ApplicationCommands.Connect.Enabled = True
                Else
                    boutonProperties.Enabled = False
                    boutonRemove.Enabled = True
                    boutonAdd.Enabled = True
                    boutonConnect.Enabled = False
                    ApplicationCommands.Connect.Enabled = False
                End If

                ' Local actions when disconnected follow the selection count. Upload is not set
                ' here, because it was already turned off above.
                If listLocal.SelectedItems.Count = 0 Then
                    contextualBoutonDeleteLocal.Enabled = False
                    contextualBoutonRenameLocal.Enabled = False
                    contextualBoutonExecuteLocal.Enabled = False
                ElseIf listLocal.SelectedItems.Count = 1 Then
                    contextualBoutonRenameLocal.Enabled = True
                    contextualBoutonDeleteLocal.Enabled = True
                    contextualBoutonExecuteLocal.Enabled = True
                Else
                    contextualBoutonRenameLocal.Enabled = False
                    contextualBoutonDeleteLocal.Enabled = True
                    contextualBoutonExecuteLocal.Enabled = True
                End If

            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns only the part after the last backslash, and only when the file exists. Otherwise it
    ''' returns an empty string, which callers must treat as "no file". filepath must not be
    ''' Nothing, because Trim is called on it first.
    ''' </summary>
    Public Function ExtractFilename(ByVal filepath As String) As String

        ' The trim applies only to this test, so "C:\dir\ " with trailing spaces counts as a
        ' folder and yields an empty string.
        If filepath.Trim.EndsWith("\") Then Return String.Empty

        ' Only the backslash is searched for as a separator here.
        Dim lastIndex As Integer = filepath.LastIndexOf("\"c)

        If lastIndex = -1 Then
            'Alors , on abandonne. Là , soit c'est un fichier dans le même répertoire, 
            'soit c'est vraiment une erreur.
            Dim testPath As String
            ' A bare name is tried against the process's current directory. For example,
            ' "notes.txt" becomes the current directory plus "notes.txt", and the input is
            ' returned unchanged if that file exists.
            testPath = System.Environment.CurrentDirectory & Path.DirectorySeparatorChar & filepath
            If File.Exists(testPath) Then
                Return filepath 'Parce que c'est le chemin du fichier "local".
            Else
                Return String.Empty
            End If
        Else
            ' Example: "C:\sites\index.html" has its last backslash at index 8, so an existing
            ' file gives Substring(9), which is "index.html".
            If File.Exists(filepath) Then Return filepath.Substring(lastIndex + 1)
            Return String.Empty
        End If

    End Function


    ''' <summary>
    ''' Runs on every keystroke. Clearing the box restores full listings, and any other text filters
    ''' the lists and sets search so CheckControlContext stops changing selection-based buttons.
    ''' </summary>
    Private Sub searchText_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles searchText.TextChanged
        If searchText.Text = "" Then
            ' The remote list is reloaded only while connected. Without a session there is nothing
            ' to list on that side.
            If CurrentlyConnected() Then
                RefreshRemoteFiles()
                RefreshLocalFiles()
                search = False
            Else
                RefreshLocalFiles()
                search = False
            End If
        Else
            If CurrentlyConnected() Then
                ' Both sides are filtered when connected, and only the local side otherwise.
                ' SaveConnections is called after filtering in both cases.
                SearchLocal()
                SearchServer()
                SaveConnections()
                search = True
                ' Focus returns to the box and the caret moves to the end, so typing continues
                ' after the list refresh without jumping to the start of the text.
                searchText.Focus()
                searchText.SelectionStart = searchText.Text.Length
            Else
                SearchLocal()
                SaveConnections()
                search = True
                searchText.Focus()
                searchText.SelectionStart = searchText.Text.Length
            End If
        End If
    End Sub
End Class
