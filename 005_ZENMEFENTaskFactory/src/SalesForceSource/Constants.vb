' Holds the shared strings of a Salesforce source component: setting key names, a marker for
' ignored output columns, an icon resource name and the name of its editor UI type.
Namespace SalesForceSource
Public Class Constants
    ''' <summary>
    ''' Const values are copied into each assembly that uses them, so changes need those assemblies
    ''' rebuilt.
    ''' </summary>
    Public Const OUTPUT_COLUMN_IGNORE As String = "<ignore>"
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.salesforcesource.ico"
    Public Const PROPERTY_CONNECTION_SALESFORCE As String = "SalesForceConnection"
    Public Const PROPERTY_OBJECTNAME As String = "SalesForceObjectName"
    Public Const PROPERTY_QUERY As String = "QueryStatement"
    Public Const PROPERTY_BATCHSIZE As String = "BatchSize"
    Public Const PROPERTY_INCLUDEDELETED As String = "IncludeDeleted"
    Public Const PROPERTY_USEQUERY As String = "UseQuery"
    Public Const PROPERTY_CONVERT_DATES_TO_UTC As String = "ConvertDatesToUTC"

    ''' <summary>
    ''' Type loading by this assembly-qualified name fails unless the version and token match the
    ''' built UI assembly exactly.
    ''' </summary>
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.SalesForceSource.UI.SalesForceSourceUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

End Class
End Namespace
