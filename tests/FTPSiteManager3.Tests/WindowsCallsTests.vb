Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

' The jobs that went through kernel32/user32 on Windows, run through the program under Mono.
Public Class WindowsCallsTests

    ' A website-builder project names its FTP site in lmftp.ini: the program reads it when it lists the sites (the
    ' site is then the project's and left out of the server list) and writes the connection back when it connects.
    <Fact>
    Public Sub WebsiteBuilderProjectIniIsReadWhenListedAndWrittenAtConnect()
        Dim name As String = "WC " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim project As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(project)
        Dim ini As String = Path.Combine(project, "lmftp.ini")
        File.WriteAllText(ini, "; website builder" & vbLf & "[connection]" & vbLf & "displayname = " & name & vbLf & vbLf & "[Publish]" & vbLf & "Mode=1" & vbLf)
        Dim history As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\DALSATIX\Web Creator Pro 6\HistoriqueFichiers")
        Dim previous As Object = history.GetValue("Fichier1")
        history.SetValue("Fichier1", Path.Combine(project, "site.wcp"))
        g_connections = New Collection
        g_connections.Add(New DALSATIXHostingServer With {.displayName = name, .host = "127.0.0.1", .port = 2121, .username = "ftpsm", .password = "ftpsm-pass",
                                                          .type = ConnectionType.CUSTOM, .authType = AuthenticationType.NONE, .remoteDir = "/"}, name)
        SaveConnections()
        g_connections = New Collection

        Dim frm As FormMain = TestSupport.StartProgram()
        Try
            Assert.True(CType(g_connections(name), DALSATIXHostingServer).isLinkedToWcProject)
            Assert.False(TestSupport.OnUi(frm, Function() frm.listServer.Items.Cast(Of ListViewItem).Any(Function(i) i.Text = name)))

            ' Opened from the recent projects list, as a double click on it does.
            TestSupport.Post(frm, Sub()
                                      For Each list As ListView In {frm.ListViewRecent, frm.ListView1}
                                          list.Handle.ToString()
                                          list.Items.Clear()
                                          list.Items.Add(name).Tag = Path.Combine(project, "site.wcp")
                                          list.Items(0).Selected = True
                                      Next
                                      GetType(FormMain).GetMethod("OpenProject", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm, Nothing)
                                  End Sub)
            Assert.True(TestSupport.WaitUntil(Function() File.ReadAllText(ini).Contains("RemoteFolder=")))
            Assert.Equal({"; website builder", "[connection]", "DisplayName=" & name, "RemoteFolder=/", "", "[Publish]", "Mode=1"}, File.ReadAllLines(ini))
        Finally
            TestSupport.StopProgram(frm)
            ' Under Mono the program's closing of its own key to the history ends this one too.
            history = Registry.CurrentUser.CreateSubKey("Software\DALSATIX\Web Creator Pro 6\HistoriqueFichiers")
            If previous Is Nothing Then history.DeleteValue("Fichier1", False) Else history.SetValue("Fichier1", previous)
            Directory.Delete(project, True)
        End Try
    End Sub
End Class
