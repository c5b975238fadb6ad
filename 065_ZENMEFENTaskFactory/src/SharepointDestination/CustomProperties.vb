' String keys that name the SharePoint destination's custom properties.
Namespace SharepointDestination
Public Class CustomProperties
    'CustomProperty Name 
    Public Const PropertyDestinationList As String = "DestinationList"
    Public Const PropertyAction As String = "Action"
    Public Const PropertyBatchSize As String = "BatchSize"
    ''' <summary>
    ''' The identifier and the value differ, so any code matching on this key sees the text
    ''' NameChanged.
    ''' </summary>
    Public Const NamedChanged As String = "NameChanged"
End Class
End Namespace
