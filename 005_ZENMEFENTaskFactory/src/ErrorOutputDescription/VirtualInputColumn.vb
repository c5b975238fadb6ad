' Describes one upstream column as an SSIS component's input sees it, along with the output column
' it may feed, holding the column's ids, names, data type and buffer positions. An instance can be
' rebuilt from the colon-separated text that ToString writes, built from a virtual column plus the
' output it maps to, or built from a virtual column alone, and AttachOutput can link an output
' column later. The input lineage ID is fixed at construction. ReInitializeInput and
' ReInitializeDataType match on it before they refresh anything. Buffer indexes start at -1 and
' are set separately once the buffer layout is known.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Namespace ErrorOutputDescription

    Public Class VirtualInputColumn
        'Input reference
        Private _inputColumnId As Integer
        ''' <summary>
        ''' ReadOnly because it is the identity key: the ReInitialize methods compare against it,
        ''' and nothing may change it after construction.
        ''' </summary>
        Private ReadOnly _inputColumnLineageId As Integer
        Private _inputColumnName As String
        Private _inputColumnUpstreamComponentName As String
        Private _inputId As Integer
        Private _inputName As String

        'Output Reference
        Private _outputColumnIsUsed As Boolean
        ''' <summary>
        ''' The three output fields hold -1 whenever no output column is linked, and in that case
        ''' the name falls back to the virtual column's name.
        ''' </summary>
        Private _outputColumnId As Integer
        Private _outputColumnLineageId As Integer
        Private _outputColumnName As String

        'Data type and size
        Private _dataType As Integer
        Private _length As Integer
        Private _precision As Integer
        Private _scale As Integer
        Private _codePage As Integer

        'Buffer reference
        Private _inputBufferIndex As Integer
        ''' <summary>
        ''' Both buffer indexes stay -1 until a caller sets them. Code reading a buffer must not use
        ''' -1 as a column position.
        ''' </summary>
        Private _outputBufferIndex As Integer

        ''' <summary>
        ''' Parses the text ToString produces and expects 15 colon-separated parts in the same
        ''' order. No name may contain ':', or the later parts shift. Too few parts raise
        ''' IndexOutOfRangeException, and a non-numeric id raises FormatException.
        ''' </summary>
        Public Sub New(ByVal sCustomProperty As String)
            Dim parts As String() = sCustomProperty.Split(":"c)
            ' Strips the '#' marker that ToString writes before ids, so "#12" parses as 12. A part
            ' without the marker parses unchanged.
            _inputColumnId = Integer.Parse(parts(0).Replace("#", ""))
            _inputColumnLineageId = Integer.Parse(parts(1).Replace("#", ""))
            _inputColumnName = parts(2)
            _inputColumnUpstreamComponentName = parts(3)
            _inputId = Integer.Parse(parts(4).Replace("#", ""))
            _inputName = parts(5)

            ' Boolean.Parse accepts the "True"/"False" text that Boolean.ToString writes.
            _outputColumnIsUsed = Boolean.Parse(parts(6))
            _outputColumnId = Integer.Parse(parts(7).Replace("#", ""))
            _outputColumnLineageId = Integer.Parse(parts(8).Replace("#", ""))
            _outputColumnName = parts(9)

            ' Data type and size parts are written without '#', so they are parsed directly.
            _dataType = Integer.Parse(parts(10))
            _length = Integer.Parse(parts(11))
            _precision = Integer.Parse(parts(12))
            _scale = Integer.Parse(parts(13))
            _codePage = Integer.Parse(parts(14))

            _inputBufferIndex = -1
            _outputBufferIndex = -1
        End Sub

        ''' <summary>
        ''' Builds the description for a column that is selected as an input column and may be
        ''' mapped to an output column through that input column's "Output Lineage ID" custom
        ''' property.
        ''' </summary>
        Public Sub New(ByVal input As IDTSInput100, ByVal vCol As IDTSVirtualInputColumn100, ByVal output As IDTSOutput100)
            _inputColumnId = vCol.ID
            _inputColumnLineageId = vCol.LineageID

            Dim inCol As IDTSInputColumn100 = Nothing
            ' A failed lookup leaves inCol as Nothing, so a column that is not selected on the
            ' input is treated as unmapped rather than raising an error.
            Try
                inCol = input.InputColumnCollection.GetInputColumnByLineageID(vCol.LineageID)
            Catch
            End Try
            If inCol IsNot Nothing Then
                _inputColumnName = inCol.Name
                ' The property defaults to -1 when absent. Its value may carry a '#' prefix, so
                ' "#57" becomes 57, and -1 means no output mapping.
                _outputColumnLineageId = Convert.ToInt32([Shared].SharedMethods.GetCustomPropertyValueInCollection(inCol.CustomPropertyCollection, "Output Lineage ID", -1).ToString().Replace("#", ""))

                If _outputColumnLineageId <> -1 Then
                    Dim outCol As IDTSOutputColumn100 = Nothing
                    ' When no output column has the stored lineage ID, the Catch resets the column
                    ' to the unmapped state, so a stale mapping never survives.
                    Try
                        outCol = output.OutputColumnCollection.GetOutputColumnByLineageID(_outputColumnLineageId)
                        _outputColumnIsUsed = True
                        _outputColumnName = outCol.Name
                        _outputColumnId = outCol.ID
                    Catch
                        _outputColumnIsUsed = False
                        _outputColumnLineageId = -1
                        _outputColumnId = -1
                        _outputColumnName = vCol.Name
                    End Try
                Else
                    _outputColumnIsUsed = False
                    _outputColumnId = -1
                    _outputColumnLineageId = -1
                    _outputColumnName = vCol.Name
                End If
            Else
                _inputColumnName = vCol.Name
                _outputColumnIsUsed = False
                _outputColumnId = -1
                _outputColumnLineageId = -1
                _outputColumnName = vCol.Name
            End If

            ' Whatever branch ran, the input name always ends up as the virtual column's name.
            _inputColumnName = vCol.Name
            _inputColumnUpstreamComponentName = vCol.UpstreamComponentName
            _inputId = input.ID
            _inputName = input.Name

            ' The data type enum is stored as an Integer, which ToString writes and IsSameDataType
            ' compares against.
            _dataType = CInt(vCol.DataType)
            _length = vCol.Length
            _precision = vCol.Precision
            _scale = vCol.Scale
            _codePage = vCol.CodePage

            _inputBufferIndex = -1
            _outputBufferIndex = -1
        End Sub

        ''' <summary>
        ''' Builds an unmapped description: output ids are -1, the column is marked unused, and the
        ''' output name defaults to the input name.
        ''' </summary>
        Public Sub New(ByVal input As IDTSInput100, ByVal vCol As IDTSVirtualInputColumn100)
            _inputColumnId = vCol.ID
            _inputColumnLineageId = vCol.LineageID
            _inputColumnName = vCol.Name
            _inputColumnName = vCol.Name
            _inputColumnUpstreamComponentName = vCol.UpstreamComponentName
            _inputId = input.ID
            _inputName = input.Name
            _outputColumnIsUsed = False
            _outputColumnId = -1
            _outputColumnLineageId = -1
            _outputColumnName = vCol.Name

            _dataType = CInt(vCol.DataType)
            _length = vCol.Length
            _precision = vCol.Precision
            _scale = vCol.Scale
            _codePage = vCol.CodePage

            _inputBufferIndex = -1
            _outputBufferIndex = -1
        End Sub

        ''' <summary>
        ''' Links an output column, marking it used and copying its id, lineage ID and name. The
        ''' input side is left untouched.
        ''' </summary>
        Public Sub AttachOutput(ByVal outCol As IDTSOutputColumn100)
            _outputColumnIsUsed = True
            _outputColumnId = outCol.ID
            _outputColumnLineageId = outCol.LineageID
            _outputColumnName = outCol.Name
        End Sub

        ''' <summary>
        ''' Refreshes the input-side ids and names only when the virtual column has the same lineage
        ''' ID; otherwise the call does nothing.
        ''' </summary>
        Public Sub ReInitializeInput(ByVal input As IDTSInput100, ByVal vCol As IDTSVirtualInputColumn100)
            If _inputColumnLineageId = vCol.LineageID Then
                _inputColumnId = vCol.ID
                _inputColumnName = vCol.Name
                _inputColumnUpstreamComponentName = vCol.UpstreamComponentName
                _inputId = input.ID
                _inputName = input.Name
            End If
        End Sub

        ''' <summary>
        ''' Copies the five type attributes from the virtual column only on a lineage ID match, so a
        ''' call with an unrelated column is ignored.
        ''' </summary>
        Public Sub ReInitializeDataType(ByVal vCol As IDTSVirtualInputColumn100)
            If _inputColumnLineageId = vCol.LineageID Then
                _dataType = CInt(vCol.DataType)
                _length = vCol.Length
                _precision = vCol.Precision
                _scale = vCol.Scale
                _codePage = vCol.CodePage
            End If
        End Sub

        ''' <summary>
        ''' Returns False for Nothing or at the first mismatch among data type, length, precision,
        ''' scale and code page, checked in that order. It returns True only when all five match.
        ''' </summary>
        Public Function IsSameDataType(ByVal vCol As IDTSVirtualInputColumn100) As Boolean
            Dim result As Boolean = True
            If vCol Is Nothing Then
                result = False
            ElseIf _dataType <> CInt(vCol.DataType) Then
                result = False
            ElseIf _length <> vCol.Length Then
                result = False
            ElseIf _precision <> vCol.Precision Then
                result = False
            ElseIf _scale <> vCol.Scale Then
                result = False
            ElseIf _codePage <> vCol.CodePage Then
                result = False
            End If
            Return result
        End Function

        Public Sub SetInputBufferIndex(ByVal index As Integer)
            _inputBufferIndex = index
        End Sub

        Public Sub SetOutputBufferIndex(ByVal index As Integer)
            _outputBufferIndex = index
        End Sub

        ''' <summary>
        ''' Writes the 15 fields joined by ':' and ending in ';', in the order the string
        ''' constructor reads them back. Ids other than the first get a '#' prefix.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return "" & _
                _inputColumnId.ToString & ":" & _
                "#" & _inputColumnLineageId.ToString & ":" & _
                _inputColumnName & ":" & _
                _inputColumnUpstreamComponentName & ":" & _
                "#" & _inputId.ToString & ":" & _
                _inputName.ToString & ":" & _
                _outputColumnIsUsed.ToString & ":" & _
                "#" & _outputColumnId.ToString & ":" & _
                "#" & _outputColumnLineageId.ToString & ":" & _
                _outputColumnName & ":" & _
                _dataType.ToString & ":" & _
                _length.ToString & ":" & _
                _precision.ToString & ":" & _
                _scale.ToString & ":" & _
                _codePage.ToString & ";"
        End Function

        Public ReadOnly Property InputColumnId() As Integer
            Get
                Return _inputColumnId
            End Get
        End Property

        Public ReadOnly Property InputColumnLineageId() As Integer
            Get
                Return _inputColumnLineageId
            End Get
        End Property

        Public ReadOnly Property InputColumnName() As String
            Get
                Return _inputColumnName
            End Get
        End Property

        Public ReadOnly Property InputColumnUpstreamComponentName() As String
            Get
                Return _inputColumnUpstreamComponentName
            End Get
        End Property

        Public ReadOnly Property InputId() As Integer
            Get
                Return _inputId
            End Get
        End Property

        Public ReadOnly Property InputName() As String
            Get
                Return _inputName
            End Get
        End Property

        ''' <summary>
        ''' Writable so VirtualInputColumns.SetAllUnused can clear every column's flag without
        ''' touching the other output fields.
        ''' </summary>
        Public Property OutputColumnIsUsed() As Boolean
            Get
                Return _outputColumnIsUsed
            End Get
            Set(ByVal value As Boolean)
                _outputColumnIsUsed = value
            End Set
        End Property

        Public ReadOnly Property OutputColumnId() As Integer
            Get
                Return _outputColumnId
            End Get
        End Property

        Public ReadOnly Property OutputColumnLineageId() As Integer
            Get
                Return _outputColumnLineageId
            End Get
        End Property

        ''' <summary>
        ''' Writable so VirtualInputColumns.SetUniqueAlias can assign a name that no other column's
        ''' output name uses.
        ''' </summary>
        Public Property OutputColumnName() As String
            Get
                Return _outputColumnName
            End Get
            Set(ByVal value As String)
                _outputColumnName = value
            End Set
        End Property

        ''' <summary>
        ''' Same field as SetInputBufferIndex, which offers a second way to set it.
        ''' </summary>
        Public Property InputBufferIndex() As Integer
            Get
                Return _inputBufferIndex
            End Get
            Set(ByVal value As Integer)
                _inputBufferIndex = value
            End Set
        End Property

        Public Property OutputBufferIndex() As Integer
            Get
                Return _outputBufferIndex
            End Get
            Set(ByVal value As Integer)
                _outputBufferIndex = value
            End Set
        End Property

        Public ReadOnly Property DataType() As Integer
            Get
                Return _dataType
            End Get
        End Property

        Public ReadOnly Property Length() As Integer
            Get
                Return _length
            End Get
        End Property

        Public ReadOnly Property Precision() As Integer
            Get
                Return _precision
            End Get
        End Property

        Public ReadOnly Property Scale() As Integer
            Get
                Return _scale
            End Get
        End Property

        Public ReadOnly Property CodePage() As Integer
            Get
                Return _codePage
            End Get
        End Property

    End Class

End Namespace
