Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

''' <summary>
''' Information about a column.  Use this object to aggregate a column's
''' properties and create instances of SSIS columns
''' </summary>
''' <remarks></remarks>
Friend Class ColumnInfo
    Inherits ColumnBase
    Public CustomPropertyCollection As IDTSCustomPropertyCollection100
    ''' <summary>
    ''' No constructor here sets SourceComponentID; it stays 0 unless assigned afterwards.
    ''' </summary>
    Public SourceComponentID As Int32
    Public LineageID As Integer

    'Backwards compatability
    Public SourceComponetName As String 'This should be depricated.
    'Once the columns have been added to the ComponentMetadata object (dts),
    'this property is available
    Public SSISColumn As Object 'IDTSInputColumn100 or IDTSOutputColumn100

    'Use these constructors to bind to a component
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The base constructor takes scale before precision; keep that order when adding overloads.
    ''' </summary>
    Public Sub New(ByVal col As IDTSInputColumn100)
        'IDTSInputColumn100
        MyBase.New(col.Name, col.DataType, col.Length, col.CodePage, col.Scale, col.Precision)
        Me.LineageID = col.LineageID
        ' Only the bound constructors keep a reference to the SSIS column; the others leave
        ' SSISColumn Nothing.
        SSISColumn = col
        CustomPropertyCollection = col.CustomPropertyCollection
        Description = col.Description
    End Sub
    Public Sub New(ByVal col As IDTSOutputColumn100)
        'IDTSOutputColumn100
        MyBase.New(col.Name, col.DataType, col.Length, col.CodePage, col.Scale, col.Precision)
        Me.LineageID = col.LineageID
        SSISColumn = col
        CustomPropertyCollection = col.CustomPropertyCollection
        Description = col.Description
    End Sub

    'Use this constructor to create a hypothetical column not bound to any component
    Public Sub New(ByVal pName As String, ByVal pDataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByVal pLength As Int32, ByVal pCodePage As Int32, ByVal pScale As Int32, ByVal pPrecision As Int32)
        ' Unbound column: LineageID stays 0 and CustomPropertyCollection stays Nothing.
        MyBase.New(pName, pDataType, pLength, pCodePage, pScale, pPrecision)
    End Sub

    Public Sub New(ByVal pName As String, ByVal pDataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByVal pLength As Int32, ByVal pCodePage As Int32, ByVal pScale As Int32, ByVal pPrecision As Int32, ByVal pLineageID As Int32, ByVal pProps As IDTSCustomPropertyCollection100)
        MyBase.New(pName, pDataType, pLength, pCodePage, pScale, pPrecision)
        Me.LineageID = pLineageID
        CustomPropertyCollection = pProps
    End Sub

End Class
