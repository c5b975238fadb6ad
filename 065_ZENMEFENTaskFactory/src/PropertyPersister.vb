Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Pipeline
Imports System.Xml
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Services.Description
Imports System.Runtime.Remoting.Metadata.W3cXsd2001
''' <summary>
''' Util class for saving and loading the properties of a component / subcomponent / task object to / from XML
''' </summary>
Public Class PropertyPersister
    ''' <summary>
    ''' Only shared members are offered, so instances cannot be created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Loads the property values based on the XML in the specified node
    ''' </summary>
    ''' <param name="obj">The task instance to load the property value for</param>
    ''' <param name="node">The node to load the property values from</param>
    ''' <remarks>The node passed in is generally a node inside of a DTS package</remarks>
    Public Shared Sub LoadFromXML(ByVal obj As Object, ByVal node As XmlNode, ByVal componentEvents As IDTSInfoEvents)

        If obj Is Nothing Then Throw New ArgumentNullException("obj", "obj cannot be null")
        If node Is Nothing Then Throw New ArgumentNullException("node", "node cannot be null")

        Dim type As Type = obj.GetType()
        Dim typeName As String = type.Name

        'Enumerate all Properties in the task looking for our custom PropertyAttribute
        For Each propertyInfo As System.Reflection.PropertyInfo In type.GetProperties
            Dim propertyAttributes() As Object = propertyInfo.GetCustomAttributes(True)
            Dim attrPass As Boolean = False
            For i As Integer = 0 To propertyAttributes.Length - 1
                ' The full type name is compared as text, and the loop stops at the first match.
                ' attrPass is therefore True if any attribute on the property is
                ' PasswordPropertyTextAttribute.
                attrPass = propertyAttributes(i).GetType().ToString().Equals("System.ComponentModel.PasswordPropertyTextAttribute")
                If attrPass Then
                    Exit For
                End If

            Next i
            ' Only the first TaskPropertyAttribute on a property is used.
            For Each item As Object In propertyAttributes
                Dim metaAttribute As TaskPropertyAttribute = TryCast(item, TaskPropertyAttribute)
                If metaAttribute IsNot Nothing Then
                    'Get the name for the property
                    Dim propertyName As String
                    ' PersistAs replaces the property name in the XML, so saving and loading must
                    ' use the same attribute setting.
                    If Not String.IsNullOrEmpty(metaAttribute.PersistAs) Then
                        propertyName = metaAttribute.PersistAs
                    Else
                        propertyName = propertyInfo.Name
                    End If

                    'Find the value for the XmlAttribute based on the name of the property
                    Dim value As Object = Nothing

                    If attrPass Then
                        ' A sensitive element is looked up first without a namespace, then with
                        ' the "pw" prefix bound to the package namespace URI.
                        Dim element As XmlNode = node.SelectSingleNode(propertyName)
                        If element Is Nothing Then
                            Dim nsmgr As New XmlNamespaceManager(node.OwnerDocument.NameTable)
                            nsmgr.AddNamespace("pw", "www.microsoft.com/SqlServer/Dts")
                            element = node.SelectSingleNode(String.Format("pw:{0}", propertyName), nsmgr)
                        End If

                        If element IsNot Nothing Then
                            value = ConvertValue(propertyInfo.PropertyType, element.InnerText)
                        End If
                    Else
                        Dim attribute As XmlAttribute = node.Attributes(propertyName)
                        If attribute IsNot Nothing AndAlso attribute.Value IsNot Nothing Then
                            value = ConvertValue(propertyInfo.PropertyType, attribute.Value)
                        End If
                    End If

                    ' This runs only when an attribute or element was found. A missing entry keeps
                    ' the property's current value.
                    If value IsNot Nothing Then
                        propertyInfo.SetValue(obj, value, Nothing)
                    End If

                    'We have found our property attribute and would not expect to find another
                    'since we only allow one attribute per property
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Saves the property values to XML based on their PropertyAttribute
    ''' </summary>
    ''' <param name="obj">The task to save</param>
    ''' <param name="doc">The XmlDocument / DTS Package to be saved to</param>
    ''' <returns>An XmlElement representing the current state of the task</returns>
    ''' <remarks>The node can be extended by creating new XmlElements using the supplied doc param
    ''' and using AppendChild to tie the returned element and the newly created element together</remarks>
    Public Shared Function SaveToXML(ByVal obj As Object, ByVal doc As XmlDocument) As XmlElement

        If obj Is Nothing Then Throw New ArgumentNullException("obj", "obj cannot be null")
        If doc Is Nothing Then Throw New ArgumentNullException("doc", "doc cannot be null")

        Dim type As Type = obj.GetType()
        Dim typeName As String = type.Name

        'Create the root element
        Dim rootNode As XmlElement = doc.CreateElement(String.Empty, typeName, String.Empty)
        Dim value As Object

        'Enumerate all Properties in the task looking for our custom PropertyAttribute
        For Each propertyInfo As System.Reflection.PropertyInfo In type.GetProperties
            Dim tect = propertyInfo.GetType
            Dim propertyAttributes() As Object = propertyInfo.GetCustomAttributes(True)
            Dim attrPass As Boolean = False
            For i As Integer = 0 To propertyAttributes.Length - 1
                attrPass = propertyAttributes(i).GetType().ToString().Equals("System.ComponentModel.PasswordPropertyTextAttribute")
                If attrPass = True Then
                    Exit For
                End If
            Next i
            For Each item As Object In propertyAttributes
                Dim metaAttribute As TaskPropertyAttribute = TryCast(item, TaskPropertyAttribute)
                If metaAttribute IsNot Nothing Then
                    'Get the name for the property
                    Dim propertyName As String
                    If Not String.IsNullOrEmpty(metaAttribute.PersistAs) Then
                        propertyName = metaAttribute.PersistAs
                    Else
                        propertyName = propertyInfo.Name
                    End If

                    value = propertyInfo.GetValue(obj, Nothing)

                    Dim stringed As String
                    If value IsNot Nothing Then
                        ' ToString formats with the current culture. The Convert calls in
                        ' ConvertValue parse with it too, so numbers and dates read back the same
                        ' way only under the same culture.
                        stringed = value.ToString
                    Else
                        ' A Nothing value is saved as an empty string. On load, numeric, Guid and
                        ' enum conversions of "" throw.
                        stringed = String.Empty
                    End If

                    'We strongly-encourage people to persist as attributes
                    If Not attrPass Then
                        Dim attribute As XmlAttribute = doc.CreateAttribute(String.Empty, propertyName, String.Empty)
                        attribute.Value = stringed
                        rootNode.Attributes.Append(attribute)
                    Else
                        ' Password-type properties become child elements instead of attributes.
                        ' LoadFromXML looks for them by the same name.
                        rootNode.AppendChild(SharedMethods.CreateSensitiveElement(doc, propertyName, stringed))
                    End If

                    'We have found our property attribute and would not expect to find another
                    'since we only allow one attribute per property
                    Exit For
                End If
            Next
        Next
        ' rootNode is appended to the document itself. XmlDocument allows only one document
        ' element, so doc must not have a root yet.
        Dim xmlstuff As XmlNode = doc.AppendChild(rootNode)

        'Return the node representing our component
        Return rootNode
    End Function

    ''' <summary>
    ''' Converts the property values to metadata in the form of Param1=Value;Param2=Value;
    ''' </summary>
    ''' <param name="obj">The component to save</param>
    ''' <returns>A string containing all of the metadata</returns>
    Public Shared Function PersistObjectToConnectionString(ByVal obj As Object) As String
        Try
            Dim type As System.Type = obj.GetType
            Dim typeName As String = type.Name
            Dim ConnectionString As String = String.Empty
            Dim value As Object
            For Each propertyInfo As System.Reflection.PropertyInfo In type.GetProperties
                Dim attributes() As Object = propertyInfo.GetCustomAttributes(True)
                Dim attrPass As Boolean = False
                For i As Integer = 0 To attributes.Length - 1
                    If attributes(i).GetType().ToString().Equals("System.ComponentModel.PasswordPropertyTextAttribute") Then
                        attrPass = True
                        Exit For
                    End If
                Next i
                ' A password-marked property stays out of the plain connection string; SaveToXML
                ' keeps it as a sensitive element instead.
                If attrPass Then Continue For
                For Each item As Object In attributes
                    Dim metaAttribute As TaskPropertyAttribute = TryCast(item, TaskPropertyAttribute)
                    If metaAttribute IsNot Nothing Then
                        'Get the name for the property
                        Dim propertyName As String
                        If Not String.IsNullOrEmpty(metaAttribute.PersistAs) Then
                            propertyName = metaAttribute.PersistAs
                        Else
                            propertyName = propertyInfo.Name
                        End If

                        value = propertyInfo.GetValue(obj, Nothing)
                        ' A property whose value is Nothing is left out of the string completely.
                        ' Readers then get their default value.
                        If value Is Nothing Then
                            Exit For
                        Else
                            ' Enums are written as their integer value, for example "Mode=2;".
                            ' Enum.Parse in ConvertValue accepts that numeric form.
                            If value.GetType.IsEnum Then
                                value = Convert.ToInt32(value).ToString
                            End If

                        End If
                        ' A "%" or ";" inside a value is written as %25 or %3B, so the ";" that
                        ' ends each pair stays the only one; the readers turn them back.
                        ConnectionString &= propertyName & "=" & value.ToString.Replace("%", "%25").Replace(";", "%3B") & ";"

                        Exit For
                    End If
                Next
            Next
            Return ConnectionString
        Catch ex As Exception
            ' Failures, including a Nothing obj, are returned as text starting "Error occurred:"
            ' instead of being thrown.
            Return "Error occurred: " & ex.ToString
        End Try

    End Function

    Public Shared Function GetValueFromConnectionString(Of T)(ByVal connectionString As String, ByVal parameter As String,
                                                     ByVal defaultValue As T) As T
        parameter &= "="
        ' This uses the first "name=" that starts the string or follows a ';'.
        ' Values are read only up to the next ';'.
        Dim idx As Integer = connectionString.IndexOf(parameter)
        While idx > 0 AndAlso connectionString(idx - 1) <> ";"c
            idx = connectionString.IndexOf(parameter, idx + 1)
        End While
        If idx <> -1 Then
            idx += parameter.Length
            ' Every pair must end in ';', as PersistObjectToConnectionString writes them. Without
            ' it endIdx is -1 and Substring throws. Example: "Port=80;" for "Port" gives idx 5,
            ' endIdx 7, value "80".
            Dim endIdx As Integer = connectionString.IndexOf(";", idx)
            Return CType(Convert.ChangeType(connectionString.Substring(idx, endIdx - idx).Replace("%3B", ";").Replace("%25", "%"), GetType(T)), T)
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' For String results this overload returns the text unconverted.
    ''' </summary>
    Public Shared Function GetValueFromConnectionString(ByVal connectionString As String, ByVal parameter As String,
                                                        ByVal defaultValue As String) As String
        parameter &= "="
        Dim idx As Integer = connectionString.IndexOf(parameter)
        While idx > 0 AndAlso connectionString(idx - 1) <> ";"c
            idx = connectionString.IndexOf(parameter, idx + 1)
        End While
        If idx <> -1 Then
            idx += parameter.Length
            Dim endIdx As Integer = connectionString.IndexOf(";", idx)
            Return connectionString.Substring(idx, endIdx - idx).Replace("%3B", ";").Replace("%25", "%")
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' Types not listed here, such as String, are returned unchanged. A Guid needs a well-formed
    ''' string, and an enum needs a defined name or a number.
    ''' </summary>
    Public Shared Function ConvertValue(ByVal type As Type, ByVal value As Object) As Object
        If type Is GetType(Short) Then
            Return Convert.ToInt16(value)
        ElseIf type Is GetType(Integer) Then
            Return Convert.ToInt32(value)
        ElseIf type Is GetType(Long) Then
            Return Convert.ToInt64(value)
        ElseIf type Is GetType(Single) Then
            Return Convert.ToSingle(value)
        ElseIf type Is GetType(Double) Then
            Return Convert.ToDouble(value)
        ElseIf type Is GetType(Boolean) Then
            Return Convert.ToBoolean(value)
        ElseIf type Is GetType(Byte) Then
            Return Convert.ToByte(value)
        ElseIf type Is GetType(Guid) Then
            Return New Guid(value.ToString)
        ElseIf type.IsEnum Then
            Return System.Enum.Parse(type, value.ToString)
        ElseIf type Is GetType(DateTime) Then
            Return Convert.ToDateTime(value)
        Else
            Return value
        End If
    End Function

End Class
