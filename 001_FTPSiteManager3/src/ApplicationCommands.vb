' Declares the named commands Connect, Disconnect, Upload, Download and ServerList as shared
' instances.
Imports Elegant.Ui

Public Class ApplicationCommands

    Public Shared Connect As New Command("Connect")
    Public Shared Disconnect As New Command("Disconnect")
    Public Shared Upload As New Command("Upload")
    Public Shared Download As New Command("Download")
    Public Shared ServerList As New Command("ServerList")

End Class
