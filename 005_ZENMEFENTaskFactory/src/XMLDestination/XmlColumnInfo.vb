' Holds the settings for one input column that is written out as XML. The six-argument constructor
' fixes the name, data type, buffer index, attribute-versus-element choice, output order and CDATA
' flag, and these stay read-only afterwards. IsBlob, IsImage, WriteXML, NullOption,
' NullReplacement and CodePage are set separately through properties after construction.
Imports Enums = ZENMEFEN.TaskFactory.XMLDestination.Enums

Namespace XMLDestination
    Friend Class XmlColumnInfo

        Public Sub New(ByVal name As String, ByVal type As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByVal bufferIndex As Integer, ByVal isAttribute As Boolean, ByVal outputOrder As Integer)
            ' Forwards to the six-argument overload with useCdata set to False, so UseCData reads
            ' False unless a caller asks for it explicitly.
            Me.New(name, type, bufferIndex, isAttribute, outputOrder, False)
        End Sub

        Public Sub New(ByVal name As String, ByVal type As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByVal bufferIndex As Integer, ByVal isAttribute As Boolean, ByVal outputOrder As Integer, ByVal useCdata As Boolean)
            name_ = name
            type_ = type
            isAttribute_ = isAttribute
            bufferIndex_ = bufferIndex
            useCdata_ = useCdata
            outputOrder_ = outputOrder
        End Sub

        ''' <summary>
        ''' The field initializer of 0 is always overwritten, because both constructors end up
        ''' assigning outputOrder_.
        ''' </summary>
        Public ReadOnly Property OutputOrder() As Integer
            Get
                Return outputOrder_
            End Get
        End Property

        ''' <summary>
        ''' Unlike the constructor-set members, this property and IsImage, WriteXML, NullOption and
        ''' CodePage read False, zero or the enum's zero value until a caller assigns them.
        ''' </summary>
        Public Property IsBlob() As Boolean
            Get
                Return isBlob_
            End Get
            Set(ByVal Value As Boolean)
                isBlob_ = Value
            End Set
        End Property

        Public Property IsImage() As Boolean
            Get
                Return isImage_
            End Get
            Set(ByVal Value As Boolean)
                isImage_ = Value
            End Set
        End Property

        Public Property WriteXML() As Boolean
            Get
                Return writeXml_
            End Get
            Set(ByVal Value As Boolean)
                writeXml_ = Value
            End Set
        End Property

        Public Property NullOption() As Enums.XmlDestinationNullOption
            Get
                Return nullOption_
            End Get
            Set(ByVal Value As Enums.XmlDestinationNullOption)
                nullOption_ = Value
            End Set
        End Property

        Public Property CodePage() As Integer
            Get
                Return codePage_
            End Get
            Set(ByVal Value As Integer)
                codePage_ = Value
            End Set
        End Property


        ''' <summary>
        ''' Starts as String.Empty rather than Nothing, so reading it before any assignment yields
        ''' an empty string and not a null reference.
        ''' </summary>
        Public Property NullReplacement() As String
            Get
                Return nullReplacement_
            End Get
            Set(ByVal Value As String)
                nullReplacement_ = Value
            End Set
        End Property

        Public ReadOnly Property UseCData() As Boolean
            Get
                Return useCdata_
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return name_
            End Get
        End Property

        Public ReadOnly Property Type() As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType
            Get
                Return Me.type_
            End Get
        End Property

        Public ReadOnly Property IsAttribute() As Boolean
            Get
                Return isAttribute_
            End Get
        End Property

        ''' <summary>
        ''' Stores the column's position as passed to the constructor; nothing in this class checks
        ''' it against a buffer.
        ''' </summary>
        Public ReadOnly Property BufferIndex() As Integer
            Get
                Return bufferIndex_
            End Get
        End Property

        ''' <summary>
        ''' These fields back the properties one to one; only nullReplacement_ and outputOrder_ have
        ''' explicit initial values.
        ''' </summary>
        Private name_ As String
        Private type_ As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType

        Private isBlob_ As Boolean
        Private codePage_ As Integer
        Private nullOption_ As Enums.XmlDestinationNullOption
        Private nullReplacement_ As String = String.Empty
        Private isAttribute_ As Boolean
        Private bufferIndex_ As Integer
        Private useCdata_ As Boolean
        Private writeXml_ As Boolean
        Private isImage_ As Boolean

        Private outputOrder_ As Integer = 0

    End Class
End Namespace
