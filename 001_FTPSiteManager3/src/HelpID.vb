''' <summary>
''' Topic numbers of the help file, as passed to FormMain.OpenHelp. The other dialogs pass theirs
''' as literals: 4 upload site, 5 delete older than, 8 transfer log.
''' </summary>
Public Enum HelpID
    Configuration = 3
End Enum
