' Carries designer arguments for the cache connection manager form. Each constructor sets exactly
' one value, so the other keeps its default: False for the flag and Nothing for the column
' collection.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Design

Public Class AdvancedLookupCacheConnectionManagerUIArgs
    Inherits ConnectionManagerUIArgs
    Public Sub New(ByVal openedFromComponent As Boolean)
        MyBase.New()
        Me.m_openedFromComponent = openedFromComponent
    End Sub
    Public Sub New(ByVal columns As IDTSVirtualInputColumnCollection100)
        MyBase.New()
        Me.m_columns = columns
    End Sub
    ''' <summary>
    ''' Stays Nothing when the Boolean constructor is used, so callers must check it before reading
    ''' columns.
    ''' </summary>
    Private m_columns As IDTSVirtualInputColumnCollection100
    Private m_openedFromComponent As Boolean = False
    Public ReadOnly Property OpenedFromComponent() As Boolean
        Get
            Return m_openedFromComponent
        End Get
    End Property
    Public ReadOnly Property Columns() As IDTSVirtualInputColumnCollection100
        Get
            Return m_columns
        End Get
    End Property
End Class
