' Carries extra data to a connection manager UI beyond the base arguments. This is either a flag
' for whether the UI was opened from a component, or a collection of virtual input columns.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Design

''' <summary>
''' Klasa definiujaca dodatkowe argumenty pobierane przez UI okna menadzera znaczników połączen. 
''' </summary>
Public Class AdvancedLookupCacheConnectionManagerUIArgs
    Inherits ConnectionManagerUIArgs

    Private mColumns As IDTSVirtualInputColumnCollection100
    Private mOpenedFromComponent As Boolean = False

    ''' <summary>
    ''' Columns stays Nothing with this constructor.
    ''' </summary>
    Public Sub New(ByVal openedFromComponent As Boolean)
        mOpenedFromComponent = openedFromComponent
    End Sub

    ''' <summary>
    ''' OpenedFromComponent stays False with this constructor.
    ''' </summary>
    Public Sub New(ByVal columns As IDTSVirtualInputColumnCollection100)
        mColumns = columns
    End Sub

    Public ReadOnly Property OpenedFromComponent() As Boolean
        Get
            Return mOpenedFromComponent
        End Get
    End Property

    Public ReadOnly Property Columns() As IDTSVirtualInputColumnCollection100
        Get
            Return mColumns
        End Get
    End Property

End Class
