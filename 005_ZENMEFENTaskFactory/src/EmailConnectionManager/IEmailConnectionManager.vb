' Declares two small contracts for mail connections: one carries a root folder and an encryption
' type, the other carries two Boolean connection settings.
Imports ZENMEFEN.TaskFactory.EmailConnectionManager

'All Email Connection Managers
Namespace EmailConnectionManager

    Public Interface IMapConnection

        Property RootFolder() As String

        Property EncryptionType() As Enums.MailEncryptionTypeEnum

    End Interface

    Public Interface IPop3Connection

        Property UsesSSLConnection() As Boolean

        Property ConnectionRequiresSPA() As Boolean

    End Interface

End Namespace
