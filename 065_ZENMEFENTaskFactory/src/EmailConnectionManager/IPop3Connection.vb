' Declares the SSL and SPA switches of a POP3 connection.
Namespace EmailConnectionManager
Public Interface IPop3Connection
    Property UsesSSLConnection As Boolean
    Property ConnectionRequiresSPA As Boolean
End Interface
End Namespace
