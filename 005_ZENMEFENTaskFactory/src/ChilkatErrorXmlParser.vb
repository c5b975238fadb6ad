Imports System.Xml

Public Class ChilkatErrorXmlParser

    ''' <summary>
    ''' Sample Xpath: /ChilkatErrorXml/Messages/ProgressInfo/text
    ''' The text of each matching node is appended to the result, one line per node.
    ''' </summary>
    ''' <param name="xmlPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetErrorString(ByVal xmlPath As String, ByVal lastErrorXML As String) As String

        ' LoadXml throws XmlException on empty or malformed text, and nothing here catches it, so
        ' the caller gets the exception.
        Dim doc As XmlDocument = New XmlDocument
        doc.LoadXml(lastErrorXML)
        Dim nodes As XmlNodeList = doc.SelectNodes(xmlPath)
        Dim result As String = String.Empty

        If nodes IsNot Nothing Then
            For Each node As XmlNode In nodes
                ' Every match ends with Environment.NewLine, so two matches "a" and "b" give "a",
                ' newline, "b", newline. No match gives an empty string.
                result += String.Concat(node.InnerText, Environment.NewLine)
            Next
        End If

        Return result
    End Function

End Class
