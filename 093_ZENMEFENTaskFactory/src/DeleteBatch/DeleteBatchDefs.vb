' Groups the fixed strings used by the DeleteBatch code into two holders of shared constants, so
' every user reads the same spelling of each value.
Namespace DeleteBatch
Public Class Constants
    Public Const OUTPUT_COLUMN_IGNORE As String = "<ignore>"
    Public Const OLEDB_STRING As String = "OleDb"
    Public Const PROPERTY_COLUMN_DESTINATIONCOLUMN As String = "DestinationColumn"
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.DeleteBatch.ico"
    ''' <summary>
    ''' An assembly-qualified type name in the comma-separated form used by .NET type lookup: type,
    ''' assembly, version, culture and public key token.
    ''' </summary>
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.DeleteBatch.UI.DeleteBatchUI,ZENMEFEN.TaskFactory130.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
End Class


Public Class CustomProperties
    Public Const PROPERTY_DESTINATION_TABLE_NAME As String = "DESTINATION_TABLE_NAME"
    Public Const PROPERTY_COLUMN_MAPPINGS As String = "COLUMN_MAPPINGS"
    ''' <summary>
    ''' Unlike the other keys here, this value is mixed-case rather than upper-case with
    ''' underscores, so any code comparing against it must match it exactly.
    ''' </summary>
    Public Const PROPERTY_CONNECTION_NAME As String = "DestinationConnection"
    Public Const PROPERTY_COMMAND_TIMEOUT As String = "COMMAND_TIMEOUT"
    Public Const PROPERTY_TURN_OFF_INTERNAL_TRANSACTION As String = "TURN_OFF_INTERNAL_TRANSACTION"
End Class
End Namespace
