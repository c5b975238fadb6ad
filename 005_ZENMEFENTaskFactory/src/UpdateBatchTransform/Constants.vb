' Holds the update batch transform's string constants. Constants gives its icon resource and
' assembly-qualified designer UI type name, and CustomProperties gives the names of its
' destination table, column mappings, connection, command timeout and internal transaction
' settings.
Namespace UpdateBatchTransform
Public Class Constants

    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.UpdateBatch.ico"
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.UpdateBatchTransform.UI.UpdateBatchUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

End Class

Public Class CustomProperties
    Public Const PROPERTY_DESTINATION_TABLE_NAME As String = "DESTINATION_TABLE_NAME"
    Public Const PROPERTY_COLUMN_MAPPINGS As String = "COLUMN_MAPPINGS"
    Public Const PROPERTY_CONNECTION_NAME As String = "DestinationConnection"
    Public Const PROPERTY_COMMAND_TIMEOUT As String = "COMMAND_TIMEOUT"
    Public Const PROPERTY_TURN_OFF_INTERNAL_TRANSACTION As String = "TURN_OFF_INTERNAL_TRANSACTION"

End Class

End Namespace
