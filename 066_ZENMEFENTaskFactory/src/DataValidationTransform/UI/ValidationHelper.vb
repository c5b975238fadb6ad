' Turns a list of column mappings into one XML string and parses that string back. It also keeps a
' library of expressions as one XML string in a per-user registry value. ConvertMappingsIntoXML
' and ConvertXMLIntoMappings are inverses that use the same element names. On the first read of
' the library, an empty registry value is filled from an embedded resource by
' LoadDefaultExpressionsIntoRegistry and then read again. SaveXMLExpressionsToRegistry replaces
' the whole stored library with the given document.
Imports System
Imports System.Text
Imports System.Data
Imports System.Security
Imports System.Xml
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Collections.Generic

Namespace DataValidationTransform.UI

    Friend Module ValidationHelper

        ''' <summary>
        ''' Full key path including the hive name, which Registry.GetValue and SetValue parse.
        ''' SetValue creates the key if it does not exist.
        ''' </summary>
        Private Const EXPRESSION_REG_KEY As String = "HKEY_CURRENT_USER\SOFTWARE\GarbeNix\Task Factory\"

        ''' <summary>
        ''' Fills one Mapping template per entry, in list order. An empty list gives String.Empty,
        ''' not an empty root element, and ConvertXMLIntoMappings reads that back as no mappings.
        ''' </summary>
        Friend Function ConvertMappingsIntoXML(ByVal columnMappings As List(Of ColumnMapping)) As String
            Dim smallXML As String
            Dim mappingsXML As String = "<ColumnMappings>{0}</ColumnMappings>"

            Dim mappingElement As String = _
                "<Mapping>" & _
                 "<ColumnName>{0}</ColumnName>" & _
                 "<RegExID>{1}</RegExID>" & _
                 "<RegularExpression><![CDATA[{2}]]></RegularExpression>" & _
                 "<ValidatorColumnOutputID>{3}</ValidatorColumnOutputID>" & _
                 "<BufferIndex>{4}</BufferIndex>" & _
                "</Mapping>"

            Dim sb As New System.Text.StringBuilder(200)
            For Each colmap As ColumnMapping In columnMappings
                ' Name and ID are escaped. The pattern goes into CDATA, split into sections where
                ' it contains "]]>", so characters like < and & stay literal. The two integers need no escaping.
                sb.AppendFormat(mappingElement, _
                                SecurityElement.Escape(colmap.ColumnName), _
                                SecurityElement.Escape(colmap.RegExID.ToString), _
                                If(colmap.RegularExpression, String.Empty).Replace("]]>", "]]]]><![CDATA[>"), _
                                colmap.ValidatorColumnOutputID, _
                                colmap.BufferIndex)

            Next

            ' For example, zero mappings leave the builder empty and return "". One mapping
            ' returns "<ColumnMappings><Mapping>…</Mapping></ColumnMappings>".
            If sb.Length > 0 Then
                smallXML = String.Format(mappingsXML, sb.ToString)
            Else
                smallXML = String.Empty

            End If

            Return smallXML
        End Function

        ''' <summary>
        ''' Every Mapping element must contain all five child elements with text that parses. A
        ''' missing child gives a Nothing node, and bad Guid or integer text makes New Guid or
        ''' Convert.ToInt32 throw.
        ''' </summary>
        Friend Function ConvertXMLIntoMappings(ByVal columnMappingsXML As String) As List(Of ColumnMapping)
            Dim columnMappings As New List(Of ColumnMapping)

            If columnMappingsXML.Length > 0 Then

                Dim xmlDoc As New XmlDocument
                ' With no resolver, external DTDs and entities referenced by the XML are not
                ' fetched while it loads.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.LoadXml(columnMappingsXML)

                ' The leading "//" finds a ColumnMappings element at any depth, not only at the
                ' root.
                Dim columnMappingNodes As XmlNodeList = xmlDoc.SelectNodes("//ColumnMappings/Mapping")

                If columnMappingNodes IsNot Nothing Then
                    Dim count As Integer = columnMappingNodes.Count - 1

                    For i As Integer = 0 To count
                        Dim columnMappingNode As XmlNode = columnMappingNodes(i)

                        Dim columnNameNode As XmlNode = columnMappingNode.SelectSingleNode("ColumnName")
                        Dim regExIDNode As XmlNode = columnMappingNode.SelectSingleNode("RegExID")
                        Dim regularExpressionNode As XmlNode = columnMappingNode.SelectSingleNode("RegularExpression")
                        Dim validatorColumnOutputIDNode As XmlNode = columnMappingNode.SelectSingleNode("ValidatorColumnOutputID")
                        Dim bufferIndexNode As XmlNode = columnMappingNode.SelectSingleNode("BufferIndex")

                        Dim colMapping As New ColumnMapping
                        colMapping.ColumnName = columnNameNode.InnerText
                        colMapping.RegExID = New Guid(regExIDNode.InnerText)
                        ' InnerText joins all CDATA sections, so a pattern split on write comes
                        ' back whole. For example, "a]]>b" is written as sections "a]]" and ">b",
                        ' which read back as "a]]>b".
                        colMapping.RegularExpression = regularExpressionNode.InnerText
                        ' Convert.ToInt32 parses with the current culture, so the value must be
                        ' plain digits, as written by ConvertMappingsIntoXML.
                        colMapping.ValidatorColumnOutputID = Convert.ToInt32(validatorColumnOutputIDNode.InnerText)
                        colMapping.BufferIndex = Convert.ToInt32(bufferIndexNode.InnerText)

                        columnMappings.Add(colMapping)
                    Next
                End If
            End If

            Return columnMappings
        End Function

        ''' <summary>
        ''' Returns expressions.xml stream from the registry
        ''' </summary>
        Public Function GetExpressionsXMLStreamFromRegistry() As TextReader

            ' Returns Nothing when either the key or the "Expressions" value is absent, because
            ' the default passed is Nothing.
            Dim expressionsXML As Object = Registry.GetValue(EXPRESSION_REG_KEY, "Expressions", Nothing)

            If expressionsXML Is Nothing Then
                ' Seeds the value and then reads it back, so the caller always gets the stored
                ' copy, not the resource text itself.
                LoadDefaultExpressionsIntoRegistry()
                expressionsXML = Registry.GetValue(EXPRESSION_REG_KEY, "Expressions", Nothing).ToString
            End If

            ' The caller receives a new StringReader over the XML text and owns it.
            Return New StringReader(expressionsXML.ToString)

        End Function
        ''' <summary>
        ''' Inserts a new expressions.xml document into the registry
        ''' </summary>
        Public Sub LoadDefaultExpressionsIntoRegistry()
            ' Reads the whole embedded resource as text. StreamReader uses UTF-8 unless a byte
            ' order mark says otherwise.
            Dim exressionsXMLStream As System.IO.Stream = ValidationHelper.GetExpressionsLibraryStream
            Dim readStream As New StreamReader(exressionsXMLStream)
            Dim xmlString As String = readStream.ReadToEnd()

            ' Closing the reader also closes the resource stream, so the next Close has no further
            ' effect.
            readStream.Close()
            exressionsXMLStream.Close()

            ' A String value is stored as REG_SZ. Any library already stored is overwritten with
            ' the defaults.
            Registry.SetValue(EXPRESSION_REG_KEY, "Expressions", xmlString)
        End Sub
        ''' <summary>
        ''' Saves xml to the registry
        ''' </summary>
        Public Sub SaveXMLExpressionsToRegistry(ByVal xmlDoc As XmlDocument)
            ' OuterXml stores the entire document, replacing the previous library.
            Registry.SetValue(EXPRESSION_REG_KEY, "Expressions", xmlDoc.OuterXml)
        End Sub

        Private Function GetExpressionsLibraryStream() As System.IO.Stream
            ' The name must match the embedded resource exactly. GetManifestResourceStream returns
            ' Nothing if it does not.
            Dim xmlPath As String = "ZENMEFEN.TaskFactory.Expression.xml"
            Return System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(xmlPath)
        End Function

    End Module

End Namespace
