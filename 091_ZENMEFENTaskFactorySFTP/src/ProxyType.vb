''' <summary>
''' Lists the proxy protocols a connection can route through, or none.
''' </summary>
Public Enum ProxyType
    None
    SOCKS4
    SOCKS4A
    SOCKS5
    HTTP
End Enum
