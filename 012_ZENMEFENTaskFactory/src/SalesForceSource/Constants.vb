' Shared string constants for a data source component: an ignored-column marker, an embedded icon
' resource name, property keys for its settings, and the assembly-qualified type name of its UI.
Namespace SalesForceSource
Public Class Constants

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
    ''' The assembly-qualified form lets the UI type be loaded by name from a separate, strongly
    ''' named assembly.
    ''' </summary>
    Public Const UI_TYPE_NAME As String = _
        "ZENMEFEN.TaskFactory.SalesForceSource.UI.SalesForceSourceUI,ZENMEFEN.TaskFactory110.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

End Class
End Namespace
