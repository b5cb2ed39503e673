Imports System.ComponentModel
Imports System.Collections.ObjectModel

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    'Permet de savoir le chemin relatif lors du parcours de
    'l'arborescence de dossiers

    'Collection servant lors du téléchargement

    'La collection suivante sert à contenir tous les extensions de
    'fichiers du dossier local courant

    'Dans la liste locale, les images utilisées sont dans une
    'ImageList (il faut donc deux listes, une pour le mode normal
    'et l'autre pour le mode grandes-icônes)

    'Permet d'abandonner un lot de fichiers en cours
    'True si répertoire courant = racine

    'Forms utilisés pour le dialogue concernant les fichiers à écraser

    'Permet de savoir les lecteurs disponibles en local

    ' Retourne l'index dans la listview du bon bitmap en fonction du fichier ou du dossier. Si le bitmap
    ' n'existe pas encore, le crée et l'ajoute à l'imagelist tout en retournant son index. Le nom à
    'afficher retourné dans disaplyName ne possède pas nécessairement l'extension.
    Private Function GetLocalBitmap(ByVal de As DirEntry, ByRef displayName As String, ByVal remote As Boolean) As Integer

        Dim filename As String = ""

        If remote Then
            filename = de.filename
        Else
            filename = de.fullpath
        End If

        ' Folder-like entries use the fixed image indexes 0 to 3, so the ImageLists must keep
        ' those four images first.
        If de.dType = DirEntryType.DET_DESKTOP Then
            If Not remote Then
                displayName = de.filename
            End If
            Return IMAGE_INDEXES.IMG_DESKTOP
        Else
            If de.dType = DirEntryType.DET_MY_DOCUMENTS Then
                If Not remote Then
                    displayName = de.filename
                End If
                Return IMAGE_INDEXES.IMG_MY_DOCUMENTS
            Else
                If de.dType = DirEntryType.DET_MY_COMPUTER Then
                    If Not remote Then
                        displayName = de.filename
                    End If
                    Return IMAGE_INDEXES.IMG_MY_COMPUTER
                Else
                    If de.dType = DirEntryType.DET_DIRECTORY Then
                        If Not remote Then
                            displayName = de.filename
                        End If
                        Return IMAGE_INDEXES.IMG_FOLDER
                    End If
                End If
            End If
        End If

        'OK, là c'est un fichier
        Dim strExt As String = System.IO.Path.GetExtension(filename)
        Dim strType As String
        ' The cache key is the upper-case extension, so all files of one type share an icon. .EXE
        ' and .LNK files are keyed by their own name because each can have its own icon.
        Select Case strExt.ToUpper
            Case ""
                strType = "<NONE>"
            Case ".EXE" ' type .exe
                strType = filename
            Case ".LNK" ' type .lnk
                strType = filename
            Case Else
                strType = strExt.ToUpper
        End Select

        ' Each drive gets its own cache entry keyed by its name.
        If de.dType = DirEntryType.DET_DRIVE Then
            strType = filename
        End If

        Dim index As Integer = -1

        'Si le type existe déja, récupère l'index correspondant
        If colExtensions.Contains(strType) Then
            index = colExtensions.Item(strType)
        End If

        If index <> -1 Then
            'Si le type existe déja
            If Not remote Then
                ' A cached type still needs the shell display name for a local file; remote
                ' entries keep the name the caller already has.
                m_iconExtractor.GetDisplayNameFromFilename(filename, displayName)
            End If
            Return index
        Else

            Dim hbitmap As Long

            'Si le type doit être crée
            If remote Then
                ' Remote files do not exist locally, so the icon is looked up from the name alone.
                m_iconExtractor.GetIconFromName(filename, 0, hbitmap)
            Else
                m_iconExtractor.GetIconFromFilename(filename, 0, hbitmap, displayName)
            End If
            imgIconsSmall.Images.Add(System.Drawing.Bitmap.FromHbitmap(New IntPtr(hbitmap)))
            ' The bitmap handle is released right after conversion, so no GDI handle is left
            ' behind on any call.
            m_iconExtractor.DeleteBitmap(hbitmap)

            If remote Then
                m_iconExtractor.GetIconFromName(filename, -1, hbitmap)
            Else
                m_iconExtractor.GetIconFromFilename(filename, -1, hbitmap, displayName)
            End If
            imgIconsLarge.Images.Add(System.Drawing.Bitmap.FromHbitmap(New IntPtr(hbitmap)))
            m_iconExtractor.DeleteBitmap(hbitmap)
            ' The index comes from the small list but also serves the large one, which holds only
            ' while both lists gain exactly one image per new type.
            colExtensions.Add(imgIconsSmall.Images.Count - 1, strType)

            'Retourne le dernier élement, donc correspondant
            'au type
            Return imgIconsSmall.Images.Count - 1
        End If

    End Function

    'Réaction au changement de dossier du côté serveur, au moyen de la
    'barre d'information intégrée (l'appel de dialogue a déja été fait lors
    'd'un appui sur retour chariot ou activation de la flèche Valider)
    Private Sub AttemptRemoteDirChange(ByVal newDir As String)
        'On annule l'abandon éventuel de lot de fichiers
        m_abortBatch = False
        Cursor = Cursors.WaitCursor


        Try

            FtpOperationInProgress = True

            Dim changed As Boolean
            'Essaie vainement de passer dans le changement
            Try
                'CDUP si demandé (has to be handled separately)
                If newDir = "<CDUP>" Then
                    ' "<CDUP>" is a marker value, not a folder name, and is sent as a move to the
                    ' parent folder.
                    changed = multiXceed.ChangeToParentFolder()
                Else
                    changed = multiXceed.SetCurrentFolder(newDir)
                End If
            Catch
                MsgBox(ResMan.GetString("ChrDirFailed"), MsgBoxStyle.Exclamation)
                ' Exit Sub still runs the Finally block, so FtpOperationInProgress and the cursor
                ' are reset on this path too.
                Exit Sub
            End Try
            ' A refused change has already shown ChrDirFailed.
            If Not changed Then Exit Sub

            ' The bar is only updated after the server accepted the folder change, with the
            ' folder's path as the client keeps it.
            UpdateRemoteBar(multiXceed.GetCurrentFolder)

        Catch ex As System.Exception When m_abortBatch = True
            'Abandon de l'opération suite à une action de l'utilisateur
            Exit Sub
        Catch e As Exception
            'Autre erreur
            MsgBox(ResMan.GetString("ExceptionMsg") + vbCrLf + e.Message, MsgBoxStyle.Critical)
            Exit Sub
        Finally

            FtpOperationInProgress = False
            Cursor = DefaultCursor

        End Try
    End Sub

    'Résout le chemin complet important un fichier ".lnk"
    'Puis fourni toutes les informations au sujet de la destination
    'du raccourci
    Private Sub ResolveDe(ByRef de As DirEntry)

        If de.fullpath <> "" Then
            ' When the shortcut cannot be resolved, targetPath stays empty and de is left as it was.
            If New IO.FileInfo(de.fullpath).Extension = ".lnk" Then
                Dim targetPath As String = ""

                m_util.LnkResolve(Me.Handle, de.fullpath, targetPath)

                'Si la destination existe, ajoute au tableau des descripteurs
                'd'éléments du répertoire courant
                If targetPath <> "" Then
                    de = New DirEntry
                    de.filename = System.IO.Path.GetFileName(targetPath)
                    de.fullpath = targetPath
                    If New IO.DirectoryInfo(targetPath).Exists Then
                        Dim dirInfo As New IO.DirectoryInfo(targetPath)
                        de.dType = DirEntryType.DET_DIRECTORY
                        de.lSize = 0
                        ' Dates use the sortable "yyyy-MM-dd HH:mm:ss" form, which CheckOverwrites
                        ' compares as strings.
                        de.sDate = Format(dirInfo.CreationTime, "yyyy-MM-dd HH:mm:ss")
                        ' Directory paths end in "\" here, as in
                        ' CreateDirEntryCollectionFromFilenames; CheckOverwrites relies on that
                        ' form.
                        de.fullpath &= "\"
                    Else
                        de.dType = DirEntryType.DET_FILE
                        de.lSize = FileLen(targetPath)
                        de.sDate = Format(FileDateTime(targetPath), "yyyy-MM-dd HH:mm:ss")
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub GiveLocalFocus()
        Try
            ' Throws when the list is empty; the empty Catch lets the focus still move to the
            ' list.
            listLocal.Items.Item(0).Selected = True
        Catch
        End Try
        listLocal.Focus()

    End Sub

    Private Sub ExecuteServer()
        Dim sel As ListViewItem

        sel = listServer.FocusedItem
        If sel IsNot Nothing Then
            Dim de As DirEntry

            de = CType(sel.Tag, DirEntry)

            ' Remote entries may carry only a name, so the name also serves as the path.
            If de.fullpath Is Nothing Then de.fullpath = de.filename

            If de.dType = DirEntryType.DET_DIRECTORY Then 'ENTRE DANS LE REP. EN DOUBLE-CLIQUANT
                listServer_ItemActivate(Nothing, Nothing)
            Else
                ExecuteShellAction(de, "", False)
            End If
        End If
    End Sub

    'Dans l'interface, doit charger ce qui est dans le
    'répertoire marqué "LOCAL" (de façon concurrente au
    'chargement d'une liste serveur)
    Private Sub LmSystemCombo1_SelectionChanged() Handles LmSystemCombo1.SelectionChanged
        ' Static, so only the first notification ever raised is ignored; later ones reload the
        ' list.
        Static bSkip As Boolean = True

        If bSkip Then
            bSkip = False
            Exit Sub
        End If

        RefreshLocalFiles()
        CheckControlContext()
    End Sub

    'Permet de savoir si le changement de dossier est un Backspace ou pas
    Private Sub LmSystemCombo1_SelectionChanging(ByVal newSelection As String, ByRef cancel As Boolean) Handles LmSystemCombo1.SelectionChanging
        ' A back navigation sets _backed so its own change is not pushed again; the flag only
        ' lasts for one change. A cancelled change takes its push back off.
        Dim pushed As Boolean = Not _backed
        If pushed Then
            _lastFolder.Push(LmSystemCombo1.CurrentDir)
        Else
            _backed = False
        End If

        'Tout ceci vérifie que le lecteur est bien ouvrable
        'en local
        Select Case Mid(newSelection, 1, 1)
            'True si double-cliqué sur "Bureau", "Poste de travail"
            'ou "Mes documents"
            Case "<" 'Ne rien faire
                ' Entries starting with "<" skip the existence check below.
                Exit Sub

                'True si double-cliqué sur un lecteur (A:, C:, etc...)
            Case "\", "/" 'Rien à faire, géré par shell

                'Pour tout autre lecteur, on vérifie qu'il est actif
            Case Else
                Try
                    ' Drive letters map to indexes from "A" = 0, so "C" is 2. Dir throws when the
                    ' drive is not ready, and the Catch cancels the change.
                    Dir(DriveDirectory(Asc(UCase(Mid(newSelection, 1, 1))) - 65))
                Catch
                    MsgBox(Mid(newSelection, 1, 1) + ":\ " + ResMan.GetString("DriveNotReady") + vbCrLf + vbCrLf +
                           ResMan.GetString("RemovableMedia") + vbCrLf + ResMan.GetString("NetworkDrive"),
                           MsgBoxStyle.Exclamation)
                    cancel = True
                    If pushed Then _lastFolder.Pop()
                    Exit Sub
                End Try
        End Select

        Try
            ' A missing folder is reported through the same Catch that cancels the change.
            If Not IO.Directory.Exists(newSelection) Then
                Throw New Exception()
            End If

        Catch e As Exception
            'N'INTERFERE PAS LORS D'UN CHANGEMENT DE PERIPHERIQUE
            MsgBox(ResMan.GetString("ChrDirFailed"), MsgBoxStyle.Exclamation)
            'Abandonne si le répertoire n'existe pas
            cancel = True
            If pushed Then _lastFolder.Pop()
        End Try

    End Sub

    Private Sub boutonAdd_Click(sender As Object, e As EventArgs) Handles boutonAdd.Click
        AddConnection()
    End Sub

    Private Sub AddConnection(Optional connect As Boolean = False)
        Dim currentConnection As New DALSATIXHostingServer()
        currentConnection.type = ConnectionType.CUSTOM
        Dim connectionForm As New FormConnection(currentConnection)
        connectionForm.ShowDialog()
        If connectionForm.DialogResult = DialogResult.OK Then
            ' g_connections is keyed by display name; a Collection throws when the same key is
            ' added twice.
            g_connections.Add(currentConnection, currentConnection.displayName)
            ' The remote list only shows connections at the root, so the new entry is added there
            ' and nowhere else.
            If m_atRootRemote Then
                'Add the new connection to the list on the right under the root folder
                Dim lvi As ListViewItem = listServer.Items.Add(currentConnection.displayName)
                lvi.ImageIndex = IMAGE_INDEXES.IMG_CONNECTION
                lvi.Selected = True
            End If
            SaveConnections()

            CheckControlContext()
            If connect Then
                EstablishConnection(currentConnection, True)
                ' The form is disposed on both paths; the early exit skips the Dispose below.
                connectionForm.Dispose()
                Exit Sub
            End If
        End If
        connectionForm.Dispose()
    End Sub

    Public Sub OpenHelp(topic As Integer)
        ' The help file is looked up beside the executable.
        Dim helpFile As String = IO.Path.GetDirectoryName(Application.ExecutablePath) + "\" + ResMan.GetString("HELPFILE")
        m_help.WinHelpA(Me.Handle, helpFile, topic)
    End Sub

    Private Sub boutonProperties_Click(sender As Object, e As EventArgs) Handles boutonProperties.Click
        EditConnectionProperties()
    End Sub

    Private Function getConnectionFromDisplayName(displayName As String) As DALSATIXHostingServer
        Dim connection As DALSATIXHostingServer = Nothing

        ' g_connections is 1-based. The first match wins, and Nothing comes back when no name
        ' matches.
        For i = 1 To g_connections.Count
            If g_connections(i).displayName = displayName Then
                connection = g_connections(i)
                Exit For
            End If
        Next

        Return connection
    End Function

    Private Sub EditConnectionProperties()
        Dim selectedConnectionText As String
        Dim selectedConnection As DALSATIXHostingServer

        If listServer.SelectedItems.Count > 0 Then
            Dim selectedItem As ListViewItem = listServer.SelectedItems.Item(0)
            selectedConnectionText = selectedItem.Text
            selectedConnection = getConnectionFromDisplayName(selectedConnectionText)

            If Not IsNothing(selectedConnection) Then
                Dim propertiesForm As New FormConnection(selectedConnection)
                propertiesForm.ShowDialog()
                If propertiesForm.DialogResult = DialogResult.OK Then
                    ' The list item takes the display name as edited, so it matches
                    ' getConnectionFromDisplayName later on.
                    selectedItem.Text = selectedConnection.displayName
                    SaveConnections()
                End If
                propertiesForm.Dispose()
            End If
        End If
    End Sub

    Private Sub SearchLocal()
        listServer.HideSelection = False
        listLocal.Focus()
        Dim i As Integer
        'On n'affiche que les fichiers contenant searchText.Text
        For i = 0 To listLocal.Items.Count - 1
            listLocal.Items.Item(i).Selected = False
            ' Contains is case-sensitive, so the search term must match the case.
            If listLocal.Items.Item(i).SubItems(0).Text.Contains(searchText.Text) Then
                listLocal.Items.Item(i).Selected = True
            End If
        Next

        For Each item As ListViewItem In listLocal.Items.Cast(Of ListViewItem).ToArray()
            If item.Selected = False Then
                item.Remove()
            End If
        Next
    End Sub

    Private Sub SearchServer()
        listLocal.HideSelection = False
        listServer.Focus()
        Dim i As Integer
        'On n'affiche que les fichiers contenant searchText.Text
        For i = 0 To listServer.Items.Count - 1
            listServer.Items.Item(i).Selected = False
            If listServer.Items.Item(i).SubItems(0).Text.Contains(searchText.Text) Then
                listServer.Items.Item(i).Selected = True
            End If
        Next

        For Each item As ListViewItem In listServer.Items.Cast(Of ListViewItem).ToArray()
            If item.Selected = False Then
                item.Remove()
            End If
        Next
    End Sub

    'Ouvre le formulaire Options
    Private Sub butOptions_Click(sender As Object, e As EventArgs) Handles butOptions.Click
        Options()
    End Sub

    ' Convertit un tableau de filenames à une collection DirEntry
    Public Function CreateDirEntryCollectionFromFilenames(ByRef filenames() As String) As Microsoft.VisualBasic.Collection
        ' Parcours les filenames et peuple une collection d'enregistrements DirEntry
        Dim i As Integer
        Dim coldes As New Microsoft.VisualBasic.Collection
        For i = 0 To filenames.Length - 1
            Dim de As New DirEntry
            If System.IO.Directory.Exists(filenames(i)) Then

                de.dType = DirEntryType.DET_DIRECTORY
                ' The trailing "\" marks a directory path; CheckOverwrites expects it there.
                de.fullpath = filenames(i) & "\"
                de.lSize = 0
                Dim dirinfo As New System.IO.DirectoryInfo(filenames(i))
                de.sDate = Format(dirinfo.CreationTime, "yyyy-MM-dd HH:mm:ss")
            Else
                de.dType = DirEntryType.DET_FILE
                de.fullpath = filenames(i)
                ' FileLen throws when the path is neither a folder nor an existing file.
                de.lSize = FileLen(filenames(i)) 'Obtient la longueur du fichier filename(i)
                de.sDate = Format(FileDateTime(filenames(i)), "yyyy-MM-dd HH:mm:ss") ' = date de modification du fichier
            End If
            de.filename = System.IO.Path.GetFileName(filenames(i))
            coldes.Add(de)
        Next i

        Return (coldes)
    End Function


    ' Vérifie que des fichiers seront écrasés et propose de passer outre
    Private Function CheckOverwrites(ByVal transfer As Microsoft.VisualBasic.Collection, ByRef renames As Dictionary(Of String, String)) As Boolean

        Dim de, decmp As DirEntry
        Dim bSearchForConflicts As Boolean

        ' colFilestoTransfer is rebuilt on every call; when the user cancels, the function returns
        ' False with the collection only partly filled.
        colFilestoTransfer.Clear()
        ' parcours de la liste des fichiers locaux concernés par le transfert, et on recherche les fichiers déjà existants qui pourraient être écrasés

        For i As Integer = transfer.Count To 1 Step -1
            de = CType(transfer.Item(i), DirEntry)

            If de.dType = DirEntryType.DET_FILE Then
                bSearchForConflicts = True
                ' Repeats while the user keeps choosing rename, so each new name is checked
                ' against the remote list again until it no longer collides.
                While bSearchForConflicts
                    bSearchForConflicts = False

                    ' cherche dans la liste des fichiers distants s'il en est un portant le même nom que le fichier à transférer
                    Dim filename = de.filename
                    ' renames maps a local file name to the remote name the user picked, so later
                    ' lookups compare against the chosen name rather than the original one.
                    If renames.ContainsKey(de.filename) Then filename = renames(de.filename)

                    For Each Item As ListViewItem In listServer.Items
                        If Item.Text = filename Then
                            'if so => proposer de le remplacer (en prévenant si le fichier local est plus récent que le distant), de le renommer, ou de l'ignorer ( yes/no/cancel )
                            decmp = CType(Item.Tag, DirEntry)

                            'only prompt when the user did not already specified his will for the current batch of files
                            If Not m_frmFileAlreadyExists.action Then
                                m_frmFileAlreadyExists.sourceNameLabel.Text = de.fullpath
                                m_frmFileAlreadyExists.targetNameLabel.Text = Item.Text
                                m_frmFileAlreadyExists.sourceSizeLabel.Text = CStr(de.lSize) + " Bytes"
                                m_frmFileAlreadyExists.targetSizeLabel.Text = CStr(decmp.lSize) + " Bytes"
                                m_frmFileAlreadyExists.ShowDialog()
                            End If
                            If m_frmFileAlreadyExists.canceled Then
                                CheckOverwrites = False
                                Exit Function
                            End If

                            If m_frmFileAlreadyExists.overwriteNewer Then
                                ' Compares the dates as strings, which orders them in time only
                                ' because both sides use the sortable "yyyy-MM-dd HH:mm:ss" form.
                                If (decmp.sDate > de.sDate) Then 'local file is older than the remote one => delete from the list
                                    transfer.Remove(i) ' do not transfer it
                                End If
                            ElseIf m_frmFileAlreadyExists.rename Then
                                m_frmTextPopup.newFileName.Text = System.IO.Path.GetFileNameWithoutExtension(filename)
                                m_frmTextPopup.textName.Text = System.IO.Path.GetFileNameWithoutExtension(filename)
                                m_frmTextPopup.ShowDialog()
                                If m_frmTextPopup.canceled Then
                                    transfer.Remove(i) ' do not transfer it
                                Else
                                    Dim extension As String = System.IO.Path.GetExtension(de.filename)
                                    renames(de.filename) = m_frmTextPopup.getnameText() & extension
                                    bSearchForConflicts = True ' search for further conflicts on the new name
                                End If
                            ElseIf m_frmFileAlreadyExists.skip Then
                                transfer.Remove(i) ' do not transfer it
                            End If

                            Cursor = Cursors.WaitCursor
                            Exit For
                        End If
                    Next Item
                End While

            ElseIf de.dType = DirEntryType.DET_DIRECTORY Then
                'need to check the remote folder, too
                Dim dirAlreadyExists = False
                For Each Item As ListViewItem In listServer.Items
                    If Item.Text = de.filename Then

                        decmp = CType(Item.Tag, DirEntry)
                        ' A remote item with the same name that is not a folder does not count, so
                        ' the folder is still queued for creation.
                        If decmp.dType <> DirEntryType.DET_DIRECTORY Then
                            Exit For
                        End If
                        dirAlreadyExists = True
                        Exit For
                    End If
                Next Item
                If dirAlreadyExists = False Then
                    ' need to create the remote folder
                    colFilestoTransfer.Add(de)
                End If

                ' il faut verifier si on a donne ce dossier pour écrasement de la part de l'utilisateur pour poursuivre
                Dim separatorPos As Integer = de.fullpath.Length - 2
                While de.fullpath(separatorPos) <> "\" AndAlso de.fullpath(separatorPos) <> IO.Path.DirectorySeparatorChar
                    separatorPos -= 1
                End While
                Dim parent As String = de.fullpath.Remove(separatorPos + 1)
                ' Remote contents are only listed when the folder already exists; a new folder has
                ' no remote files that could conflict.
                If CheckOverwrites(parent, de.filename, renames, dirAlreadyExists) = False Then
                    ' on annulé l'écrasement
                    CheckOverwrites = False
                    Exit Function
                End If
            End If
        Next i

        ' copier dans colFilestoTransfer (s'il n'y a pas déjà été copié par l'étape précédente) tous les dossiers distants et tous les fichiers non conflictuels
        For Each de In transfer
            If de.dType = DirEntryType.DET_FILE Then
                colFilestoTransfer.Add(de)
            End If
        Next de

        Return (True)

    End Function

    ' Vérifie que des fichiers seront écrasés dans le dossier distant courant et tous ses sous-dossiers et propose de passer outre
    Private Function CheckOverwrites(ByVal root As String, ByVal path As String, ByRef renames As Dictionary(Of String, String), remote As Boolean) As Boolean
        Dim filesToCopy, bSearchForConflicts As Boolean
        Dim remoteContents As List(Of LMRemoteFile) = Nothing

        If remote Then
            remoteContents = multiXceed.GetFolderContents(path)
        End If

        ' Add local files to be transfered
        Dim directory As New IO.DirectoryInfo(root + path)

        For Each file In directory.EnumerateFiles()
            filesToCopy = True
            Dim de As DirEntry
            de.dType = DirEntryType.DET_FILE
            ' Le préfixe fait parti du path quand on requête la liste des fichiers du serveur distant
            de.filename = path & "\" & file.Name
            de.fullpath = file.FullName
            de.lSize = file.Length
            de.sDate = Format(file.LastWriteTime, "yyyy-MM-dd HH:mm:ss")

            ' Seulement si le dossier distant contient des fichiers,
            ' check conflicts with existing remote file, if any
            If remoteContents IsNot Nothing Then
                bSearchForConflicts = True
                While bSearchForConflicts
                    bSearchForConflicts = False

                    ' cherche dans la liste des fichiers distants s'il en est un portant le meme nom que le fichier a transferer
                    Dim filename = file.Name
                    If renames.ContainsKey(de.filename) Then
                        ' renames values here are full relative paths, so only the part after the
                        ' last "\" is compared with the names in the remote listing.
                        filename = renames(de.filename).Substring(renames(de.filename).LastIndexOf("\", StringComparison.Ordinal) + 1)
                    End If

                    For Each Item As LMRemoteFile In remoteContents
                        If Item.Name = filename Then
                            'if so => proposer de le remplacer (en prévenant si le fichier local est plus récent que le distant), de le renommer, ou de l'ignorer ( yes/no/cancel )
                            'only prompt when the user did not already specified his will for the current batch of files
                            If Not m_frmFileAlreadyExists.action Then

                                m_frmFileAlreadyExists.sourceNameLabel.Text = de.fullpath
                                m_frmFileAlreadyExists.targetNameLabel.Text = path & "\" & Item.Name
                                m_frmFileAlreadyExists.sourceSizeLabel.Text = CStr(de.lSize) + " Bytes"
                                m_frmFileAlreadyExists.targetSizeLabel.Text = CStr(Item.Size) + " Bytes"
                                m_frmFileAlreadyExists.ShowDialog()
                            End If
                            If m_frmFileAlreadyExists.canceled Then
                                CheckOverwrites = False
                                Exit Function
                            End If

                            If m_frmFileAlreadyExists.overwriteNewer Then
                                ' Unlike the top-level check, this compares real DateTime values,
                                ' taking them from the remote listing and the local last write
                                ' time.
                                If (Item.DateTime.CompareTo(file.LastWriteTime) > 0) Then 'remote file is younger than local one
                                    filesToCopy = False ' do not transfer it
                                End If
                            ElseIf m_frmFileAlreadyExists.rename Then
                                m_frmTextPopup.newFileName.Text = System.IO.Path.GetFileNameWithoutExtension(filename)
                                m_frmTextPopup.textName.Text = System.IO.Path.GetFileNameWithoutExtension(filename)
                                m_frmTextPopup.ShowDialog()
                                If m_frmTextPopup.canceled Then
                                    filesToCopy = False ' do not transfer it
                                Else
                                    Dim extension As String = file.Extension
                                    renames(de.filename) = path & "\" & m_frmTextPopup.getnameText() & extension
                                    bSearchForConflicts = True ' search for further conflicts on the new name
                                End If
                            ElseIf m_frmFileAlreadyExists.skip Then
                                filesToCopy = False ' do not transfer it
                            End If
                            Cursor = Cursors.WaitCursor
                            Exit For
                        End If
                    Next Item
                End While
            End If

            ' With no remote listing every local file is queued, since there is nothing to
            ' overwrite.
            If filesToCopy Then
                'le fichier distant est le plus récent ou n'existe pas
                colFilestoTransfer.Add(de)
            End If
        Next file

        ' Recurse in folders
        For Each directoryInfo In directory.EnumerateDirectories()
            Dim dirAlreadyExists As Boolean = False
            If remoteContents IsNot Nothing Then
                For Each Item As LMRemoteFile In remoteContents
                    If directoryInfo.Name = Item.Name Then
                        If Item.Type <> LMFtpItemType.Folder Then
                            Exit For
                        End If
                        dirAlreadyExists = True
                        Exit For
                    End If
                Next Item
            End If

            If dirAlreadyExists = False Then
                ' On veut créer un dossier distant avec contenu local
                Dim de As DirEntry
                de.dType = DirEntryType.DET_DIRECTORY
                de.filename = path & "\" & directoryInfo.Name
                de.fullpath = directoryInfo.FullName
                de.lSize = 0
                de.sDate = Format(directoryInfo.CreationTime, "yyyy-MM-dd HH:mm:ss")
                ' Queued before the recursion below, so the folder comes ahead of its contents.
                colFilestoTransfer.Add(de)
            End If


            ' il faut verifier si on a donne ce dossier pour écrasement de la part de l'utilisateur pour poursuivre
            If CheckOverwrites(root, path & "\" & directoryInfo.Name, renames, dirAlreadyExists) = False Then
                ' on annulé l'écrasement
                CheckOverwrites = False
                Exit Function
            End If
        Next directoryInfo

        CheckOverwrites = True
    End Function

    'Permet de récupérer les éléments du dossier local de façon
    'récursive, l'arborescence servant de base au téléchargement
    Private Sub GetLocalBranch(ByRef colFiles As Microsoft.VisualBasic.Collection, ByVal directory As String)
        'Récupère la liste des fichiers locaux (le paramètre false
        'permet de ne pas filtrer le type de fichiers)
        GetLocalFiles(colFiles, directory, False)

        Dim de As DirEntry
        'Descend dans les éventuels sous-dossiers (la collection
        's'agrandit pendant le parcours)
        Dim i As Integer = 1
        ' Count is read on every pass, so entries that GetLocalFiles appends during the loop are
        ' visited too; the tree is walked breadth first.
        While i <= colFiles.Count
            de = CType(colFiles.Item(i), DirEntry)
            If de.dType = DirEntryType.DET_DIRECTORY Then
                ' relativeLocalPath holds the name of the folder being expanded while
                ' GetLocalFiles runs, and is cleared once the walk ends.
                relativeLocalPath = de.filename
                GetLocalFiles(colFiles, de.fullpath, True)
            End If
            i += 1
        End While

        'Provoque une remise à zéro
        relativeLocalPath = ""
    End Sub

    'Permet d'afficher à chaque fois la boîte avertissant d'un
    'problème de connection avec le serveur
    Private Sub MsgBoxDisconnected()
        Dim frm As Form

        frm = Me
        ' The progress form owns the message when it is showing, so the box opens in front of it.
        If m_frmProgress.Visible Then frm = m_frmProgress

        Elegant.Ui.MessageBox.Show(frm, ResMan.GetString("ConnectionLost"), "", Elegant.Ui.MessageBoxButtons.OK, Elegant.Ui.MessageBoxIcon.Exclamation)
    End Sub
End Class
