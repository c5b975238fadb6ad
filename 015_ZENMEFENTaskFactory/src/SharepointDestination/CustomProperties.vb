Imports System

Namespace SharepointDestination
''' <summary>
''' Setting names read and written as plain strings; changing a value stops it matching settings
''' already saved under the old name.
''' </summary>
Public Class CustomProperties

    ''' <summary>
    ''' Custom Property Name
    ''' </summary>
    Public Const PropertyDestinationList As String = "DestinationList"

    ''' <summary>
    ''' Custom Property Name
    ''' </summary>
    Public Const PropertyAction As String = "Action"

    ''' <summary>
    ''' Custom Property Name
    ''' </summary>
    Public Const PropertyBatchSize As String = "BatchSize"

    ''' <summary>
    ''' Named Changed Event
    ''' </summary>
    Public Const NamedChanged As String = "NameChanged"


End Class
End Namespace
