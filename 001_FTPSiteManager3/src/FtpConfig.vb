' Holds the program-wide FTP preferences and moves them to and from the per-user settings store.
' Load reads every value with a fallback default, and Save writes the same keys back. The
' text-mode extension list is a Collection in memory but is stored as one semicolon-joined string.
' The firewall password is stored only in encrypted form, through the shared g_crypto object. Load
' has to run before anything reads these fields, because the transfer-mode lookup in Globals walks
' colTextExt and falls back to defTransferMode.
Imports Xceed.Ftp
Public Class FtpConfig
    Public defTransferMode As RepresentationType
    ''' <summary>
    ''' Holds extensions without the leading dot, e.g. "html"; the dot is added when a file name is
    ''' tested.
    ''' </summary>
    Public colTextExt As Collection
    Public useFirewall As Boolean
    Public firewallAddress As String
    Public firewallPort As Short
    Public firewallUsername As String
    Public firewallPassword As String
    Public confirmDisconnect As Short
    Public warningFileSize As Long
    Public nbTransferString As String
    Public openOnLocalDblClick As Long

    Public Sub Load()
        Dim tmpTabExt() As String
        Dim i As Integer

        ' A missing value falls back to binary transfers, stored as the enum's number.
        defTransferMode = CInt(GetSetting("DALSATIX FTP Site Manager 3", "Config", "defTransferMode", CStr(RepresentationType.Binary)))
        colTextExt = New Collection
        ' A stored empty string splits into one empty entry rather than none, and that entry then
        ' matches any name ending in a dot.
        tmpTabExt = GetSetting("DALSATIX FTP Site Manager 3", "Config", "textModeExtensions", "html;htm;txt;css;js;asp;vbs;php;bat;cgi;conf;ini;htaccess;c;cpp;h;hpp;java;lua;md5;mak;nfo;patch;pl;py;sql;svg;xml").Split(";"c)
        For i = 0 To UBound(tmpTabExt)
            colTextExt.Add(tmpTabExt(i))
        Next i
        useFirewall = Convert.ToBoolean(GetSetting("DALSATIX FTP Site Manager 3", "Firewall", "useFirewall", Boolean.FalseString))
        firewallAddress = GetSetting("DALSATIX FTP Site Manager 3", "Firewall", "firewallAddress", "")
        firewallPort = CInt(GetSetting("DALSATIX FTP Site Manager 3", "Firewall", "firewallPort", CStr(1)))
        firewallUsername = GetSetting("DALSATIX FTP Site Manager 3", "Firewall", "firewallUsername", "")
        firewallPassword = GetSetting("DALSATIX FTP Site Manager 3", "Firewall", "firewallPassword", "")
        ' An empty value stays empty, so decryption is only tried on real ciphertext; Save mirrors
        ' this with the same key string.
        If firewallPassword <> "" Then
            firewallPassword = g_crypto.Decrypt(firewallPassword, "DalsaTix.GalleTo.FtpConfig")
        End If
        confirmDisconnect = CInt(GetSetting("DALSATIX FTP Site Manager 3", "Config", "ConfirmDisconnect", CStr(0)))
        warningFileSize = CInt(GetSetting("DALSATIX FTP Site Manager 3", "Config", "WarningFileSize", CStr(100000)))
        openOnLocalDblClick = CInt(GetSetting("DALSATIX FTP Site Manager 3", "Config", "OpenOnLocalDblClick", CStr(0)))
        ' Passing the value through CInt and back normalizes the text, so a stored "010" becomes
        ' "10"; a non-numeric value throws.
        nbTransferString = CStr(CInt(GetSetting("DALSATIX FTP Site Manager 3", "Config", "nbTransferString", CStr(10))))
    End Sub

    Public Sub Save()
        SaveSetting("DALSATIX FTP Site Manager 3", "Config", "defTransferMode", CStr(defTransferMode))
        Dim tmpTextExt As String = ""
        Dim fcCrypto As String

        Dim i As Integer
        ' Collection indexes start at 1. Joining ["html", "txt"] gives "html;txt", which is the
        ' form Load splits back apart.
        For i = 1 To colTextExt.Count
            If tmpTextExt <> "" Then tmpTextExt &= ";"
            tmpTextExt = tmpTextExt + colTextExt.Item(i)
        Next i
        SaveSetting("DALSATIX FTP Site Manager 3", "Config", "textModeExtensions", tmpTextExt)
        SaveSetting("DALSATIX FTP Site Manager 3", "Firewall", "useFirewall", useFirewall.ToString())
        SaveSetting("DALSATIX FTP Site Manager 3", "Firewall", "firewallAddress", firewallAddress)
        SaveSetting("DALSATIX FTP Site Manager 3", "Firewall", "firewallPort", CStr(firewallPort))
        SaveSetting("DALSATIX FTP Site Manager 3", "Firewall", "firewallUsername", firewallUsername)
        If firewallPassword <> "" Then
            fcCrypto = g_crypto.Encrypt(firewallPassword, "DalsaTix.GalleTo.FtpConfig")
        Else
            fcCrypto = ""
        End If
        SaveSetting("DALSATIX FTP Site Manager 3", "Firewall", "firewallPassword", fcCrypto)
        SaveSetting("DALSATIX FTP Site Manager 3", "Config", "ConfirmDisconnect", CStr(confirmDisconnect))
        SaveSetting("DALSATIX FTP Site Manager 3", "Config", "WarningFileSize", CStr(warningFileSize))
        SaveSetting("DALSATIX FTP Site Manager 3", "Config", "OpenOnLocalDblClick", CStr(openOnLocalDblClick))
        SaveSetting("DALSATIX FTP Site Manager 3", "Config", "nbTransferString", nbTransferString)
    End Sub
End Class
