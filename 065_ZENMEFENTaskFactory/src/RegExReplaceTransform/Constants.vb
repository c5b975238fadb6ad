' Holds string constants for the components: assembly-qualified UI type names and icon resource
' names, plus connection type identifiers and descriptions for the SalesForce connection manager.
' Each namespace declares its own class named Constants, so callers get the right set through the
' namespace they import.
Namespace RegExReplaceTransform
    Public Class Constants
        ''' <summary>
        ''' Type, assembly, version, culture and public key token all sit in one string, so renaming
        ''' or re-versioning the UI assembly means changing this value.
        ''' </summary>
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.RegExReplaceTransform.UI.RegExReplaceTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
        ''' <summary>
        ''' Same value as the IconResource in the RegEx Replace component's attribute.
        ''' </summary>
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.RegexReplace.ico"
    End Class
End Namespace

Namespace ReplaceUnwantedCharactersTransform
    Public Class Constants
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.ReplaceUnwantedCharactersTransform.UI.ReplaceUnwantedCharactersTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.CharReplace.ico"
    End Class
End Namespace

Namespace SalesForceConnectionManager
    Public Class Constants
        Public Const SALESFORCE_CONNECTION_TYPE As String = "SALESFORCE"
        ''' <summary>
        ''' Second identifier beside the one above, so code matching on connection type may need to
        ''' accept both values.
        ''' </summary>
        Public Const SALESFORCE_CONNECTION_TYPE2 As String = "SALESFORCE TF"
        ''' <summary>
        ''' This description is marked deprecated, unlike SalesForceConnectionManagerDescription
        ''' below.
        ''' </summary>
        Public Const ConnectionManagerDescription As String = "Task Factory Connection manager for SalesForce.com [Deprecated]"
        Public Const ConnectionManagerDisplayName As String = "Task Factory SalesForce.com Connection Manager"
        Public Const SalesForceConnectionManagerDescription As String = "Task Factory Connection Manager for SalesForce.com"
        Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.SalesForceConnectionManager.UI.SalesForceConnectionManagerUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
    End Class
End Namespace
