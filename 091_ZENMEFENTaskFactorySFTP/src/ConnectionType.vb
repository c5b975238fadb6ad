''' <summary>
''' Selects the transfer protocol, SSH-based SFTP or plain, implicit-TLS or explicit-TLS FTP.
''' </summary>
Public Enum ConnectionType
    None
    SFTP__SSH_FTP
    FTPS__FTP_over_implicit_TLS_or_SSL
    FTPES__FTP_over_explicit_TLS_or_SSL
    FTP
    SFTP__SSH_FTP_LEGACY
End Enum
