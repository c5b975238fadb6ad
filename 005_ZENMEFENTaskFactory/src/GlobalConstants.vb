''' <summary>
''' Gathers fixed values shared across the components: image keys, a column placeholder, custom
''' property names, placeholder entries for selection lists, connection type strings, filter
''' operator labels, a counter number, contact text, and type names and version strings for dynamic
''' data components. Every member is a Const, so the compiler copies each value into the code that
''' uses it. After one is changed, every assembly that refers to it must be rebuilt to see the new
''' value.
''' </summary>
Public Class GlobalConstants

    Public Const ICO_CLOSED_FOLDER = "closedfolder"
    Public Const ICO_OPEN_FOLDER = "openfolder"
    Public Const OUTPUT_COLUMN_IGNORE = "<ignore>"
    Public Const OLEDB_STRING As String = "OleDb"


    Public Const PROPERTY_COLUMN_DESTINATIONCOLUMN As String = "DestinationColumn"
    Public Const PROPERTY_COLUMN_ISKEYCOLUMN As String = "IsKeyColumn"
    Public Const PROPERTY_COLUMN_ISIDENTITYCOLUMN As String = "IsIdentityColumn"
    Public Const PROPERTY_COLUMN_USEASUPDATEMATCHCOLUMN As String = "UseAsUpdateMatchColumn"
    Public Const PROPERTY_COLUMN_DESTINATIONUPDATEMETHODCOLUMN As String = "UpdateMethodDestinationColumn"

    ''' <summary>
    ''' The angle-bracketed entries are display placeholders held as ordinary strings, so code can
    ''' tell them from real items only by comparing against these exact values.
    ''' </summary>
    Public Const SELECT_NEW_VARIABLE As String = "<Select Variable>"
    Public Const CREATE_NEW_VARIABLE As String = "<Create New Variable...>"
    Public Const CREATE_NEW_TABLE As String = "<Create New Table...>"

    Public Const NEW_ADO_CONNECTION As String = "<Create New ADO.net Connection>"
    Public Const NEW_EMAIL_CONNECTION As String = "<Create New Email Connection>"
    Public Const NEW_OLEDB_CONNECTION As String = "<Create New OLEDB Connection>"
    Public Const SELECT_CONNECTION_MANAGER As String = "<Select Connection Manager>"
    Public Const ADO_NET_SQL_CONNECTION_TYPE As String = "ADO.NET:SQL"
    Public Const ADO_NET_SQL_CLIENT_CONNECTION_TYPE As String = "ADO.NET:System.Data.SqlClient"

    Public Const PROPERTY_OUTPUT_LINEAGEID As String = "OutputLineageID"
    Public Const PROPERTY_INPUT_COLUMNID As String = "InputColumnID"

    Public Const OLEDB_CONNECTION_TYPE As String = "OLEDB"

    ''' <summary>
    ''' Filter labels are plain text with spaces; any comparison against them depends on their exact
    ''' wording and case.
    ''' </summary>
    Public Const FILTER_GREATER_THAN As String = "Greater Than"
    Public Const FILTER_LESS_THAN As String = "Less Than"
    Public Const FILTER_EQUALS As String = "Equals"
    Public Const FILTER_CONTAINS As String = "Contains"
    Public Const FILTER_STARTS_WITH As String = "Starts With"
    Public Const FILTER_ENDS_WITH As String = "Ends With"
    Public Const FILTER_AFTER As String = "After"
    Public Const FILTER_BEFORE As String = "Before"
    Public Const FILTER_SENT_ON As String = "Sent On"
    Public Const FILTER_EXISTS As String = "Exists"
    Public Const FILTER_DOESNT_EXIST As String = "Does Not Exist"

    Public Const DTS_PIPELINE_CTR_ROWSWRITTEN As Integer = 103

    Public Const CONTACT_INFO As String = "Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example"


    Public Const DynamicDataComponentSourceTypeName = "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource"
    Public Const DynamicDataComponentTargetName = "ZENMEFEN.TaskFactory.TerminatorDestination.TerminatorDestination"
    Public Const SqlVersionNumber = "100"
    Public Const ManagedComponentId = "{2E42D45B-F83C-400F-8D77-61DDE6A7DF29}"
    Public Const SQL_ASM_VERSION = "10.0.0.0"

End Class
