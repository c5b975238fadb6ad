' String keys naming custom properties: destination list, action, batch size, and a NameChanged
' key.
Namespace SharepointDestination
Public Class CustomProperties
    Public Const PropertyDestinationList As String = "DestinationList"
    Public Const PropertyAction As String = "Action"
    Public Const PropertyBatchSize As String = "BatchSize"
    Public Const NamedChanged As String = "NameChanged"
End Class
End Namespace
