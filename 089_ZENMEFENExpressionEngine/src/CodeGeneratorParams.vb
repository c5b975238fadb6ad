''' <summary>
''' Holds a fixed set of code-generation settings: a target expression language, a default date
''' format, debug, data-flow and test flags, an aggregation switch and a cache size limit. The
''' constructor is the only place the fields are written, and each read-only property returns one
''' field unchanged, so an instance cannot change after creation.
''' </summary>
Public Class CodeGeneratorParams
    Private _plang As Enums.enumExpressionLanguage
    Private _pDefaultDateFormat As String
    Private _pDebugMode As Boolean
    Private _pDataFlowMode As Boolean
    Private _pTestMode As Boolean
    Private _supportAggr As Boolean
    Private _maxAggrCachSize As Integer

    Public ReadOnly Property Language() As Enums.enumExpressionLanguage
        Get
            Return _plang
        End Get
    End Property

    Public ReadOnly Property DefaultDateFormat() As String
        Get
            Return _pDefaultDateFormat
        End Get
    End Property

    Public ReadOnly Property IsDebugMode() As Boolean
        Get
            Return _pDebugMode
        End Get
    End Property

    Public ReadOnly Property IsDataFlowMode() As Boolean
        Get
            Return _pDataFlowMode
        End Get
    End Property

    Public ReadOnly Property TestMode() As Boolean
        Get
            Return _pTestMode
        End Get
    End Property

    Public ReadOnly Property SupportAggr() As Boolean
        Get
            Return _supportAggr
        End Get
    End Property
    Public ReadOnly Property MaxAggrCachSize() As Integer
        Get
            Return _maxAggrCachSize
        End Get
    End Property

    ''' <summary>
    ''' Copies each argument into its matching field as given, with no checks, so a Nothing date
    ''' format or a zero or negative cache size is stored as is.
    ''' </summary>
    Public Sub New(ByVal plang As Enums.enumExpressionLanguage, _
                   ByVal pDefaultDateFormat As String, _
                   ByVal pDebugMode As Boolean, _
                   ByVal pDataFlowMode As Boolean, _
                   ByVal pTestMode As Boolean, _
                   ByVal supportAggr As Boolean, _
                   ByVal maxAggrCachSize As Integer)
        _plang = plang
        _pDefaultDateFormat = pDefaultDateFormat
        _pDebugMode = pDebugMode
        _pDataFlowMode = pDataFlowMode
        _pTestMode = pTestMode
        _supportAggr = supportAggr
        ' Every field is assigned here, so no property keeps its type default after construction.
        _maxAggrCachSize = maxAggrCachSize
    End Sub
End Class
