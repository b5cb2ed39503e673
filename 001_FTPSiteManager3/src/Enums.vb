''' <summary>
''' Three enums classify remote entries, secure transfer modes (none, TLS, SSL, SFTP), and
''' connection kinds.
''' </summary>
Public Enum LMFtpItemType
    Unknown
    File
    Folder
    Link
End Enum
Public Enum AuthenticationType
    [NONE]
    TLS_EXPLICIT
    TLS_IMPLICIT
    SSL_EXPLICIT
    SSL_IMPLICIT
    SFTP
End Enum
Public Enum ConnectionType
    WEBSOLUTION
    LMSOFTHOSTING
    TRIAL
    CUSTOM
End Enum
