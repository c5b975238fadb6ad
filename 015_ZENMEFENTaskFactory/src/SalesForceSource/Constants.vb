Namespace SalesForceSource
Public Class Constants

    Public Const OUTPUT_COLUMN_IGNORE As String = "<ignore>"
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.salesforcesource.ico"
    ''' <summary>
    ''' Each value below is a fixed name string. Because these are Const members, their text is
    ''' compiled into every caller, so editing one takes effect only in code that is rebuilt.
    ''' </summary>
    Public Const PROPERTY_CONNECTION_SALESFORCE As String = "SalesForceConnection"
    Public Const PROPERTY_OBJECTNAME As String = "SalesForceObjectName"
    Public Const PROPERTY_QUERY As String = "QueryStatement"
    Public Const PROPERTY_BATCHSIZE As String = "BatchSize"
    Public Const PROPERTY_INCLUDEDELETED As String = "IncludeDeleted"
    Public Const PROPERTY_USEQUERY As String = "UseQuery"
    Public Const PROPERTY_CONVERT_DATES_TO_UTC As String = "ConvertDatesToUTC"

    ''' <summary>
    ''' An assembly-qualified type name: the full type name, then the assembly name, version,
    ''' culture and public key token, separated by commas, so the type can be resolved by name from
    ''' a strong-named assembly.
    ''' </summary>
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.SalesForceSource.UI.SalesForceSourceUI,ZENMEFEN.TaskFactory120.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"



End Class
End Namespace
