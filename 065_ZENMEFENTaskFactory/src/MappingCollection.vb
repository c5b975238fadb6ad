' Keeps mapping records in a typed list built on CollectionBase. Add stores a mappingRecord, and
' the default Item property casts it back. mappingRecord is a Structure, so each record is boxed
' into the list and Item returns a copy. Setting a property on a record read through Item
' therefore leaves the stored record unchanged.
Imports System.Collections

Public Class MappingCollection
    Inherits CollectionBase
    ''' <summary>
    ''' A new record starts with Nothing strings and direction value 0.
    ''' </summary>
    Public Structure mappingRecord
        Private _targetObject As String
        Public Property TargetObject() As String
            Get
                Return _targetObject
            End Get
            Set(ByVal value As String)
                _targetObject = value
            End Set
        End Property

        Private _sourceObject As String
        Public Property SourceObject() As String
            Get
                Return _sourceObject
            End Get
            Set(ByVal value As String)
                _sourceObject = value
            End Set
        End Property

        Private _mappingDirection As Enums.AdvancedPackageMappingDirection
        Public Property MappingDirection() As Enums.AdvancedPackageMappingDirection
            Get
                Return _mappingDirection
            End Get
            Set(ByVal value As Enums.AdvancedPackageMappingDirection)
                _mappingDirection = value
            End Set
        End Property
        Public ReadOnly Property MappingDirectionText() As String
            Get
                ' The enum member name with underscores turned into spaces; a member named A_B
                ' gives "A B". If the value is not a defined member, GetName returns Nothing and
                ' Replace throws.
                Return [Enum].GetName(GetType(Enums.AdvancedPackageMappingDirection), _mappingDirection).Replace("_", " ")
            End Get
        End Property

        Private _mappingType As String
        Public Property MappingType() As String
            Get
                Return _mappingType
            End Get
            Set(ByVal value As String)
                _mappingType = Value
            End Set
        End Property
    End Structure

#Region "Public Sub"
    Public Overridable Sub Add(ByVal mapping As mappingRecord)
        List.Add(mapping)
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' An index outside 0 to Count-1 throws an ArgumentOutOfRangeException from the inner list.
    ''' </summary>
    Default Public Overridable ReadOnly Property Item(ByVal Index As Integer) As mappingRecord
        Get
            Return DirectCast(List(Index), mappingRecord)
        End Get
    End Property
#End Region
End Class
