' Holds one filter, a comparison keyword in FilterType and the text to compare against in
' FilterText, and tests string values against it. The pair round-trips through a small XML
' document: ConvertToXML writes /Filter/FilterType and /Filter/FilterText, and
' LoadColumnFilterFromXML reads them back. ValidateFilterValue chooses the comparison from
' FilterType. For the four text comparisons, it hands off to ValidateFilterValueDelimited when
' FilterText contains the given delimiter.
Imports System.Xml

Public Class EmailColumnFilter
    ''' <summary>
    ''' Both fields start as Nothing, so FilterText must be set before ValidateFilterValue reaches a
    ''' comparison, because ToLower or a conversion is called on it.
    ''' </summary>
    Public FilterType As String
    Public FilterText As String

    ''' <summary>
    ''' A missing element leaves the matching field unchanged instead of clearing it, and malformed
    ''' XML makes LoadXml throw.
    ''' </summary>
    Public Sub LoadColumnFilterFromXML(ByVal xml As String)
        Dim doc As XmlDocument = New XmlDocument
        doc.LoadXml(xml)

        Dim filterTypeNode As XmlNode = doc.SelectSingleNode("/Filter/FilterType")
        If Not filterTypeNode Is Nothing Then Me.FilterType = filterTypeNode.InnerText

        Dim filterTextNode As XmlNode = doc.SelectSingleNode("/Filter/FilterText")
        If Not filterTextNode Is Nothing Then Me.FilterText = filterTextNode.InnerText
    End Sub

    ''' <summary>
    ''' FilterText goes inside CDATA so characters such as &lt; or &amp; need no escaping there,
    ''' while FilterType is inserted as is.
    ''' </summary>
    Public Function ConvertToXML() As String
        Return String.Format("<Filter><FilterType>{0}</FilterType><FilterText><![CDATA[{1}]]></FilterText></Filter>",
                             FilterType, FilterText)
    End Function

    ''' <summary>
    ''' Splits FilterText on the delimiter, which must be exactly one character for Convert.ToChar,
    ''' and returns True when any piece matches under the current FilterType. The pieces are not
    ''' trimmed. For example, Contains with FilterText abc;xyz and delimiter ; checks abc and then
    ''' xyz, so the value XYZ-1 gives True.
    ''' </summary>
    Private Function ValidateFilterValueDelimited(value As String, filterDelimeter As String) As Boolean
        Dim textValues() As String = Me.FilterText.Split((Convert.ToChar(filterDelimeter)))
        Dim result As Boolean = False
        For Each filterValue As String In textValues
            Select Case Me.FilterType
                Case "Contains"
                    If value.ToLower.Contains(filterValue.ToLower) Then result = True
                Case "Starts With"
                    If value.ToLower.StartsWith(filterValue.ToLower) Then result = True
                Case "Ends With"
                    If value.ToLower.EndsWith(filterValue.ToLower) Then result = True
                Case "Equals"
                    If value.ToLower = filterValue.ToLower Then result = True
            End Select
        Next
        Return result
    End Function

    ''' <summary>
    ''' Every text comparison lowercases both sides, so matching ignores case. The delimiter only
    ''' matters for Contains, Starts With, Ends With and Equals.
    ''' </summary>
    Public Function ValidateFilterValue(ByVal value As String, Optional filterDelimeter As String = "") As Boolean
        Select Case Me.FilterType
            Case "Contains"
                If Not String.IsNullOrEmpty(filterDelimeter) AndAlso (FilterText.ToLower.Contains(filterDelimeter)) Then
                    Return ValidateFilterValueDelimited(value, filterDelimeter)
                Else
                    Return value.ToLower.Contains(Me.FilterText.ToLower)
                End If
            Case "Starts With"
                If Not String.IsNullOrEmpty(filterDelimeter) AndAlso (FilterText.ToLower.Contains(filterDelimeter)) Then
                    Return ValidateFilterValueDelimited(value, filterDelimeter)
                Else
                    Return value.ToLower.StartsWith(Me.FilterText.ToLower)
                End If
            Case "Ends With"
                If Not String.IsNullOrEmpty(filterDelimeter) AndAlso (FilterText.ToLower.Contains(filterDelimeter)) Then
                    Return ValidateFilterValueDelimited(value, filterDelimeter)
                Else
                    Return value.ToLower.EndsWith(Me.FilterText.ToLower)
                End If
            Case "Equals"
                Dim valueInt As Integer
                ' When FilterText holds no delimiter and value parses as an integer, FilterText must
                ' be an integer too, or Convert.ToInt32 throws. So "12" against "12" is True, and
                ' "12" against "twelve" throws.
                If Not String.IsNullOrEmpty(filterDelimeter) AndAlso (FilterText.ToLower.Contains(filterDelimeter)) Then

                    Return ValidateFilterValueDelimited(value, filterDelimeter)
                ElseIf Int32.TryParse(value, valueInt) Then
                    Return valueInt = Convert.ToInt32(FilterText)

                Else
                    Return value.ToLower = Me.FilterText.ToLower
                End If
            ' Tries an integer first, then a date parsed with the current culture. A value that
            ' parses as an integer needs an integer FilterText, or Convert.ToInt32 throws. With
            ' value 15 and FilterText 10 the result is True.
            Case "After", "Greater Than"
                Dim valueInt As Integer
                If Int32.TryParse(value, valueInt) Then Return valueInt > Convert.ToInt32(Me.FilterText)
                Dim valueDate As DateTime
                If DateTime.TryParse(value, valueDate) Then
                    Return DateTime.Compare(valueDate, Convert.ToDateTime(Me.FilterText)) > 0
                End If
            ' Mirrors the case above with a strict less-than, so equal values give False.
            Case "Before", "Less Than"
                Dim valueInt As Integer
                If Int32.TryParse(value, valueInt) Then Return valueInt < Convert.ToInt32(Me.FilterText)
                Dim valueDate As DateTime
                If DateTime.TryParse(value, valueDate) Then
                    Return DateTime.Compare(valueDate, Convert.ToDateTime(Me.FilterText)) < 0
                End If
            Case Else
                Return False
        End Select
        ' Reached only when After, Greater Than, Before or Less Than gets a value that parses as
        ' neither an integer nor a date.
        Return False
    End Function

End Class
