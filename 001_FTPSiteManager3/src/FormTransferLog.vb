Public Class FormTransferLog
    Inherits DialogForm

    Private m_frmmain As FormMain

    Public Sub New(ByVal frmmain As FormMain)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        m_frmmain = frmmain
    End Sub

    ''' <summary>
    ''' Holds every failed entry, directories included; the list view shows only files. Indexed from
    ''' 1.
    ''' </summary>
    Private m_colFailed As Collection = New Collection
    Friend Sub PushDirEntry(ByRef de As Globals.DirEntry, ByVal errorMsg As String)
        m_colFailed.Add(de)

        ' Directories get no row, so they cannot be deselected and every retry includes them.
        If de.dType <> Globals.DirEntryType.DET_DIRECTORY Then
            Dim lvw As ListViewItem = lvwLog.Items.Add(de.filename)
            ' Only CR LF pairs are removed, keeping the message on one row; a lone CR or LF stays.
            lvw.SubItems.Add(Replace(errorMsg, vbCrLf, ""))
            ' The tag maps a selected row back to its entry.
            lvw.Tag = de
        End If
    End Sub

    Public Sub clear()
        m_colFailed.Clear()
        m_retriesCollection.Clear()
        lvwLog.Items.Clear()
    End Sub
    ''' <summary>
    ''' True if some failed entry is a file, which has a row to show; False when empty.
    ''' </summary>
    Public ReadOnly Property ShowRequired() As Boolean
        Get
            Dim n As Int32, de As Globals.DirEntry
            For n = 1 To m_colFailed.Count
                de = m_colFailed.Item(n)
                If de.dType <> Globals.DirEntryType.DET_DIRECTORY Then
                    Return True
                End If
            Next n

            Return False
        End Get
    End Property

    Private m_retriesCollection As Collection = New Collection
    Public ReadOnly Property RetriesCollection() As Collection
        Get
            Return m_retriesCollection
        End Get
    End Property


    Private Sub butRetryAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butRetryAll.Click
        Dim de As Globals.DirEntry
        For Each de In m_colFailed
            ' Entries are appended to any already there; only clear() empties the list, so
            ' repeated retries before it add duplicates.
            m_retriesCollection.Add(de)
        Next de

        Me.Hide()
    End Sub

    Private Sub butRetrySelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butRetrySelected.Click
        Dim n As Int32, de As Globals.DirEntry
        'First add in all folders
        For n = 1 To m_colFailed.Count
            de = m_colFailed.Item(n)
            If de.dType = Globals.DirEntryType.DET_DIRECTORY Then m_retriesCollection.Add(de)
        Next n

        'Now add in selected file entries
        For n = 0 To lvwLog.Items.Count - 1
            If lvwLog.Items.Item(n).Selected Then
                de = lvwLog.Items.Item(n).Tag
                m_retriesCollection.Add(de)
            End If
        Next n

        Me.Hide()
    End Sub

    Private Sub butClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butClose.Click
        ' Closing queues nothing; RetriesCollection keeps its contents.
        Me.Hide()
    End Sub

    Private Sub lvwLog_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwLog.SelectedIndexChanged
        ' Tracks the selection: with no row selected, Retry Selected is disabled.
        butRetrySelected.Enabled = (lvwLog.SelectedIndices.Count >= 1)
    End Sub
    '*******************************************************************************
    'NAME:          HelpDlg
    'DESCRIPTION:   Generic form helper procedure
    'PARAMETERS:    none
    'RETURNS:       void
    Private Sub HelpDlg()
        ' Display help file
        m_frmmain.OpenHelp(8)
    End Sub '*******************************************************************************
    'NAME:          ButHelp_Click
    'DESCRIPTION:   Button press handler for help button
    'PARAMETERS:    Standard win event handler parameters
    'RETURNS:       void
    Private Sub ButHelp_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) _
                              Handles ButHelp.Click
        HelpDlg()
    End Sub '*******************************************************************************
    'NAME:          FormTransferLog_HelpRequested
    'DESCRIPTION:   Event handler for the help events for this form
    'PARAMETERS:    Standard win event handler parameters
    'RETURNS:       void
    Private Sub FormTransferLog_HelpRequested(ByVal sender As System.Object, _
                                               ByVal hlpevent As System.Windows.Forms.HelpEventArgs) _
                                               Handles MyBase.HelpRequested
        HelpDlg()

    End Sub
End Class
