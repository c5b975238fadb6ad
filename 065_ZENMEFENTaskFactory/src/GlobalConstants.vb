''' <summary>
''' Shared string and integer constants for icons, column property names, list placeholder texts,
''' connection type names, email filter names, component type names and version strings.
''' </summary>
Public Class GlobalConstants

#Region "Icons"

    ''' <summary>
    ''' Short key strings for the folder icons; the trailing comments name the icon files.
    ''' </summary>
    Public Const ICO_CLOSED_FOLDER As String = "closedfolder" 'Resources\folder.closed.ico
    Public Const ICO_OPEN_FOLDER As String = "openfolder" 'Resources\folder.open.ico

#End Region

#Region "Properties"

    Public Const OUTPUT_COLUMN_IGNORE = "<ignore>"
#End Region

#Region "Connection Manager Types"
    Public Const OLEDB_STRING As String = "OleDb"
#End Region

#Region "Dataflow Designer Others"
    Public Const PROPERTY_COLUMN_DESTINATIONCOLUMN As String = "DestinationColumn"
    Public Const PROPERTY_COLUMN_ISKEYCOLUMN As String = "IsKeyColumn"
    Public Const PROPERTY_COLUMN_ISIDENTITYCOLUMN As String = "IsIdentityColumn"
    Public Const PROPERTY_COLUMN_USEASUPDATEMATCHCOLUMN As String = "UseAsUpdateMatchColumn"
    Public Const PROPERTY_COLUMN_DESTINATIONUPDATEMETHODCOLUMN As String = "UpdateMethodDestinationColumn"
    ''' <summary>
    ''' The angle-bracketed texts are list entries, not real names. Any code that compares a
    ''' selection with them depends on the exact text, including brackets and spacing.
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
#End Region

#Region "Email Filter"

    ''' <summary>
    ''' Display names of email filter operators. Matching on them is by exact text, so renaming one
    ''' changes every comparison against it.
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

#End Region

#Region "Execution CTRs"

    Public Const DTS_PIPELINE_CTR_ROWSWRITTEN As Integer = 103

#End Region

    Public Const CONTACT_INFO As String = "GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.vendor.example;support@vendor.example"

#Region "Data Flow Component Constants"

    ''' <summary>
    ''' Fully qualified type names held as text. They must match the namespace and class names of
    ''' those components exactly, because nothing here checks them against the types.
    ''' </summary>
    Public Const DynamicDataComponentSourceTypeName As String = "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource"
    Public Const DynamicDataComponentTargetName As String = "ZENMEFEN.TaskFactory.TerminatorDestination.TerminatorDestination"
    ''' <summary>
    ''' This is the same major version as SQL_ASM_VERSION in another form. They are separate
    ''' strings, so changing one does not update the other.
    ''' </summary>
    Public Const SqlVersionNumber As String = "140"

#Region "Common SSIS Literals"
    ' the 'list' you get when adding a new component (Task or DataflowComponent)
    ' can have various components from various providers
    ' this is the provider tag which distinguishes our tasks and components
    Public Const ManagedComponentId As String = "{8DC69D45-2AD5-40C6-AAEC-25722F92D6FC}"

#End Region

#End Region

#Region "Versioning Constants"

    Public Const SQL_ASM_VERSION As String = "14.0.0.0"

#End Region

End Class
