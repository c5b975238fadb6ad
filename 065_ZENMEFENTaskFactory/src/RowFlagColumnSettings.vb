''' <summary>
''' Holds the settings for a row-flag column: the column's name, the type of its values, the four
''' strings that mark a row as insert, update, reject or delete, and whether a key is defined. Every
''' property is a plain get and set over its backing field with no checks, so empty, null or
''' duplicate flag values are accepted as given.
''' </summary>
Public Class RowFlagColumnSettings

    Private _rowFlagColumn As String = String.Empty

    Private _insertValue As String = String.Empty


    Private _updateValue As String = String.Empty


    Private _rejectValue As String = String.Empty


    Private _deleteValue As String = String.Empty

    ''' <summary>
    ''' Starts as String, matching the flag values, which are stored as strings.
    ''' </summary>
    Private _valueType As Type = GetType(String)

    Sub New()
    End Sub

    ''' <summary>
    ''' Defaults to True, unlike the other settings, which start empty.
    ''' </summary>
    Private _isKeyDefined As Boolean = True
    Public Property IsKeyDefined() As Boolean
        Get
            Return _isKeyDefined
        End Get
        Set(value As Boolean)
            _isKeyDefined = value
        End Set
    End Property


    Public Property RowFlagColumn() As String
        Get
            Return _rowFlagColumn
        End Get
        Set(value As String)
            _rowFlagColumn = value
        End Set
    End Property


    Public Property ValueType() As Type
        Get
            Return _valueType
        End Get
        Set(value As Type)
            _valueType = value
        End Set
    End Property


    Public Property InsertValue() As String
        Get
            Return _insertValue
        End Get
        Set(value As String)
            _insertValue = value
        End Set
    End Property


    Public Property UpdateValue() As String
        Get
            Return _updateValue
        End Get
        Set(value As String)
            _updateValue = value
        End Set
    End Property


    Public Property RejectValue() As String
        Get
            Return _rejectValue
        End Get
        Set(value As String)
            _rejectValue = value
        End Set
    End Property


    Public Property DeleteValue() As String
        Get
            Return _deleteValue
        End Get
        Set(value As String)
            _deleteValue = value
        End Set
    End Property
End Class
