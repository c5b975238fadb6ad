' Holds one output column's settings: its data type, whether it is emitted, its name, how
' truncation and errors are handled, and an optional filter. Every filter assignment goes through
' the Filter setter, including those from SetFilterFromXML, which checks the filter text against
' DataType. DataType should therefore be set before a filter is assigned.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace EmailSource.UI

    Class OutputColumn

        ''' <summary>
        ''' With the default DT_TEXT, no filter text is checked.
        ''' </summary>
        Public Property DataType As DataType = DataType.DT_TEXT

        Public Property UseInOutput As Boolean
        Public Property ColumnName As String

        Private mFilter As EmailColumnFilter
        Public Property Filter As EmailColumnFilter
            Set(value As EmailColumnFilter)
                If Not value Is Nothing Then
                    ' Validation runs before storing, so a rejected filter throws and leaves the
                    ' previous filter and FilterSet unchanged.
                    ValidateFilterValue(value.FilterText)
                End If
                mFilter = value
                If Not mFilter Is Nothing Then
                    mFilterSet = "Filter Set"
                Else
                    mFilterSet = "Not Set"
                End If
            End Set
            Get
                Return mFilter
            End Get
        End Property

        Private mFilterSet As String = "Not Set"
        ''' <summary>
        ''' Writing this directly can make the text disagree with whether Filter is set.
        ''' </summary>
        Public Property FilterSet As String
            Set(value As String)
                mFilterSet = value
            End Set
            Get
                Return mFilterSet
            End Get
        End Property

        Public Property OnTruncation As DTSRowDisposition
        Public Property OnError As DTSRowDisposition

        Private Sub ValidateFilterValue(value As String)
            ' Text containing "@@" skips all type checks.
            If Not value.Contains("@@") Then
                If DataType = DataType.DT_DATE Then
                    Dim dt As New Date
                    If Not Date.TryParse(value, dt) Then
                        Throw New ArgumentException("Invalid date used for the filter")
                    End If
                ElseIf DataType = DataType.DT_I4 Then
                    Dim i As Integer
                    ' For DT_I4, "12" passes but "12.5" throws.
                    If Not Integer.TryParse(value, i) Then
                        Throw New ArgumentException("Invalid number used for filter")
                    End If
                End If
            End If
        End Sub

        Public Sub SetFilterFromXML(value As String)
            If Not value Is Nothing Then
                ' Nothing or an empty string leaves the current filter in place rather than
                ' clearing it.
                If value.Length > 0 Then
                    Dim f As New EmailColumnFilter
                    f.LoadColumnFilterFromXML(value)
                    Filter = f
                End If
            End If
        End Sub

    End Class

End Namespace
