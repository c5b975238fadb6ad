' Holds one filter rule, a FilterType name plus FilterText, which round-trips through a small XML
' form and tests a string value. LoadColumnFilterFromXML and ConvertToXML use the same
' /Filter/FilterType and /Filter/FilterText elements. ValidateFilterValue chooses a comparison by
' FilterType, ignoring case for text. For the four text types, a FilterText containing the
' optional delimiter goes to SplitAndCheckFilters, which passes when any part matches. Ordering
' types compare as integers first, then as dates.
Imports System.Xml

Public Class EmailColumnFilter
	''' <summary>
	''' ValidateFilterValue recognises Contains, Starts With, Ends With, Equals, After, Greater
	''' Than, Before and Less Than, and returns False for any other name.
	''' </summary>
	Public FilterType As String
	Public FilterText As String

		Public Sub New()
		End Sub

		''' <summary>
		''' A field whose element is missing keeps its current value, and malformed XML makes
		''' LoadXml throw.
		''' </summary>
		Public Sub LoadColumnFilterFromXML(xml As String)
			Dim filterXML As XmlDocument = New XmlDocument()

			filterXML.LoadXml(xml)

			Dim filterTypeNode As XmlNode = filterXML.SelectSingleNode("/Filter/FilterType")
			If (filterTypeNode IsNot Nothing) Then
				FilterType = filterTypeNode.InnerText
			End If

			Dim filterTextNode As XmlNode = filterXML.SelectSingleNode("/Filter/FilterText")
			If (filterTextNode IsNot Nothing) Then
				FilterText = filterTextNode.InnerText
			End If
		End Sub

	Public Function ConvertToXML() As String
		' FilterText sits in a CDATA section so characters such as < or & survive and are read
		' back through InnerText.
		Return String.Format("<Filter><FilterType>{0}</FilterType><FilterText><![CDATA[{1}]]></FilterText></Filter>", FilterType, FilterText)
	End Function

    Public Function ValidateFilterValue(value As String, Optional filterDelimeter As String = "") As Boolean
        Select Case FilterType
            Case "Contains"
                ' The split happens only when the delimiter appears in FilterText; otherwise the
                ' whole text is a single pattern.
                If Not String.IsNullOrEmpty(filterDelimeter) Then
                    If FilterText.ToLower().Contains(filterDelimeter) Then
                        Return SplitAndCheckFilters(value, filterDelimeter)
                    End If
                End If
                Return value.ToLower().Contains(FilterText.ToLower())
            Case "Starts With"
                If Not String.IsNullOrEmpty(filterDelimeter) Then
                    If FilterText.ToLower().Contains(filterDelimeter) Then
                        Return SplitAndCheckFilters(value, filterDelimeter)
                    End If
                End If
                Return value.ToLower().StartsWith(FilterText.ToLower())
            Case "Ends With"
                If Not String.IsNullOrEmpty(filterDelimeter) Then
                    If FilterText.ToLower().Contains(filterDelimeter) Then
                        Return SplitAndCheckFilters(value, filterDelimeter)
                    End If
                End If
                Return value.ToLower().EndsWith(FilterText.ToLower())
            Case "Equals"
                Dim intValue As Integer
                ' A FilterText holding the delimiter is split into its parts first. Otherwise an
                ' integer value is compared numerically, so "007" equals "7", and FilterText must
                ' then parse as an integer or Convert.ToInt32 throws.
                If Not String.IsNullOrEmpty(filterDelimeter) Then
                    If FilterText.ToLower().Contains(filterDelimeter) Then
                        Return SplitAndCheckFilters(value, filterDelimeter)
                    End If
                End If
                If Integer.TryParse(value, intValue) Then
                    Return intValue = Convert.ToInt32(FilterText)
                Else
                    Return (value.ToLower() = FilterText.ToLower())
                End If
            Case "After", "Greater Than"
                Dim intValue As Integer
                Dim dateValue As DateTime

                ' Integer parsing is tried before dates, so 2020 compares as a number and
                ' FilterText must then parse as an integer; value 15 against FilterText 10 gives
                ' True.
                If Integer.TryParse(value, intValue) Then
                    Return intValue > Convert.ToInt32(FilterText)
                ElseIf DateTime.TryParse(value, dateValue) Then
                    Return (dateValue > Convert.ToDateTime(FilterText))
                Else
                    Return False
                End If
            Case "Before", "Less Than"
                Dim intValue As Integer
                Dim dateValue As DateTime

                If Integer.TryParse(value, intValue) Then
                    Return intValue < Convert.ToInt32(FilterText)
                ElseIf DateTime.TryParse(value, dateValue) Then
                    Return (dateValue < Convert.ToDateTime(FilterText))
                Else
                    Return False
                End If
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Example: Contains, FilterText foo;bar, delimiter ; and value Barn split into foo and bar,
    ''' and barn contains bar, so the result is True.
    ''' </summary>
    Private Function SplitAndCheckFilters(value As String, filterDelimeter As String) As Boolean
        ' Convert.ToChar needs a delimiter of exactly one character, and parts are not trimmed, so
        ' a space after the delimiter stays in the pattern.
        Dim filters As String() = FilterText.Split(Convert.ToChar(filterDelimeter))

        Dim findResult As Boolean = False

        ' Every part is checked with no early exit, and one match is enough.
        For Each filter As String In filters
            Select Case FilterType
                Case "Contains"
                    If value.ToLower().Contains(filter.ToLower()) Then findResult = True
                Case "Starts With"
                    If value.ToLower().StartsWith(filter.ToLower()) Then findResult = True
                Case "Ends With"
                    If value.ToLower().EndsWith(filter.ToLower()) Then findResult = True
                Case "Equals"
                    If value.ToLower() = filter.ToLower() Then findResult = True
            End Select
        Next

        Return findResult
    End Function
End Class
