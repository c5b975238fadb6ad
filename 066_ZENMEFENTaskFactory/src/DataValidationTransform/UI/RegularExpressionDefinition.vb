' Two classes hold regular expression data. RegularExpression is a bare name and pattern pair with
' no change tracking. RegularExpressionDefinition holds a named pattern with a Guid ID and sample
' text that should and should not match. It records whether any of these values has been changed
' through its setters. The dirty flag starts False, only rises, and nothing here clears it.
Imports System

Namespace DataValidationTransform.UI

    ''' <summary>
    ''' Both fields start as Nothing and are read and written as they are, with no checks or dirty
    ''' flag.
    ''' </summary>
    Friend Class RegularExpression
        Private mName As String
        Private mExpression As String

        Public Sub New()

        End Sub

        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal Value As String)
                mName = Value
            End Set
        End Property

        Public Property Expression() As String
            Get
                Return mExpression
            End Get
            Set(ByVal Value As String)
                mExpression = Value
            End Set
        End Property

    End Class

#Region " Regular Expression Definition class "

    Public Class RegularExpressionDefinition
        ''' <summary>
        ''' Only the Name, Expression, ID, NonMatches and Matches setters set this, and only when
        ''' the new value differs. Nothing shown resets it.
        ''' </summary>
        Private _isDirty As Boolean = False
        Private _IsCustom As Boolean
        Private _name As String
        Private _expression As String
        Private _id As Guid
        Private _nonMatches As String
        Private _matches As String

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Assigns the fields directly instead of through the setters, so a definition built this
        ''' way reports IsDirty = False.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal expression As String, ByVal id As Guid, ByVal nonmatches As String, ByVal matches As String)
            _name = name
            _expression = expression
            _id = id
            _nonMatches = nonmatches
            _matches = matches
        End Sub

        Public ReadOnly Property IsDirty() As Boolean
            Get
                Return _isDirty
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other setters, changing this value does not mark the definition dirty.
        ''' </summary>
        Public Property IsCustom() As Boolean
            Get
                Return _IsCustom
            End Get
            Set(ByVal value As Boolean)
                _IsCustom = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                ' VB string comparison treats Nothing as equal to "". So setting "" while _name is
                ' still Nothing stores nothing and leaves the flag False. The same holds for the
                ' other string setters.
                If _name <> Value Then
                    _name = Value
                    _isDirty = True
                End If
            End Set
        End Property

        Public Property Expression() As String
            Get
                Return _expression
            End Get
            Set(ByVal Value As String)
                If _expression <> Value Then
                    _expression = Value
                    _isDirty = True
                End If
            End Set
        End Property

        Public Property ID() As Guid
            Get
                Return _id
            End Get
            Set(ByVal Value As Guid)
                ' Guid compares by value, so assigning an equal Guid built separately does not
                ' mark the definition dirty.
                If (_id <> Value) Then
                    _id = Value
                    _isDirty = True
                End If
            End Set
        End Property

        Public Property NonMatches() As String
            Get
                Return _nonMatches
            End Get
            Set(ByVal Value As String)
                If _nonMatches <> Value Then
                    _nonMatches = Value
                    _isDirty = True
                End If
            End Set
        End Property

        Public Property Matches() As String
            Get
                Return _matches
            End Get
            Set(ByVal Value As String)
                If _matches <> Value Then
                    _matches = Value
                    _isDirty = True
                End If
            End Set
        End Property
    End Class
#End Region

End Namespace
