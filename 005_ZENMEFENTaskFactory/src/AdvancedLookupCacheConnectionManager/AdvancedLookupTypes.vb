' Holds the plain data types behind the advanced lookup cache connection manager, together with a
' name comparer and a set of string constants. AdvancedLookupColumn describes one cached column:
' its name, position, data type, size settings and whether it is used as input or output.
' InputParameter and InputParameterCondition hold a parameter name, and the condition also pairs
' it with a column name and a compare method. The three data classes carry an ErrorText through
' IErrorText and copy themselves through ICloneable. Constants supplies the key strings and the UI
' type name.
Namespace AdvancedLookupCacheConnectionManager
    ''' <summary>
    ''' One column of the lookup cache. Every setting lives in its own backing field, and no setter
    ''' validates its value.
    ''' </summary>
    Public Class AdvancedLookupColumn
        Implements IErrorText, ICloneable

        Private _Name As String
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property


        ''' <summary>
        ''' Nothing here checks this position against other columns, so two columns can hold the
        ''' same index.
        ''' </summary>
        Private _IndexPosition As Integer
        Public Property IndexPosition() As Integer
            Get
                Return _IndexPosition
            End Get
            Set(ByVal value As Integer)
                _IndexPosition = value
            End Set
        End Property

        Private _DataType As Enums.DataTypeEnum
        Public Property DataType() As Enums.DataTypeEnum
            Get
                Return _DataType
            End Get
            Set(ByVal value As Enums.DataTypeEnum)
                _DataType = value
            End Set
        End Property

        ''' <summary>
        ''' Length, Precision, Scale and CodePage all start at 0 until they are set.
        ''' </summary>
        Private _Length As Integer
        Public Property Length() As Integer
            Get
                Return _Length
            End Get
            Set(ByVal value As Integer)
                _Length = value
            End Set
        End Property

        Private _Precision As Integer
        Public Property Precision() As Integer
            Get
                Return _Precision
            End Get
            Set(ByVal value As Integer)
                _Precision = value
            End Set
        End Property

        Private _Scale As Integer
        Public Property Scale() As Integer
            Get
                Return _Scale
            End Get
            Set(ByVal value As Integer)
                _Scale = value
            End Set
        End Property

        Private _CodePage As Integer
        Public Property CodePage() As Integer
            Get
                Return _CodePage
            End Get
            Set(ByVal value As Integer)
                _CodePage = value
            End Set
        End Property

        ''' <summary>
        ''' UseAsOutput and UseAsInput both start as False, so a new column takes part in neither
        ''' role until one is set.
        ''' </summary>
        Private _UseAsOutput As Boolean
        Public Property UseAsOutput() As Boolean
            Get
                Return _UseAsOutput
            End Get
            Set(ByVal value As Boolean)
                _UseAsOutput = value
            End Set
        End Property

        Private _UseAsInput As Boolean
        Public Property UseAsInput() As Boolean
            Get
                Return _UseAsInput
            End Get
            Set(ByVal value As Boolean)
                _UseAsInput = value
            End Set
        End Property

        ''' <summary>
        ''' The ID is set in the constructor and carried over by Clone, so it can identify a column
        ''' across copies.
        ''' </summary>
        Private _ID As Guid
        Public Property ID() As Guid
            Get
                Return _ID
            End Get
            Set(ByVal value As Guid)
                _ID = value
            End Set
        End Property


        ''' <summary>
        ''' A new column defaults to DT_WSTR and gets a fresh Guid, so two columns built separately
        ''' never share an ID.
        ''' </summary>
        Public Sub New()
            DataType = Enums.DataTypeEnum.DT_WSTR
            ID = Guid.NewGuid()
        End Sub

        ''' <summary>
        ''' Holds the message for this column under IErrorText. Clone does not copy it, so a copy
        ''' starts with no error text.
        ''' </summary>
        Private _ErrorText As String
        Public Property ErrorText() As String Implements IErrorText.ErrorText
            Get
                Return _ErrorText
            End Get
            Set(ByVal value As String)
                _ErrorText = value
            End Set
        End Property


        Public Function Clone() As Object Implements ICloneable.Clone
            ' The With initializer runs the constructor first, which makes a new Guid. The .ID
            ' assignment then replaces it with this column's ID, so the copy keeps the same
            ' identity.
            Return New AdvancedLookupColumn With {.CodePage = Me.CodePage, .DataType = Me.DataType, .ID = Me.ID,
                                            .IndexPosition = Me.IndexPosition, .Length = Me.Length, .Name = Me.Name,
                                            .Precision = Me.Precision, .Scale = Me.Scale, .UseAsInput = Me.UseAsInput,
                                            .UseAsOutput = Me.UseAsOutput}
        End Function
    End Class

    ''' <summary>
    ''' Orders columns by name, for example for sorting a column list.
    ''' </summary>
    Public Class AdvancedLookupColumnNameComparer
        Implements IComparer(Of AdvancedLookupColumn)

        Public Function Compare(ByVal x As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupColumn, ByVal y As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupColumn) As Integer Implements System.Collections.Generic.IComparer(Of ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupColumn).Compare
            ' A Nothing column sorts before any real column, and two Nothing columns compare
            ' equal.
            If x Is Nothing Then
                If y Is Nothing Then

                    Return 0

                Else

                    Return -1

                End If

            Else

                If y Is Nothing Then

                    Return 1


                Else

                    ' Uses String.CompareTo, which compares by the current culture. For example,
                    ' "Amount" against "ID" gives a negative result. x.Name must not be Nothing
                    ' here, while a Nothing y.Name sorts first and gives 1.
                    Return x.Name.CompareTo(y.Name)


                End If


            End If


        End Function

    End Class

    ''' <summary>
    ''' Names one input parameter. Its copy carries only ParameterName and leaves ErrorText empty.
    ''' </summary>
    Public Class InputParameter
        Implements IErrorText, ICloneable


        Private _ParameterName As String
        Public Property ParameterName() As String
            Get
                Return _ParameterName
            End Get
            Set(ByVal value As String)
                _ParameterName = value
            End Set
        End Property

        Private _ErrorText As String
        Public Property ErrorText() As String Implements IErrorText.ErrorText
            Get
                Return _ErrorText
            End Get
            Set(ByVal value As String)
                _ErrorText = value
            End Set
        End Property


        Public Function Clone() As Object Implements ICloneable.Clone
            Return New InputParameter With {.ParameterName = Me.ParameterName}
        End Function
    End Class

    ''' <summary>
    ''' Pairs a parameter with a column through a compare method, for example a parameter compared
    ''' against a named cache column.
    ''' </summary>
    Public Class InputParameterCondition
        Implements IErrorText, ICloneable


        Private _ParameterName As String
        Public Property ParameterName() As String
            Get
                Return _ParameterName
            End Get
            Set(ByVal value As String)
                _ParameterName = value
            End Set
        End Property

        ''' <summary>
        ''' Kept as free text; this class does not check that it names a known comparison.
        ''' </summary>
        Private _CompareMethod As String
        Public Property CompareMethod() As String
            Get
                Return _CompareMethod
            End Get
            Set(ByVal value As String)
                _CompareMethod = value
            End Set
        End Property

        Private _ColumnName As String
        Public Property ColumnName() As String
            Get
                Return _ColumnName
            End Get
            Set(ByVal value As String)
                _ColumnName = value
            End Set
        End Property

        Private _ErrorText As String
        Public Property ErrorText() As String Implements IErrorText.ErrorText
            Get
                Return _ErrorText
            End Get
            Set(ByVal value As String)
                _ErrorText = value
            End Set
        End Property


        Public Function Clone() As Object Implements ICloneable.Clone
            ' Copies the three condition fields but not ErrorText.
            Return New InputParameterCondition With {.ParameterName = Me.ParameterName, .CompareMethod = Me.CompareMethod,
                                                     .ColumnName = Me.ColumnName}
        End Function
    End Class

    ''' <summary>
    ''' String keys for the connection manager's properties. The key is the constant's value, so
    ''' changing a value changes the property name used.
    ''' </summary>
    Public Class Constants
        ''' <summary>
        ''' An assembly-qualified type name. .NET can resolve it only if the class name, assembly
        ''' name, version, culture and public key token all match the UI assembly.
        ''' </summary>
        Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.UI.AdvancedLookupCacheConnectionManagerUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
        ''' <summary>
        ''' The connection manager's name, kept apart from the property keys below.
        ''' </summary>
        Public Const CONNECTION_MANAGER_NAME As String = "AdvancedLookupCache"

        Public Const PROPERTY_USE_CUSTOM_CACHE_PATH As String = "UseCustomCachePath"
        Public Const PROPERTY_USE_LEGACY_INSERT_MODE As String = "UseLegacyInsertMode"
        Public Const PROPERTY_COLUMNS As String = "Columns"
        Public Const PROPERTY_CACHE_LOCATION As String = "CacheDatabaseFileName"
        Public Const PROPERTY_INPUT_PARAMETERS As String = "InputParameters"
        Public Const PROPERTY_INPUT_PARAMETER_CONDITIONS As String = "InputParameterConditions"
        Public Const PROPERTY_MULTIPLE_MATCH_POLICY As String = "MultipleMatchPolicy"
        Public Const PROPERTY_CASE_SENSITIVE_COMPARISON As String = "CaseSensitiveComparison"
        Public Const PROPERTY_USE_MEMORY_CACHE As String = "UseMemoryCache"
        Public Const PROPERTY_USE_CUSTOM_QUERY As String = "UseCustomQuery"
        Public Const PROPERTY_CUSTOM_QUERY As String = "CustomQuery"
        Public Const PROPERTY_FILTER_CRITERIA As String = "FilterCriteria"
    End Class



End Namespace
