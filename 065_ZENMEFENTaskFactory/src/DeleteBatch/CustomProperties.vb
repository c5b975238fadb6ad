' Key names for the delete batch component's custom properties: destination table, column
' mappings, connection, command timeout and a switch for turning off the internal transaction.
Namespace DeleteBatch
Public Class CustomProperties
    Public Const PROPERTY_DESTINATION_TABLE_NAME As String = "DESTINATION_TABLE_NAME"
    Public Const PROPERTY_COLUMN_MAPPINGS As String = "COLUMN_MAPPINGS"
    Public Const PROPERTY_CONNECTION_NAME As String = "DestinationConnection"
    Public Const PROPERTY_COMMAND_TIMEOUT As String = "COMMAND_TIMEOUT"
    Public Const PROPERTY_TURN_OFF_INTERNAL_TRANSACTION As String = "TURN_OFF_INTERNAL_TRANSACTION"
End Class
End Namespace
