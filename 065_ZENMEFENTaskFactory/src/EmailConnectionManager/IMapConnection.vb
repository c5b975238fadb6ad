' Declares the root folder and mail encryption settings of a mail connection.
Namespace EmailConnectionManager
Public Interface IMapConnection
    Property RootFolder As String
    Property EncryptionType As Enums.MailEncryptionTypeEnum
End Interface
End Namespace
