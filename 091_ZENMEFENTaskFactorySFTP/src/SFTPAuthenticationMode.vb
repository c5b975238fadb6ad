''' <summary>
''' Chooses password or key-file login, stored as 0 and 1.
''' </summary>
Public Enum SFTPAuthenticationMode
    ByPassword = 0
    ByKeyFile = 1
End Enum
