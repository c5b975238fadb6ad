' Holds the per-column settings edited in the email source's grid: output flag, name, data type,
' row dispositions for truncation and errors, and an optional filter. Assigning a filter checks
' its text against the current data type and updates a display label to show whether a filter is
' present. A filter loaded from XML goes through the same assignment. Validation reads DataType,
' so set the data type before the filter.
Imports ZENMEFEN.TaskFactory.EmailSource.UI
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace EmailSource.UI
    ''' -----------------------------------------------------------------------------
    ''' Project	 : ZENMEFEN.TaskFactory.EmailSource.UI
    ''' Class	 : OutputColumn
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Represents one output column, fields as they show up in the DTS grid
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Friend Class OutputColumn

        Private mUseInOutput As Boolean
        Private mColumnName As String
        Private mFilter As EmailColumnFilter
        ''' <summary>
        ''' Display label for the grid. It starts as "Not Set" and every Filter assignment rewrites
        ''' it.
        ''' </summary>
        Private mFilterSet As String = "Not Set"
        Private mOnTruncation As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition
        Private mOnError As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition
        ''' <summary>
        ''' Defaults to DT_TEXT, under which any filter text passes validation.
        ''' </summary>
        Private mDataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT

#Region " Propertites "
        Public Property DataType() As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType
            Get
                Return mDataType
            End Get
            Set(ByVal value As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType)
                mDataType = value
            End Set
        End Property
        Public Property UseInOutput() As Boolean
            Get
                Return mUseInOutput
            End Get
            Set(ByVal value As Boolean)
                mUseInOutput = value
            End Set
        End Property
        Public Property ColumnName() As String
            Get
                Return mColumnName
            End Get
            Set(ByVal value As String)
                mColumnName = value
            End Set
        End Property
        Public Property Filter() As EmailColumnFilter
            Get
                Return mFilter
            End Get
            Set(ByVal value As EmailColumnFilter)
                ' Assigning Nothing skips validation, clears the filter and resets the label to
                ' "Not Set".
                If value IsNot Nothing Then
                    ' Validation runs before the field is stored, so a rejected value throws
                    ' ArgumentException and leaves the previous filter and label as they were.
                    ValidateFilterValue(value.FilterText)
                End If
                mFilter = value
                If mFilter IsNot Nothing Then
                    mFilterSet = "Filter Set"
                Else
                    mFilterSet = "Not Set"
                End If
            End Set
        End Property
        Public Property FilterSet() As String
            Get
                Return mFilterSet
            End Get
            Set(ByVal value As String)
                ' Writing the label directly does not touch the filter, and the next Filter
                ' assignment overwrites it.
                mFilterSet = value
            End Set
        End Property
        Public Property OnTruncation() As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition
            Get
                Return mOnTruncation
            End Get
            Set(ByVal value As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition)
                mOnTruncation = value
            End Set
        End Property
        Public Property OnError() As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition
            Get
                Return mOnError
            End Get
            Set(ByVal value As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition)
                mOnError = value
            End Set
        End Property
        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Validate the filter value against the data type
        ''' </summary>
        ''' <param name="value">value to check</param>
        ''' -----------------------------------------------------------------------------
        Private Sub ValidateFilterValue(ByVal value As String)
            ' Text containing "@@" skips every type check and is accepted as it is.
            If value.Contains("@@") = False Then
                If DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE Then
                    Dim dte As DateTime
                    ' Parsing follows the current culture's date rules, so the same text can pass
                    ' on one machine and fail on another.
                    If DateTime.TryParse(value, dte) = False Then
                        Throw New System.ArgumentException("Invalid date used for the filter")
                    End If
                ElseIf DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4 AndAlso Integer.TryParse(value, 0) = False Then
                    Throw New System.ArgumentException("Invalid number used for filter")
                End If
            End If
        End Sub
        Public Sub SetFilterFromXML(ByVal value As String)
            ' Null or empty XML leaves the current filter unchanged rather than clearing it.
            If value IsNot Nothing AndAlso value.Length > 0 Then
                Dim ec As New EmailColumnFilter
                ec.LoadColumnFilterFromXML(value)
                ' Assigning through the property instead of the field validates the loaded text
                ' against DataType and sets the label to "Filter Set".
                Me.Filter = ec
            End If
        End Sub
#End Region

    End Class
End Namespace
