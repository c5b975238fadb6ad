Namespace SharepointDestination
''' <summary>
''' Values are stored property names; changing one orphans settings in saved packages.
''' </summary>
Public Class CustomProperties
    Public Const PropertyDestinationList As String = "DestinationList"
    Public Const PropertyAction As String = "Action"
    Public Const PropertyBatchSize As String = "BatchSize"

    'internal property to track if user changes the component name in SSIS UI
    Public Const NamedChanged As String = "NameChanged"
End Class
End Namespace
