' Holds the display strings used as placeholder items for selecting an existing connection manager
' or creating a new one.
Namespace SalesForceConnectionManager.UI
Public Class Constants

#Region " Constants "

    ' Constants ----------------------------------------------------------------
    Public Const SelectConnectionManagerItemName As String = "<Select Connection Manager>"
    Public Const CreateNewConnectionManagerItemName As String = "<Create New Connection Manager...>"

#End Region


End Class
End Namespace
