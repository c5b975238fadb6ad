' Keeps an ordered list of mapping records on top of CollectionBase, each pairing a source and a
' target string with a direction and a type. Records are value types, so Add stores a boxed copy
' and the indexer hands back another copy.
Imports System.Collections

Public Class MappingCollection
    Inherits CollectionBase

    Public Structure mappingRecord
        Private m_targetObject As String
        Public Property TargetObject() As String
            Get
                Return m_targetObject
            End Get
            Set(ByVal value As String)
                m_targetObject = value
            End Set
        End Property

        Private m_sourceObject As String
        Public Property SourceObject() As String
            Get
                Return m_sourceObject
            End Get
            Set(ByVal value As String)
                m_sourceObject = value
            End Set
        End Property

        Private m_mappingDirection As Enums.AdvancedPackageMappingDirection
        Public Property MappingDirection() As Enums.AdvancedPackageMappingDirection
            Get
                Return m_mappingDirection
            End Get
            Set(ByVal value As Enums.AdvancedPackageMappingDirection)
                m_mappingDirection = value
            End Set
        End Property

        Private mMappingDirectionText As String
        Public ReadOnly Property MappingDirectionText As String
            Get
                ' The text is the enum member's name with underscores turned into spaces. It is
                ' worked out on every read and never stored.
                Return System.Enum.GetName(GetType(Enums.AdvancedPackageMappingDirection), m_mappingDirection).Replace("_", " ")
            End Get
        End Property

        Private m_mappingType As String
        Public Property MappingType() As String
            Get
                Return m_mappingType
            End Get
            Set(ByVal value As String)
                m_mappingType = value
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' There is no duplicate or empty check, so any record is appended, including a default one
    ''' whose strings are Nothing.
    ''' </summary>
    Public Overridable Sub Add(ByVal mapping As mappingRecord)
        Me.List.Add(mapping)
    End Sub

    Default Public Overridable ReadOnly Property Item(ByVal Index As Integer) As mappingRecord
        Get
            ' Unboxing returns a copy, so setting a property on collection(i) leaves the stored
            ' record unchanged. An index outside 0 to Count-1 throws.
            Return DirectCast(Me.List(Index), mappingRecord)
        End Get
    End Property

End Class
