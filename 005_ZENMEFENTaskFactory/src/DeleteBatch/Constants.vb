' Shared string constants for the DeleteBatch code: an ignored-column marker, a connection type, a
' property key, an icon resource name.
Namespace DeleteBatch

Public Class Constants
    Public Const OUTPUT_COLUMN_IGNORE As String = "<ignore>"
    Public Const OLEDB_STRING As String = "OleDb"
    Public Const PROPERTY_COLUMN_DESTINATIONCOLUMN As String = "DestinationColumn"
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.DeleteBatch.ico"
    ''' <summary>
    ''' Assembly-qualified type name; its version and key token must match the UI assembly's.
    ''' </summary>
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.DeleteBatch.UI.DeleteBatchUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

End Class

End Namespace
