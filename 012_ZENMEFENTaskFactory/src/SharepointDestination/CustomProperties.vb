' Names the custom properties of the SharePoint destination, so code that sets and reads them
' shares one string key each.
Namespace SharepointDestination

    Public Class CustomProperties

        Public Const PropertyDestinationList As String = "DestinationList"
        Public Const PropertyAction As String = "Action"
        Public Const PropertyBatchSize As String = "BatchSize"
        Public Const NamedChanged As String = "NameChanged"

    End Class

End Namespace
