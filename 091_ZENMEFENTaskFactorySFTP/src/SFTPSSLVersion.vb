' Lists SSL/TLS versions, with explicit values out of declaration order.
Imports System.ComponentModel

Public Enum SFTPSSLVersion
    AutoDetect = 2
    SSL3 = 0
    TLS1 = 1
    <Description("TLS 1.1")> TLS1_1 = 3
    <Description("TLS 1.2")> TLS1_2 = 4
End Enum
