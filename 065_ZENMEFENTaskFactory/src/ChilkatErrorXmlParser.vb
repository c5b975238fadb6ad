' Loads an XML error report string, runs an XPath query over it and joins the text of every
' matching node, each followed by a newline.
Imports System.Xml

Public Class ChilkatErrorXmlParser
    Public Shared Function GetErrorString(xmlPath As String, lastErrorXML As String) As String
        Dim lastErrorXMLDoc As New XmlDocument()
        lastErrorXMLDoc.LoadXml(lastErrorXML)

        Dim nodelist As XmlNodeList = lastErrorXMLDoc.SelectNodes(xmlPath)
        Dim errorMessage As String = String.Empty
        If (nodelist IsNot Nothing) Then

            For Each node As XmlNode In nodelist
                errorMessage &= node.InnerText & Environment.NewLine
            Next node
        End If

        ' No match gives an empty string.
        Return errorMessage
    End Function
End Class
