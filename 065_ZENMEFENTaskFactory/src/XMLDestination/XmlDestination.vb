Imports System.IO
Imports System.Text
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace XMLDestination

    ''' <summary>
    ''' Writes the rows of its input to an XML file: one DocumentElementName element holding one
    ''' ElementName element per row, each column written as an attribute or a child element (plain,
    ''' CDATA or raw XML) under the name in its XmlName property, in OutputOrder. The file comes from
    ''' the file connection manager, or from the variable named by OutputConnection.
    ''' </summary>
    <DtsPipelineComponent(
        DisplayName:="TF XML Destination",
        Description:="Writes the rows of the data flow to an XML file",
        CurrentVersion:=1,
        IconResource:=Constants.ICON_FILE,
        UITypeName:=Constants.PROPERTY_FILE_UI_DESCRIPTION,
        ComponentType:=ComponentType.DestinationAdapter)>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Class XmlDestination
        Inherits PipelineComponent

        Private _columns As List(Of XmlColumnInfo)
        Private _writer As XmlWriter
        Private _rowElementName As String
        Private _rowElementNamespace As String
        Private _cleanCharacters As Boolean
        Private _elementNewline As Boolean

        Private Function GetProperty(name As String) As Object
            Return ComponentMetaData.CustomPropertyCollection(name).Value
        End Function

        Private Sub AddProperty(name As String, value As Object, Optional description As String = "")
            Dim prop As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.[New]()
            prop.Name = name
            prop.Description = description
            prop.Value = value
        End Sub

        Public Overrides Sub ProvideComponentProperties()
            MyBase.ProvideComponentProperties()
            ComponentMetaData.Version = 1

            Dim input As IDTSInput100 = ComponentMetaData.InputCollection.[New]()
            input.Name = Constants.PROPERTY_INPUT_NAME
            input.HasSideEffects = True

            AddProperty(Constants.DocumentElementNameProperty, "Rows", "Name of the document element")
            AddProperty(Constants.DocumentElementNamespaceProperty, String.Empty, "Namespace of the document element")
            AddProperty(Constants.ElementNameProperty, "Row", "Name of the element written for each row")
            AddProperty(Constants.ElementNamespaceProperty, String.Empty, "Namespace of the row elements")
            AddProperty(Constants.PROPERTY_OUTPUT_PATH_STORED_IN_VARIABLE, False)
            AddProperty(Constants.PROPERTY_OUTPUT_CONNECTION, String.Empty, "Variable holding the output path")
            AddProperty(Constants.PROPERTY_OUTPUT_ENCODING, CInt(Enums.XmlDestinationOutputEncoding.UTF8))
            AddProperty(Constants.PROPERTY_OUTPUT_ELEMENT_NEWLINE, True)
            AddProperty(Constants.PROPERTY_OUTPUT_ATTRIBUTE_NEWLINE, False)
            AddProperty(Constants.PROPERTY_OUTPUT_INDENT_ELEMENTS, True)
            AddProperty(Constants.PROPERTY_OUTPUT_HEADER, True)
            AddProperty(Constants.PROPERTY_CLEAN_CHARACTERS, False)
            AddProperty(Constants.PROPERTY_COLUMN_ORDER, String.Empty)

            Dim connection As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.[New]()
            connection.Name = Constants.CMName
            connection.Description = "File connection manager of the output file"
        End Sub

        Public Overrides Function Validate() As DTSValidationStatus
            Licensing.CheckLicense("IsXmlDestinationEnabled")

            If ComponentMetaData.InputCollection.Count <> 1 OrElse ComponentMetaData.OutputCollection.Count <> 0 Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The component must have one input and no output.", "", 0, False)
                Return DTSValidationStatus.VS_ISCORRUPT
            End If
            If String.IsNullOrEmpty(Convert.ToString(GetProperty(Constants.DocumentElementNameProperty))) OrElse
               String.IsNullOrEmpty(Convert.ToString(GetProperty(Constants.ElementNameProperty))) Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The document and row element names must be set.", "", 0, False)
                Return DTSValidationStatus.VS_ISBROKEN
            End If
            If Convert.ToBoolean(GetProperty(Constants.PROPERTY_OUTPUT_PATH_STORED_IN_VARIABLE)) Then
                If String.IsNullOrEmpty(Convert.ToString(GetProperty(Constants.PROPERTY_OUTPUT_CONNECTION))) Then
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, "Please select the variable that holds the output path.", "", 0, False)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If
            ElseIf String.IsNullOrEmpty(ComponentMetaData.RuntimeConnectionCollection(Constants.CMName).ConnectionManagerID) Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "Please select the output file connection manager.", "", 0, False)
                Return DTSValidationStatus.VS_ISBROKEN
            End If
            Return MyBase.Validate()
        End Function

        Private Function GetOutputPath() As String
            If Convert.ToBoolean(GetProperty(Constants.PROPERTY_OUTPUT_PATH_STORED_IN_VARIABLE)) Then
                Return Convert.ToString(SharedMethods.GetVariable(VariableDispenser, Convert.ToString(GetProperty(Constants.PROPERTY_OUTPUT_CONNECTION))))
            End If
            Dim connection As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection(Constants.CMName)
            If connection.ConnectionManager Is Nothing Then
                Throw New XmlDestinationException("The output file connection manager is not set.")
            End If
            Return Convert.ToString(connection.ConnectionManager.AcquireConnection(Nothing))
        End Function

        Private Shared Function GetEncoding(value As Object) As Encoding
            Select Case CType(Convert.ToInt32(value), Enums.XmlDestinationOutputEncoding)
                Case Enums.XmlDestinationOutputEncoding.Unicode
                    Return New UnicodeEncoding()
                Case Enums.XmlDestinationOutputEncoding.UTF32
                    Return New UTF32Encoding()
                Case Enums.XmlDestinationOutputEncoding.ASCII
                    Return New ASCIIEncoding()
                Case Else
                    Return New UTF8Encoding(False)
            End Select
        End Function

        Private Shared Function GetColumnProperty(column As IDTSInputColumn100, name As String, defaultValue As Object) As Object
            For Each prop As IDTSCustomProperty100 In column.CustomPropertyCollection
                If prop.Name = name AndAlso prop.Value IsNot Nothing Then
                    Return prop.Value
                End If
            Next
            Return defaultValue
        End Function

        Public Overrides Sub PreExecute()
            MyBase.PreExecute()
            Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)

            _columns = New List(Of XmlColumnInfo)
            For Each column As IDTSInputColumn100 In input.InputColumnCollection
                Dim style As Enums.XmlDestinationColumnStyle = CType(Convert.ToInt32(GetColumnProperty(column, Constants.COLUMN_PROPERTY_STYLE, CInt(Enums.XmlDestinationColumnStyle.Element))), Enums.XmlDestinationColumnStyle)
                Dim xmlName As String = Convert.ToString(GetColumnProperty(column, Constants.COLUMN_PROPERTY_XMLNAME, column.Name))
                If String.IsNullOrEmpty(xmlName) Then xmlName = XmlConvert.EncodeLocalName(column.Name)
                Dim info As New XmlColumnInfo(xmlName, column.DataType,
                                              BufferManager.FindColumnByLineageID(input.Buffer, column.LineageID),
                                              style = Enums.XmlDestinationColumnStyle.Attribute,
                                              Convert.ToInt32(GetColumnProperty(column, Constants.COLUMN_PROPERTY_OUTPUT_ORDER, _columns.Count)),
                                              style = Enums.XmlDestinationColumnStyle.Element_With_CData)
                info.WriteXML = (style = Enums.XmlDestinationColumnStyle.Element_With_XMLData)
                info.NullOption = CType(Convert.ToInt32(GetColumnProperty(column, Constants.COLUMN_PROPERTY_NULL_OPTION, CInt(Enums.XmlDestinationNullOption.Dont_Output))), Enums.XmlDestinationNullOption)
                info.NullReplacement = Convert.ToString(GetColumnProperty(column, Constants.COLUMN_PROPERTY_NULL_REPLACEMENT_VALUE, String.Empty))
                info.CodePage = column.CodePage
                info.IsBlob = (column.DataType = DataType.DT_TEXT OrElse column.DataType = DataType.DT_NTEXT)
                info.IsImage = (column.DataType = DataType.DT_IMAGE)
                _columns.Add(info)
            Next
            ' Attributes have to be written before the child elements of a row.
            _columns = _columns.OrderBy(Function(c) If(c.IsAttribute, 0, 1)).ThenBy(Function(c) c.OutputOrder).ToList()

            _rowElementName = Convert.ToString(GetProperty(Constants.ElementNameProperty))
            _rowElementNamespace = Convert.ToString(GetProperty(Constants.ElementNamespaceProperty))
            _cleanCharacters = Convert.ToBoolean(GetProperty(Constants.PROPERTY_CLEAN_CHARACTERS))
            _elementNewline = Convert.ToBoolean(GetProperty(Constants.PROPERTY_OUTPUT_ELEMENT_NEWLINE))

            Dim settings As New XmlWriterSettings()
            settings.Encoding = GetEncoding(GetProperty(Constants.PROPERTY_OUTPUT_ENCODING))
            settings.Indent = Convert.ToBoolean(GetProperty(Constants.PROPERTY_OUTPUT_INDENT_ELEMENTS))
            settings.NewLineOnAttributes = settings.Indent AndAlso Convert.ToBoolean(GetProperty(Constants.PROPERTY_OUTPUT_ATTRIBUTE_NEWLINE))
            settings.OmitXmlDeclaration = Not Convert.ToBoolean(GetProperty(Constants.PROPERTY_OUTPUT_HEADER))
            settings.CheckCharacters = Not _cleanCharacters

            _writer = XmlWriter.Create(GetOutputPath(), settings)
            _writer.WriteStartDocument()
            Dim documentNamespace As String = Convert.ToString(GetProperty(Constants.DocumentElementNamespaceProperty))
            _writer.WriteStartElement(Convert.ToString(GetProperty(Constants.DocumentElementNameProperty)), If(documentNamespace, String.Empty))
        End Sub

        ''' <summary>
        ''' Drops the characters that XML 1.0 does not allow.
        ''' </summary>
        Private Shared Function Clean(text As String) As String
            Dim result As New StringBuilder(text.Length)
            For Each ch As Char In text
                If XmlConvert.IsXmlChar(ch) OrElse Char.IsSurrogate(ch) Then result.Append(ch)
            Next
            Return result.ToString()
        End Function

        Private Function GetText(buffer As PipelineBuffer, column As XmlColumnInfo) As String
            If column.IsBlob OrElse column.IsImage Then
                Dim data As Byte() = buffer.GetBlobData(column.BufferIndex, 0, CInt(buffer.GetBlobLength(column.BufferIndex)))
                If column.IsImage Then Return Convert.ToBase64String(data)
                If column.Type = DataType.DT_NTEXT Then Return Encoding.Unicode.GetString(data)
                Return Encoding.GetEncoding(If(column.CodePage > 0, column.CodePage, 1252)).GetString(data)
            End If
            Dim value As Object = buffer(column.BufferIndex)
            Dim bytes As Byte() = TryCast(value, Byte())
            If bytes IsNot Nothing Then Return Convert.ToBase64String(bytes)
            If TypeOf value Is DateTime Then Return XmlConvert.ToString(DirectCast(value, DateTime), XmlDateTimeSerializationMode.RoundtripKind)
            If TypeOf value Is Boolean Then Return XmlConvert.ToString(DirectCast(value, Boolean))
            Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Overrides Sub ProcessInput(inputID As Integer, buffer As PipelineBuffer)
            While buffer.NextRow()
                _writer.WriteStartElement(_rowElementName, If(_rowElementNamespace, String.Empty))
                For Each column As XmlColumnInfo In _columns
                    Dim text As String
                    If buffer.IsNull(column.BufferIndex) Then
                        Select Case column.NullOption
                            Case Enums.XmlDestinationNullOption.Output_Empty
                                text = String.Empty
                            Case Enums.XmlDestinationNullOption.Replace_Null_Value
                                text = column.NullReplacement
                            Case Else
                                Continue For
                        End Select
                    Else
                        text = GetText(buffer, column)
                    End If
                    If _cleanCharacters Then text = Clean(text)

                    If column.IsAttribute Then
                        _writer.WriteAttributeString(column.Name, text)
                    ElseIf column.UseCData Then
                        _writer.WriteStartElement(column.Name)
                        _writer.WriteCData(text)
                        _writer.WriteEndElement()
                    ElseIf column.WriteXML Then
                        _writer.WriteStartElement(column.Name)
                        _writer.WriteRaw(text)
                        _writer.WriteEndElement()
                    Else
                        _writer.WriteElementString(column.Name, text)
                    End If
                Next
                _writer.WriteEndElement()
                If _elementNewline AndAlso Not _writer.Settings.Indent Then
                    _writer.WriteWhitespace(Environment.NewLine)
                End If
            End While
        End Sub

        Public Overrides Sub PostExecute()
            If _writer IsNot Nothing Then
                _writer.WriteEndElement()
                _writer.WriteEndDocument()
                _writer.Close()
                _writer = Nothing
            End If
            MyBase.PostExecute()
        End Sub

    End Class

End Namespace
