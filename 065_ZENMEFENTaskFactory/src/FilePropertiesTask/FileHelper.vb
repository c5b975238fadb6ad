' Pairs a display name with one associated value, which is an integer, a string or a
' ConnectionManager. ToString returns the name, so anything that renders the object as text shows
' Name. Each constructor sets the name and one kind of value, and the other value fields keep
' their defaults.
Imports Microsoft.SqlServer.Dts.Runtime

Namespace FilePropertiesTask
    Public Class FileHelper

        Private sNameField As String
        Private iItemData As Integer
        Private sItemDataString As String

        ''' <summary>
        ''' ItemDataString and ItemDataConnectionManager are left as Nothing, and only the name and
        ''' the integer are set.
        ''' </summary>
        Public Sub New()
            sNameField = ""
            iItemData = 0
        End Sub

        Public Sub New(ByVal Name As String, ByVal ID As Integer)
            sNameField = Name
            iItemData = ID
        End Sub

        Public Sub New(ByVal Name As String, ByVal sID As String)
            sNameField = Name
            sItemDataString = sID
        End Sub

        ''' <summary>
        ''' ItemData stays 0 and ItemDataString stays Nothing here. The connection manager field is
        ''' declared further down the class.
        ''' </summary>
        Public Sub New(ByVal Name As String, ByVal connectionManager As ConnectionManager)
            sNameField = Name
            cmItemDataConnectionManager = connectionManager
        End Sub

        Public Property Name() As String
            Get
                Return sNameField
            End Get
            Set(ByVal value As String)
                sNameField = Value
            End Set
        End Property

        Public Property ItemData() As Integer
            Get
                Return iItemData
            End Get
            Set(ByVal Value As Integer)
                iItemData = Value
            End Set
        End Property

        Public Property ItemDataString() As String
            Get
                Return sItemDataString
            End Get
            Set(ByVal Value As String)
                sItemDataString = Value
            End Set
        End Property

        Private cmItemDataConnectionManager As ConnectionManager

        Public Property ItemDataConnectionManager() As ConnectionManager
            Get
                Return cmItemDataConnectionManager
            End Get
            Set(ByVal Value As ConnectionManager)
                cmItemDataConnectionManager = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored name as is, which is Nothing if Nothing was passed to a constructor
        ''' or to the Name setter.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return sNameField
        End Function

    End Class

End Namespace
