' Describes one computed column for an expression-based transformation, building on the name and
' type data kept by ColumnBase. It holds the expression text, an integer ColumnAction code that
' the three Is…ColumnAction checks read as new, replace or variable, and sort, group and output
' settings. Runtime-only members such as the compiled delegates, the assert and field info and the
' SSIS pipeline column are marked XmlIgnore, so XML serialization leaves them out. LineageID reads
' its value from whichever pipeline column object has been attached.
Imports ZENMEFEN.ExpressionEngine
<Serializable()> _
Public Class ExpressionColumn
    Inherits ColumnBase
    Implements ICloneable
#Region "Events"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Defaults a fresh column to a string of length 50, with precision 18, scale 4 and the shared
    ''' default code page. It starts not dirty, valid and with ColumnAction 0, which
    ''' IsNewColumnAction reads as a new column.
    ''' </summary>
    Sub New()
        IsDirty = False
        IsValid = True
        _ColumnAction = 0
        mSortOrder = 0
        mIsOutput = False
        mIsDefault = False
        mExpression = String.Empty
        mExpressionWithPlaceHolders = String.Empty
        mBufferIndex = 0
        mOutputId = 0
        DataType = Enums.DataTypeEnum.DT_STR
        Length = 50
        CodePage = SharedMethods.GetDefaultCodePage()
        Precision = 18
        Scale = 4
    End Sub

    ''' <summary>
    ''' The type settings go to the base constructor, so this overload only resets the
    ''' expression-specific state and leaves DataType, Length and the rest as passed.
    ''' </summary>
    Sub New(ByVal pName As String, ByVal pDataType As Enums.DataTypeEnum, ByVal pLength As Int32, ByVal pCodePage As Int32, ByVal pScale As Int32, ByVal pPrecision As Int32)
        MyBase.New(pName, pDataType, pLength, pCodePage, pScale, pPrecision)
        IsDirty = False
        IsValid = True
        _ColumnAction = 0
        mSortOrder = 0
        mIsOutput = False
        mIsDefault = False
        mExpression = String.Empty
        mExpressionWithPlaceHolders = String.Empty
        mBufferIndex = 0
        mOutputId = 0
    End Sub

    ''' <summary>
    ''' These runtime fields are ignored by XmlSerializer, so a column read back from XML has them
    ''' as Nothing until the caller sets them again.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public AssertInfo As ExpressionAssert
    <System.Xml.Serialization.XmlIgnore()> Public ExpressionInfo As ExpressionFieldInfo
    <System.Xml.Serialization.XmlIgnore()> Public MethodDelegateNoArgs As GlobalDeclare.ExpressionMethodSignatureNoArgs
    <System.Xml.Serialization.XmlIgnore()> Public MethodDelegate As ExpressionMethodSignature
    Private _ExpressionMode As ExpressionMode
    ''' <summary>
    ''' This value is not serialized, so it has to be set again after loading, because
    ''' DisableExpressionTest depends on it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property ExpressionMode() As ExpressionMode
        Get
            Return _ExpressionMode
        End Get
        Set(ByVal value As ExpressionMode)
            _ExpressionMode = value
        End Set
    End Property

    Private _IsDirty As Boolean
    ''' <summary>
    ''' IsDirty, like IsValid below, is runtime state ignored by XmlSerializer, and both
    ''' constructors reset it to False.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property IsDirty() As Boolean
        Get
            Return _IsDirty
        End Get
        Set(ByVal value As Boolean)
            _IsDirty = value
        End Set
    End Property

    Private _IsValid As Boolean
    <System.Xml.Serialization.XmlIgnore()> Public Property IsValid() As Boolean
        Get
            Return _IsValid
        End Get
        Set(ByVal value As Boolean)
            _IsValid = value
        End Set
    End Property

    Private _ErrorText As String
    Public Property ErrorText() As String
        Get
            Return _ErrorText
        End Get
        Set(ByVal value As String)
            _ErrorText = value
        End Set
    End Property

    Private _WarningText As String
    Public Property WarningText() As String
        Get
            Return _WarningText
        End Get
        Set(ByVal Value As String)
            _WarningText = Value
        End Set
    End Property

    ''' <summary>
    ''' ExpressionInfo is copied through its own Clone, so changes to the copy's field info do not
    ''' reach the source. If the source has none, the copy also keeps Nothing.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' The copy starts from the parameterless constructor, and BufferIndex, SSISColumn,
        ' AssertInfo and both delegates are not copied. It keeps 0 and Nothing instead of the
        ' source values.
        Dim lCol As New ExpressionColumn
        lCol.IsDirty = IsDirty
        lCol.IsValid = IsValid
        lCol.ErrorText = ErrorText
        lCol.WarningText = WarningText
        lCol.Name = Name
        lCol.DataType = DataType
        lCol.Length = Length
        lCol.CodePage = CodePage
        lCol.Precision = Precision
        lCol.Scale = Scale
        lCol.Expression = Expression
        lCol.ExpressionWithPlaceHolders = ExpressionWithPlaceHolders
        lCol.GroupBy = GroupBy
        lCol.Length = Length
        lCol.ColumnAction = ColumnAction
        lCol.SortOrder = SortOrder
        lCol.IsOutput = IsOutput
        lCol.OutputId = OutputId
        lCol.IsDefault = IsDefault
        lCol.ExpressionMode = ExpressionMode
        lCol.Description = Description
        If Not ExpressionInfo Is Nothing Then
            lCol.ExpressionInfo = ExpressionInfo.Clone()
        End If
        Return lCol
    End Function

    ''' <summary>
    ''' Any positive ColumnAction value counts as replace, so 1 and 2 both return True here.
    ''' </summary>
    Public Function IsReplaceColumnAction() As Boolean
        If ColumnAction > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only -1 counts as a variable action. A value such as -5 matches none of the three action
    ''' checks.
    ''' </summary>
    Public Function IsVarColumnAction() As Boolean
        If ColumnAction = -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' 0 is the value both constructors set, so a new object reports a new-column action until
    ''' ColumnAction is changed.
    ''' </summary>
    Public Function IsNewColumnAction() As Boolean
        If ColumnAction = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the mode is ExpressionTask and ColumnAction is not 2. For example,
    ''' ExpressionTask with action 0 gives True, with action 2 gives False, and any action in
    ''' another mode gives False.
    ''' </summary>
    Public ReadOnly Property DisableExpressionTest() As Boolean
        Get
            If ExpressionMode = ZENMEFEN.TaskFactory.ExpressionMode.ExpressionTask Then
                If ColumnAction = 2 Then
                    Return False
                Else
                    Return True
                End If
            End If
            Return False
        End Get
    End Property

    Private _ColumnAction As Integer
    Public Property ColumnAction() As Integer
        Get
            Return _ColumnAction
        End Get
        Set(ByVal value As Integer)
            If _ColumnAction <> value Then
                _ColumnAction = value
            End If
        End Set
    End Property

    Private mSortOrder As Double
    Public Property SortOrder() As Double
        Get
            Return mSortOrder
        End Get
        Set(ByVal value As Double)
            If mSortOrder <> value Then
                mSortOrder = value
            End If
        End Set
    End Property

    Private mIsOutput As Boolean
    Public Property IsOutput() As Boolean
        Get
            Return mIsOutput
        End Get
        Set(ByVal value As Boolean)
            mIsOutput = value
        End Set
    End Property

    Private mIsDefault As Boolean
    Public Property IsDefault() As Boolean
        Get
            Return mIsDefault
        End Get
        Set(ByVal Value As Boolean)
            mIsDefault = Value
        End Set
    End Property

    Private mExpression As String
    Public Property Expression() As String
        Get
            Return mExpression
        End Get
        Set(ByVal value As String)
            mExpression = value
        End Set
    End Property

    Private mExpressionWithPlaceHolders As String
    Public Property ExpressionWithPlaceHolders() As String
        Get
            Return mExpressionWithPlaceHolders
        End Get
        Set(ByVal value As String)
            ' The VB string <> treats Nothing and String.Empty as equal, so assigning Nothing
            ' while the value is String.Empty leaves String.Empty in place.
            If mExpressionWithPlaceHolders <> value Then
                mExpressionWithPlaceHolders = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both constructors set this to 0, and it is not set anywhere else in this class.
    ''' </summary>
    Private mBufferIndex As Int32
    Public Property BufferIndex() As Int32
        Get
            Return mBufferIndex
        End Get
        Set(ByVal value As Int32)
            mBufferIndex = value
        End Set
    End Property

    Private mOutputId As Int32
    Public Property OutputId() As Int32
        Get
            Return mOutputId
        End Get
        Set(ByVal value As Int32)
            mOutputId = value
        End Set
    End Property

    Private mGroupBy As Boolean
    Public Property GroupBy() As Boolean
        Get
            Return mGroupBy
        End Get
        Set(ByVal Value As Boolean)
            If mGroupBy <> Value Then
                mGroupBy = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Declared as Object so that either an input or an output pipeline column can be held.
    ''' LineageID checks the runtime type before using it.
    ''' </summary>
    Private _SSISColumn As Object
    <System.Xml.Serialization.XmlIgnore()> Public Property SSISColumn() As Object
        Get
            Return _SSISColumn
        End Get
        Set(ByVal Value As Object)
            _SSISColumn = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the lineage ID from an IDTSInputColumn100 or IDTSOutputColumn100. It returns 0 when
    ''' no column is attached or when the object is of another type, so 0 can mean "unknown" as well
    ''' as a real ID.
    ''' </summary>
    Public ReadOnly Property LineageID() As Int32
        Get
            If SSISColumn IsNot Nothing Then
                If TypeOf (SSISColumn) Is Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 Then
                    Return CType(SSISColumn, Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100).LineageID
                End If

                If TypeOf (SSISColumn) Is Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100 Then
                    Return CType(SSISColumn, Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100).LineageID
                End If
            End If

            Return 0
        End Get
    End Property


#End Region


End Class
