''' <summary>
''' Reads recent-file history entries that two desktop applications keep in the current user's
''' registry, with one pair of methods for each application key. Each count method walks the values
''' Fichier1 to Fichier20 and stops at the first empty or missing one. Each getter maps a zero-based
''' index onto those one-based value names, so a caller loops index from 0 to count minus 1. A
''' missing key yields 0 or an empty string.
''' </summary>
Public Class RecentWCProjects

    Public Function GetNbHistoryFiles() As Integer
        Dim res As Integer = 0
        Using reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\DALSATIX\Web Creator Pro 6\HistoriqueFichiers", True)

            If reg Is Nothing = False Then
                For i As Integer = 1 To 20
                    ' A gap ends the count: with Fichier1 and Fichier2 set and Fichier3 empty, the
                    ' result is 2 even if Fichier4 exists.
                    If CStr(reg.GetValue("Fichier" & i, "")) = "" Then Return res
                    res += 1
                Next
            End If
        End Using
        Return res
    End Function

    Public Function GetHistoryFile(index As Integer) As String
        Dim reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\DALSATIX\Web Creator Pro 6\HistoriqueFichiers", True)

        If reg Is Nothing = True Then Return ""
        Using reg
            Return CStr(reg.GetValue("Fichier" & index + 1, ""))
        End Using
    End Function
    Public Function GetNbHistoryFilesMC() As Integer
        Dim res As Integer = 0
        Using reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\DALSATIX\Mobile Creator 1\HistoriqueFichiers", True)

            If reg Is Nothing = False Then
                For i As Integer = 1 To 20
                    If CStr(reg.GetValue("Fichier" & i, "")) = "" Then Return res
                    res += 1
                Next
            End If
        End Using
        Return res
    End Function

    Public Function GetHistoryFileMC(index As Integer) As String
        Dim reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\DALSATIX\Mobile Creator 1\HistoriqueFichiers", True)

        If reg Is Nothing = True Then Return ""
        Using reg
            Return CStr(reg.GetValue("Fichier" & index + 1, ""))
        End Using
    End Function
End Class
