' Holds the aggregator's editor type name and icon resource name, the same strings its component
' attribute spells out inline.
Namespace AdvancedAggregatorTransform
    Public Class Constants
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AdvancedAggregatorTransform.UI.AdvancedAggregatorUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.aggregator-icon.ico"
    End Class
End Namespace
