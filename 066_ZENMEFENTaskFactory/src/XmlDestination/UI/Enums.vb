' Holds the settings for one input column of an XML output: whether it is included, its input and
' XML names, its style, how nulls are handled, and its earlier output order and lineage. Every
' property is a plain get/set over a field with a default, so a new row is usable before anything
' is set. An enum of connection location kinds sits outside the namespace.
Namespace XmlDestination.UI

    ''' <summary>
    ''' Every field is a string, Boolean, Int32 or enum, so the Serializable attribute covers the
    ''' whole row.
    ''' </summary>
    <Serializable()> Public Class XmlDestinationRow

#Region "Private variables"
        ''' <summary>
        ''' A new row starts included, with empty names and replacement value rather than Nothing.
        ''' </summary>
        Private mInclude As Boolean = True
        Private mInputColumn As String = String.Empty
        Private mXmlName As String = String.Empty

        Private mStyle As Enums.XmlDestinationColumnStyle = Enums.XmlDestinationColumnStyle.ATTRIBUTE
        Private mNullOption As Enums.XmlDestinationNullOption = Enums.XmlDestinationNullOption.Output_Empty
        Private mNullReplacementValue As String = String.Empty

        ''' <summary>
        ''' A row whose order is never set keeps 99999, and its lineage stays 0.
        ''' </summary>
        Private mOutputOrder As Int32 = 99999
        Private mLineage As Int32 = 0
#End Region

#Region "Public Properties"
        Public Property IncludeInOutput() As Boolean
            Get
                Return mInclude
            End Get
            Set(ByVal value As Boolean)
                mInclude = value
            End Set
        End Property
        Public Property InputColumn() As String
            Get
                Return mInputColumn
            End Get
            Set(ByVal value As String)
                mInputColumn = value
            End Set
        End Property
        Public Property XmlName() As String
            Get
                Return mXmlName
            End Get
            Set(ByVal value As String)
                mXmlName = value
            End Set
        End Property
        Public Property Style() As Enums.XmlDestinationColumnStyle
            Get
                Return mStyle
            End Get
            Set(ByVal value As Enums.XmlDestinationColumnStyle)
                mStyle = value
            End Set
        End Property
        Public Property NullOption() As Enums.XmlDestinationNullOption
            Get
                Return mNullOption
            End Get
            Set(ByVal value As Enums.XmlDestinationNullOption)
                mNullOption = value
            End Set
        End Property
        Public Property NullReplacementValue() As String
            Get
                Return mNullReplacementValue
            End Get
            Set(ByVal value As String)
                mNullReplacementValue = value
            End Set
        End Property


        '// This is the output order generated previously by the destination adapter, not the order in the grid.
        Public Property OutputOrder() As Int32
            Get
                Return mOutputOrder
            End Get
            Set(ByVal value As Int32)
                mOutputOrder = value
            End Set
        End Property
        ''' <summary>
        ''' Stored separately from OutputOrder, with no link between the two in this class.
        ''' </summary>
        Public Property LineageID() As Int32
            Get
                Return mLineage
            End Get
            Set(ByVal value As Int32)
                mLineage = value
            End Set
        End Property

#End Region

    End Class

End Namespace

''' <summary>
''' Members take implicit values from 0: DEFAULT is 0, SQLSERVER 1, and Catalog 7.
''' </summary>
Public Enum enumConnectionLocationType
    [DEFAULT]
    SQLSERVER
    FILESYSTEM
    SSISSTORE
    VS_SSISProject
    VS_Solution
    XML
    Catalog
End Enum
