Imports System.IO
Imports System.Reflection

' The main window's jobs, each run through the program from its start on the local FTP (2121) and SFTP (2222) servers
' of servers/start.sh, with the test account ftpsm. Each test has its own folder on the server and a local one.
Public Class FormMainJobsTests
    Implements IDisposable

    Private Shared ReadOnly ServerHome As String = If(Environment.GetEnvironmentVariable("FTPSM_HOME"), "/srv/ftpsm")
    Private ReadOnly id As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly siteName As String = "HM " & id
    ' The test's folder as the server's disk holds it, and the local folder the site opens.
    Private ReadOnly serverDir As String = Path.Combine(ServerHome, "hm-" & id)
    Private ReadOnly localDir As String = Path.Combine(Path.GetTempPath(), "hm-" & id)
    Private frm As FormMain

    Public Sub New()
        Directory.CreateDirectory(serverDir)
        Directory.CreateDirectory(localDir)
        Run("chown", "ftpsm: " & serverDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            TestSupport.StopProgram(frm)
        Finally
            Directory.Delete(serverDir, True)
            Directory.Delete(localDir, True)
        End Try
    End Sub

    Private Shared Sub Run(exe As String, args As String)
        Using p As Process = Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' Saves the test's site as the Add dialog does (g_connections, SaveConnections), then starts the program.
    ''' </summary>
    Private Sub StartWithSite(Optional sftp As Boolean = False)
        g_connections = New Collection
        g_connections.Add(New DALSATIXHostingServer With {.displayName = siteName, .host = "127.0.0.1", .port = If(sftp, 2222, 2121),
                          .username = "ftpsm", .password = "ftpsm-pass", .type = ConnectionType.CUSTOM,
                          .authType = If(sftp, AuthenticationType.SFTP, AuthenticationType.NONE),
                          .remoteDir = "/hm-" & id, .localDir = localDir}, siteName)
        SaveConnections()
        frm = TestSupport.StartProgram()
    End Sub

    Private Function Items(list As ListView) As String()
        Return TestSupport.OnUi(frm, Function() list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
    End Function

    ''' <summary>
    ''' Selects the named rows as a click does: the list's MouseUp handler then sets the buttons.
    ''' </summary>
    Private Sub SelectItems(list As ListView, ParamArray names As String())
        TestSupport.OnUi(frm, Sub()
                                  list.Focus()
                                  For Each item As ListViewItem In list.Items
                                      item.Selected = names.Contains(item.Text)
                                  Next
                                  GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(list, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
                              End Sub)
    End Sub

    Private Sub Press(button As Control)
        Assert.True(TestSupport.OnUi(frm, Function() button.Enabled), button.Name & " is disabled")
        TestSupport.Click(button)
    End Sub

    Private Function Connected() As Boolean
        Return TestSupport.OnUi(frm, Function() frm.multiXceed IsNot Nothing AndAlso frm.multiXceed.IsConnected)
    End Function

    Private Sub Connect()
        SelectItems(frm.listServer, siteName)
        Press(frm.boutonConnect)
        Assert.True(TestSupport.WaitUntil(Function() Connected() AndAlso Not TestSupport.OnUi(frm, Function() frm.UseWaitCursor OrElse frm.Cursor = Cursors.WaitCursor)))
    End Sub

    ''' <summary>
    ''' Waits for the progress window to report the batch done, reads its labels and closes it.
    ''' </summary>
    Private Function FinishTransfer() As Dictionary(Of String, String)
        Dim progress As FormProgress = TestSupport.WaitForForm(Of FormProgress)()
        Assert.True(TestSupport.WaitUntil(Function() TestSupport.OnUi(progress, Function() progress.TransferComplete), 60000))
        Dim labels As Dictionary(Of String, String) = TestSupport.OnUi(progress, Function() New Dictionary(Of String, String) From {
            {"files", progress.lblAllFiles.Text}, {"bytes", progress.lblAllBytes.Text}, {"current", progress.lblCurrentBytes.Text},
            {"avg", progress.lblAvgSpeed.Text}, {"time", progress.lblAllTime.Text}})
        TestSupport.OnUi(progress, Sub() progress.ButClose.PerformClick())
        Return labels
    End Function

    ''' <summary>
    ''' Waits until the program is idle again: no dialog of its own open and the lists refreshed.
    ''' </summary>
    Private Sub WaitIdle()
        Assert.True(TestSupport.WaitUntil(Function() TestSupport.OnUi(frm, Function() Not frm.TransferInProgress AndAlso g_ftpOperationInProgress = 0 AndAlso
                                                                          Application.OpenForms.Cast(Of Form)().All(Function(f) f Is frm OrElse Not f.Visible))))
    End Sub

    <Fact>
    Public Sub StartShowsTheSavedSites()
        g_connections = New Collection
        For Each name As String In {siteName & " b", siteName & " a"}
            g_connections.Add(New DALSATIXHostingServer With {.displayName = name, .host = "127.0.0.1", .port = 2121, .type = ConnectionType.CUSTOM}, name)
        Next
        SaveConnections()
        frm = TestSupport.StartProgram()
        Assert.Equal({siteName & " a", siteName & " b"}, Items(frm.listServer).Where(Function(n) n.StartsWith(siteName)).OrderBy(Function(n) n).ToArray())
        Assert.False(Connected())
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub UploadAndDownloadShowTheirProgress(sftp As Boolean)
        Dim data(3 * 1024 * 1024 - 1) As Byte
        Call New Random(7).NextBytes(data)
        File.WriteAllBytes(Path.Combine(localDir, "big.bin"), data)
        File.WriteAllText(Path.Combine(localDir, "small.txt"), "small")
        StartWithSite(sftp)
        Connect()

        SelectItems(frm.listLocal, "big.bin", "small.txt")
        Press(frm.contextualBoutonUploadLocal)
        Dim labels As Dictionary(Of String, String) = FinishTransfer()
        WaitIdle()
        Assert.Equal(data, File.ReadAllBytes(Path.Combine(serverDir, "big.bin")))
        Assert.Equal("small", File.ReadAllText(Path.Combine(serverDir, "small.txt")))
        Assert.Equal("2 / 2 (100%)", labels("files"))
        Assert.Equal("3,073 / 3,073 KB", labels("bytes"))
        Assert.Matches("^[1-9][0-9,]* KB/s$", labels("avg"))
        Assert.Contains("big.bin", Items(frm.listServer))

        File.Delete(Path.Combine(localDir, "big.bin"))
        Press(frm.contextualBoutonRefreshLocal)
        Assert.True(TestSupport.WaitUntil(Function() Not Items(frm.listLocal).Contains("big.bin")))
        SelectItems(frm.listServer, "big.bin")
        Press(frm.contextualBoutonDownloadServer)
        labels = FinishTransfer()
        WaitIdle()
        Assert.Equal(data, File.ReadAllBytes(Path.Combine(localDir, "big.bin")))
        Assert.Equal("1 / 1 (100%)", labels("files"))
    End Sub
End Class
