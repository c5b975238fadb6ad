' Collects string constants for the data-cleansing transform: an embedded icon resource name, an
' assembly-qualified UI type name, three custom property key names and a {{DT_DBTIMESTAMP}}
' placeholder token.
Namespace DataCleansingTransform
    Public Class Constants
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.DataCleansingTransform.ico"
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.DataCleansingTransform.UI.DataCleansingTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
        Public Const PROPERTY_COLUMN_ACTION As String = "Action"
        Public Const PROPERTY_OUTPUT_ACTION As String = "OutputAction"
        Public Const PROPERTY_COLUMN_ACTION_PARAMETERS As String = "ActionParameters"
        Public Const PLACEHOLDER_DT_DBTIMESTAMP As String = "{{DT_DBTIMESTAMP}}"


    End Class

End Namespace
