' Holds the conditional split's editor type name and icon resource name, which its component
' attribute repeats inline.
Namespace AdvancedConditionalSplitTransform
    Public Class Constants
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AdvancedConditionalSplitTransform.UI.AdvancedConditionalSplitUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.conditional-split-icon.ico"
    End Class
End Namespace
