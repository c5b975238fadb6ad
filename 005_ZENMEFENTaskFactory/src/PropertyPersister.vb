' Moves an object's public property values to and from text by reflection, handling only
' properties tagged with TaskPropertyAttribute and naming each one by its PersistAs value or else
' by the property name. SaveToXML writes them as attributes of one element named after the type.
' Password-marked properties are the exception and become child elements built by
' SharedMethods.CreateSensitiveElement. LoadFromXML reads that layout back through ConvertValue,
' while PersistObjectToConnectionString and the GetValueFromConnectionString overloads handle a
' second, flat name=value; format with %-escaping. All members are Shared, and the private
' constructor keeps the class from being instantiated.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.Xml

Public Class PropertyPersister

    Private Sub New()
    End Sub

    Public Shared Sub LoadFromXML(ByVal obj As Object, ByVal node As XmlNode, ByVal componentEvents As IDTSInfoEvents)
        If obj Is Nothing Then
            Throw New ArgumentNullException("obj", "obj cannot be null")
        End If
        If node Is Nothing Then
            Throw New ArgumentNullException("node", "node cannot be null")
        End If

        Dim type As Type = obj.GetType()
        Dim componentName As String = type.Name

        For Each info As System.Reflection.PropertyInfo In type.GetProperties()

            Dim attrs() As Object = info.GetCustomAttributes(True)

            Dim isPassword As Boolean = False
            ' Password marking is detected by comparing each attribute's full type name as text;
            ' the loop stops at the first match, and otherwise the flag ends False.
            For i As Integer = 0 To attrs.Length - 1
                isPassword = attrs(i).GetType().ToString().Equals("System.ComponentModel.PasswordPropertyTextAttribute")
                If isPassword Then
                    Exit For
                End If
            Next

            For Each attrObj As Object In attrs
                Dim attr As TaskPropertyAttribute = TryCast(attrObj, TaskPropertyAttribute)

                If attr IsNot Nothing Then
                    Dim propertyName As String
                    ' An empty or Nothing PersistAs falls back to the property name; SaveToXML and
                    ' LoadFromXML choose names the same way, which is what lets a saved value be
                    ' found again.
                    If (Not String.IsNullOrEmpty(attr.PersistAs)) Then
                        propertyName = attr.PersistAs
                    Else
                        propertyName = info.Name
                    End If

                    Dim propertyValue As Object = Nothing
                    If isPassword Then
                        ' An XPath name without a prefix matches only a child in no namespace, so
                        ' a child written in the Dts namespace is found only by the prefixed
                        ' second query.
                        Dim child As XmlNode = node.SelectSingleNode(propertyName)
                        If child Is Nothing Then 'don't use pipeline namespace if they changed it to something else
                            Dim xmlnm As XmlNamespaceManager = New XmlNamespaceManager(node.OwnerDocument.NameTable)
                            xmlnm.AddNamespace("pw", "www.microsoft.com/SqlServer/Dts")
                            child = node.SelectSingleNode(String.Format("pw:{0}", propertyName), xmlnm)
                        End If
                        If child IsNot Nothing Then
                            propertyValue = ConvertValue(info.PropertyType, child.InnerText)
                        End If
                    Else
                        ' Other values are attributes of node itself; the indexer returns Nothing
                        ' when the attribute is absent, which leaves propertyValue Nothing.
                        Dim attrib As XmlAttribute = node.Attributes(propertyName)
                        If Not attrib Is Nothing AndAlso Not attrib.Value Is Nothing Then
                            propertyValue = ConvertValue(info.PropertyType, attrib.Value)
                        End If
                    End If
                    ' This runs only when an attribute or child was found. A missing entry keeps
                    ' the current value.
                    If propertyValue IsNot Nothing Then
                        info.SetValue(obj, propertyValue, Nothing)
                    End If

                    ' Stops at the first TaskPropertyAttribute, so a property tagged twice is read
                    ' only once, under the first tag's name.
                    Exit For
                End If
            Next
        Next
    End Sub

    Public Shared Function SaveToXML(ByVal obj As Object, ByVal doc As XmlDocument) As XmlElement
        If obj Is Nothing Then
            Throw New ArgumentNullException("obj", "obj cannot be null")
        ElseIf doc Is Nothing Then
            Throw New ArgumentNullException("doc", "doc cannot be null")
        End If

        Dim type As Type = obj.GetType()
        Dim componentName As String = type.Name

        ' An object of a class named MyTask gives an element MyTask in no namespace, with one
        ' attribute for each tagged property that is not password-marked.
        Dim element As XmlElement = doc.CreateElement(String.Empty, componentName, String.Empty)

        For Each info As System.Reflection.PropertyInfo In type.GetProperties()
            Dim infType As Type = info.GetType
            Dim attrs() As Object = info.GetCustomAttributes(True)

            Dim isPassword As Boolean = False
            For i As Integer = 0 To attrs.Length - 1
                isPassword = attrs(i).GetType().ToString().Equals("System.ComponentModel.PasswordPropertyTextAttribute")
                If isPassword Then
                    Exit For
                End If
            Next

            For Each attrObj As Object In attrs
                Dim attr As TaskPropertyAttribute = TryCast(attrObj, TaskPropertyAttribute)

                If attr IsNot Nothing Then
                    Dim propertyName As String
                    If (Not String.IsNullOrEmpty(attr.PersistAs)) Then
                        propertyName = attr.PersistAs
                    Else
                        propertyName = info.Name
                    End If

                    Dim propertyValue As Object = info.GetValue(obj, Nothing)

                    ' Nothing is written as an empty string, so on load a String property comes
                    ' back empty rather than Nothing.
                    Dim PropertyValueString As String = If(propertyValue IsNot Nothing, propertyValue.ToString(), String.Empty)
                    If Not isPassword Then
                        'attribute
                        Dim attrib As XmlAttribute = doc.CreateAttribute(String.Empty, propertyName, String.Empty)
                        attrib.Value = PropertyValueString
                        element.Attributes.Append(attrib)
                    Else
                        'safe sensitive element (like password input)
                        element.AppendChild(SharedMethods.CreateSensitiveElement(doc, propertyName, PropertyValueString))
                    End If
                    Exit For

                End If
            Next
        Next

        ' The element is also appended to doc itself; a document holds only one root element, so
        ' doc must not already have one.
        doc.AppendChild(element)
        Return element
    End Function

    ''' <summary>
    ''' Writes each tagged, non-Nothing property that is not password-marked as "name=value;". For
    ''' example, a Timeout of 30 and an enum Mode.Fast whose value is 1 give "Timeout=30;Mode=1;".
    ''' </summary>
    Public Shared Function PersistObjectToConnectionString(ByVal obj As Object) As String
        ' Any exception, including the one raised when obj is Nothing, is caught and its text
        ' returned as the result, so callers always receive a string.
        Try
            Dim type As Type = obj.GetType()
            Dim componentName As String = type.Name
            Dim ret As String = String.Empty

            For Each info As System.Reflection.PropertyInfo In type.GetProperties()
                Dim attrs() As Object = info.GetCustomAttributes(True)

                Dim isPassword As Boolean = False
                For i As Integer = 0 To attrs.Length - 1
                    isPassword = attrs(i).GetType().ToString().Equals("System.ComponentModel.PasswordPropertyTextAttribute")
                    If isPassword Then
                        Exit For
                    End If
                Next
                ' A password-marked property stays out of the plain connection string; SaveToXML
                ' keeps it as a sensitive element instead.
                If isPassword Then Continue For

                For Each attrObj As Object In attrs
                    Dim attr As TaskPropertyAttribute = TryCast(attrObj, TaskPropertyAttribute)

                    If attr IsNot Nothing Then
                        Dim propertyName As String
                        If (Not String.IsNullOrEmpty(attr.PersistAs)) Then
                            propertyName = attr.PersistAs
                        Else
                            propertyName = info.Name
                        End If

                        Dim propertyValue As Object = info.GetValue(obj, Nothing)
                        ' A Nothing value writes no pair, so a reader falls back to its default
                        ' for that name.
                        If propertyValue Is Nothing Then
                            Exit For
                        Else
                            If propertyValue.GetType.IsEnum Then
                                ' Enums are written as their number; Enum.Parse in ConvertValue
                                ' accepts numeric text as well as member names, so either form
                                ' reads back.
                                propertyValue = Convert.ToInt32(propertyValue).ToString
                            End If

                            ' A "%" or ";" inside a value is written as %25 or %3B, so the ";"
                            ' that ends each pair stays the only one; the readers turn them back.
                            ret &= propertyName & "=" & propertyValue.ToString.Replace("%", "%25").Replace(";", "%3B") & ";"
                        End If
                        Exit For
                    End If
                Next
            Next

            Return ret
        Catch ex As Exception
            Return "Error occurred: " & ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Returns the text between the first "parameter=" and the next ';', with %3B and %25 turned
    ''' back into ';' and '%', converted to T. For example, "Timeout=30;" with "Timeout" gives
    ''' 30. The value must end with ';', which
    ''' PersistObjectToConnectionString always writes. The match is case-sensitive.
    ''' </summary>
    Public Shared Function GetValueFromConnectionString(Of T)(ByVal connectionString As String, ByVal parameter As String, ByVal defaultValue As T) As T
        parameter &= "="
        ' Adding ';' in front of both strings means a match can start only at a pair boundary, so
        ' a search for Timeout does not hit MaxTimeout=5;. Worked example: in "A=1;Timeout=30;"
        ' the prefixed search finds ";Timeout=" at 4, start becomes 4 + 8 = 12, the next ';' is at
        ' 14, and the substring of length 2 is "30". The added character exactly cancels the
        ' search's offset.
        Dim start As Integer = (";" & connectionString).IndexOf(";" & parameter)

        If start <> -1 Then
            start += parameter.Length
            Dim [end] As Integer = connectionString.IndexOf(";", start)

            ' %3B is decoded before %25, the reverse of the encoding order, so a value holding the
            ' literal text %3B, written as %253B, reads back as %3B and not as ';'.
            Dim value As String = connectionString.Substring(start, [end] - start).Replace("%3B", ";").Replace("%25", "%")
            ' T must be a type that Convert.ChangeType can produce from a string, such as Integer,
            ' Boolean or Double.
            Return DirectCast(Convert.ChangeType(value, GetType(T)), T)
        Else
            Return defaultValue
        End If
    End Function

    ''' <summary>
    ''' Does the same search and decoding without any conversion; when defaultValue is a String,
    ''' overload resolution prefers this non-generic form over the generic one.
    ''' </summary>
    Public Shared Function GetValueFromConnectionString(ByVal connectionString As String, ByVal parameter As String, ByVal defaultValue As String) As String
        parameter &= "="
        Dim start As Integer = (";" & connectionString).IndexOf(";" & parameter)

        If start <> -1 Then
            start += parameter.Length
            Dim [end] As Integer = connectionString.IndexOf(";", start)

            Return connectionString.Substring(start, [end] - start).Replace("%3B", ";").Replace("%25", "%")
        Else
            Return defaultValue
        End If
    End Function

    ''' <summary>
    ''' Converts stored text to a property's type for LoadFromXML; types not listed here, such as
    ''' String, get the value unchanged.
    ''' </summary>
    Public Shared Function ConvertValue(ByVal type As Type, ByVal value As Object) As Object
        If type Is GetType(Int16) Then
            Return Convert.ToInt16(value)
        ElseIf type Is GetType(Int32) Then
            Return Convert.ToInt32(value)
        ElseIf type Is GetType(Int64) Then
            Return Convert.ToInt64(value)
        ElseIf type Is GetType(Single) Then
            Return Convert.ToSingle(value)
        ElseIf type Is GetType(Double) Then
            Return Convert.ToDouble(value)
        ElseIf type Is GetType(Boolean) Then
            ' Boolean text is parsed without regard to case, so the True and False written by
            ' ToString read back.
            Return Convert.ToBoolean(value)
        ElseIf type Is GetType(Byte) Then
            Return Convert.ToByte(value)
        ElseIf type Is GetType(Guid) Then
            Return New Guid(value.ToString())
        ElseIf type.IsEnum Then
            ' Enum.Parse accepts the member name that ToString writes in SaveToXML as well as a
            ' plain number, and it throws on text that is neither.
            Return [Enum].Parse(type, value.ToString())
        ElseIf type Is GetType(DateTime) Then
            ' Convert.ToDateTime parses with the current culture, the same culture
            ' DateTime.ToString uses when SaveToXML writes the value.
            Return Convert.ToDateTime(value)
        Else
            Return value
        End If

    End Function

End Class
