Namespace UpdateBatchTransform
Public Class Constants


    ''' <summary>
    ''' The constant used to identify ICON_FILE
    ''' </summary>
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.UpdateBatch.ico"


    ''' <summary>
    ''' The constant used to identify UI_TYPE_NAME
    ''' </summary>
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.UpdateBatchTransform.UI.UpdateBatchUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"


End Class

''' <summary>
''' Define property names for custom properties in one place
''' </summary>
''' <remarks>Do not change any of the below values as all our SSIS packages reference these values</remarks>
Public Class CustomProperties

    ''' <summary>
    ''' This is the Name of the destination table
    ''' </summary>
    Public Const PROPERTY_DESTINATION_TABLE_NAME As String = "DESTINATION_TABLE_NAME"

    ''' <summary>
    ''' This Fields will have the mappig for the different columns
    ''' </summary>
    Public Const PROPERTY_COLUMN_MAPPINGS As String = "COLUMN_MAPPINGS"

    ''' <summary>
    ''' This is the Name of the ADO.Net Connection
    ''' </summary>
    Public Const PROPERTY_CONNECTION_NAME As String = "DestinationConnection"

    ''' <summary>
    ''' This will be the timeout value used by the Update Command
    ''' </summary>
    Public Const PROPERTY_COMMAND_TIMEOUT As String = "COMMAND_TIMEOUT"

    ''' <summary>
    ''' This will represents if the user wants to turn off the internal transaction
    ''' </summary>
    Public Const PROPERTY_TURN_OFF_INTERNAL_TRANSACTION As String = "TURN_OFF_INTERNAL_TRANSACTION"

End Class
End Namespace
