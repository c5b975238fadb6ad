' Supplies fixed strings for the address parse component: its embedded icon resource name and the
' assembly-qualified type name of its editor.
Namespace AddressParseTransform
    Public Class Constants
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.AddressParseTransform.ico"
        ''' <summary>
        ''' Two alternative values for a column-source choice, stored as plain strings.
        ''' </summary>
        Public Const COLUMN_SOURCE_SINGLE As String = "SingleColumn"
        Public Const COLUMN_SOURCE_MULTIPLE As String = "MultipleColumns"
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AddressParseTransform.UI.AddressParseTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
    End Class
End Namespace
