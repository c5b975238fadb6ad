' Records pipeline input columns, and the output columns they feed, as plain values that can be
' written to text and read back. VirtualInputColumns builds one VirtualInputColumn for each
' virtual column of every attached input of a component's metadata. It links each entry to a
' column of the first output through the input column's "Output Lineage ID" custom property.
' ToString writes an entry as a colon-separated record ending in ';', and the string constructor
' reads the fields back in that order. Buffer indexes start at -1 and are set later through their
' setters. SetUniqueAlias gives an entry an output name that no other entry uses.
Imports Microsoft.SqlServer.Dts.Pipeline

Namespace ErrorOutputDescription
    ''' <summary>
    ''' Values are copied out of the pipeline interfaces when an instance is built, so later changes
    ''' to the pipeline are seen only through ReInitializeInput or ReInitializeDataType.
    ''' </summary>
    Public Class VirtualInputColumn
        Private m_intID As Integer
        ''' <summary>
        ''' The lineage ID is the column's identity: it is fixed once built, and both ReInitialize
        ''' methods act only when a column with the same lineage ID is passed.
        ''' </summary>
        Private ReadOnly m_intLineageID As Integer
        Private m_strName As String
        Private m_strUpstreamComponentName As String
        Private m_intInputId As Integer
        Private m_strInputName As String
        ''' <summary>
        ''' When this is False, the output ID and output lineage ID are -1 and the output name falls
        ''' back to the input column's name.
        ''' </summary>
        Private m_bOutputColumnIsUsed As Boolean
        Private m_intOutColID As Integer
        Private m_intOutColLineageID As Integer
        Private m_strOutColName As String
        Private m_intDataType As Integer
        Private m_intLength As Integer
        Private m_intPrecision As Integer
        Private m_intScale As Integer
        Private m_intCodePage As Integer
        ''' <summary>
        ''' -1 means no buffer position has been set yet.
        ''' </summary>
        Private m_intInputBufferIndex As Integer
        Private m_intOutputBufferIndex As Integer

        ''' <summary>
        ''' Reads the fields in the order ToString writes them, split on ':'; a '#' is stripped from
        ''' each ID field before parsing, and a record with fewer than 15 parts throws.
        ''' </summary>
        Public Sub New(ByVal sCustomProperty As String)
            Dim items As String() = sCustomProperty.Split(":"c)
            m_intID = Integer.Parse(items(0).Replace("#",""))
            m_intLineageID = Integer.Parse(items(1).Replace("#", ""))
            m_strName = items(2)
            m_strUpstreamComponentName = items(3)
            m_intInputId = Integer.Parse(items(4).Replace("#", ""))
            m_strInputName = items(5)
            m_bOutputColumnIsUsed = Boolean.Parse(items(6))
            m_intOutColID = Integer.Parse(items(7).Replace("#", ""))
            m_intOutColLineageID = Integer.Parse(items(8).Replace("#", ""))
            m_strOutColName = items(9)
            m_intDataType = Integer.Parse(items(10))
            m_intLength = Integer.Parse(items(11))
            m_intPrecision = Integer.Parse(items(12))
            m_intScale = Integer.Parse(items(13))
            m_intCodePage = Integer.Parse(items(14))
            ' Buffer positions are never part of the text, so they always start unset after
            ' parsing.
            m_intInputBufferIndex = -1
            m_intOutputBufferIndex = -1
        End Sub
        ''' <summary>
        ''' Builds the entry from live metadata and looks for the output column it maps to in the
        ''' given output.
        ''' </summary>
        Public Sub New(ByVal input As Wrapper.IDTSInput100, ByVal vCol As Wrapper.IDTSVirtualInputColumn100, ByVal output As Wrapper.IDTSOutput100)
            m_intID = vCol.ID
            m_intLineageID = vCol.LineageID

            Dim inCol As Wrapper.IDTSInputColumn100 = Nothing
            ' A failed lookup is swallowed, so an input column that cannot be found is treated as
            ' not selected.
            Try
                inCol = input.InputColumnCollection.GetInputColumnByLineageID(vCol.LineageID)
            Catch
            End Try
            If Not inCol Is Nothing Then
                m_strName = inCol.Name
                ' If the custom property is missing, the default -1 is used, which leads to the
                ' unmapped branch; a '#' prefix on the stored value is removed before conversion.
                m_intOutColLineageID = Convert.ToInt32(SharedMethods.GetCustomPropertyValueInCollection(inCol.CustomPropertyCollection, "Output Lineage ID", -1).ToString.Replace("#",""))
                If m_intOutColLineageID <> -1 Then
                    Dim outCol As Wrapper.IDTSOutputColumn100 = Nothing
                    ' A failed lookup, or a Nothing result that makes outCol.Name throw, both land
                    ' in the Catch and reset the mapping to unused.
                    Try
                        outCol = output.OutputColumnCollection.GetOutputColumnByLineageID(m_intOutColLineageID)
                        m_bOutputColumnIsUsed = True
                        m_strOutColName = outCol.Name
                        m_intOutColID = outCol.ID
                    Catch
                        m_bOutputColumnIsUsed = False
                        m_intOutColLineageID = -1
                        m_intOutColID = -1
                        m_strOutColName = vCol.Name
                    End Try
                Else
                    ' The property holds -1, so there is no output column to link.
                    m_bOutputColumnIsUsed = False
                    m_intOutColID = -1
                    m_intOutColLineageID = -1
                    m_strOutColName = vCol.Name
                End If
            Else
                m_strName = vCol.Name
                m_bOutputColumnIsUsed = False
                m_intOutColID = -1
                m_intOutColLineageID = -1
                m_strOutColName = vCol.Name
            End If
            ' Whichever branch ran, the stored name ends up as the virtual column's name.
            m_strName = vCol.Name
            m_strUpstreamComponentName = vCol.UpstreamComponentName

            m_intInputId = input.ID
            m_strInputName = input.Name

            m_intDataType = vCol.DataType
            m_intLength = vCol.Length
            m_intPrecision = vCol.Precision
            m_intScale = vCol.Scale
            m_intCodePage = vCol.CodePage
            m_intInputBufferIndex = -1
            m_intOutputBufferIndex = -1
        End Sub
        ''' <summary>
        ''' Same as the three-argument constructor but never links an output column, so the entry
        ''' always starts unused with -1 output IDs.
        ''' </summary>
        Public Sub New(ByVal input As Wrapper.IDTSInput100, ByVal vCol As Wrapper.IDTSVirtualInputColumn100)
            m_intID = vCol.ID
            m_intLineageID = vCol.LineageID

            m_strName = vCol.Name
            m_strName = vCol.Name
            m_strUpstreamComponentName = vCol.UpstreamComponentName

            m_intInputId = input.ID
            m_strInputName = input.Name

            m_bOutputColumnIsUsed = False
            m_intOutColID = -1
            m_intOutColLineageID = -1
            m_strOutColName = vCol.Name

            m_intDataType = vCol.DataType
            m_intLength = vCol.Length
            m_intPrecision = vCol.Precision
            m_intScale = vCol.Scale
            m_intCodePage = vCol.CodePage
            m_intInputBufferIndex = -1
            m_intOutputBufferIndex = -1
        End Sub
        ''' <summary>
        ''' Links this entry to a specific output column, taking its ID, lineage ID and name.
        ''' </summary>
        Public Sub AttachOutput(ByVal outCol As Wrapper.IDTSOutputColumn100)
            m_bOutputColumnIsUsed = True
            m_intOutColID = outCol.ID
            m_intOutColLineageID = outCol.LineageID
            m_strOutColName = outCol.Name
        End Sub
        Public Sub ReInitializeInput(ByVal input As Wrapper.IDTSInput100, ByVal vCol As Wrapper.IDTSVirtualInputColumn100)
            ' A column with a different lineage ID is ignored, so a stale or wrong column cannot
            ' overwrite this entry.
            If Not m_intLineageID = vCol.LineageID Then
                Exit Sub
            Else
                m_intID = vCol.ID
                m_strName = vCol.Name
                m_strUpstreamComponentName = vCol.UpstreamComponentName
                m_intInputId = input.ID
                m_strInputName = input.Name
            End If
        End Sub
        ''' <summary>
        ''' Refreshes only the five type attributes that IsSameDataType compares; the names and IDs
        ''' are left unchanged.
        ''' </summary>
        Public Sub ReInitializeDataType(ByVal vCol As Wrapper.IDTSVirtualInputColumn100)
            If Not m_intLineageID = vCol.LineageID Then
                Exit Sub
            Else
                m_intDataType = vCol.DataType
                m_intLength = vCol.Length
                m_intPrecision = vCol.Precision
                m_intScale = vCol.Scale
                m_intCodePage = vCol.CodePage
            End If
        End Sub
        ''' <summary>
        ''' Compares data type, length, precision, scale and code page in turn and stops at the
        ''' first difference; Nothing counts as different.
        ''' </summary>
        Public Function IsSameDataType(ByVal vCol As Wrapper.IDTSVirtualInputColumn100) As Boolean
            Dim bIsSame As Boolean = True
            If vCol Is Nothing Then
                bIsSame = False
            ElseIf m_intDataType <> vCol.DataType Then
                bIsSame = False
            ElseIf m_intLength <> vCol.Length Then
                bIsSame = False
            ElseIf m_intPrecision <> vCol.Precision Then
                bIsSame = False
            ElseIf m_intScale <> vCol.Scale Then
                bIsSame = False
            ElseIf m_intCodePage <> vCol.CodePage Then
                bIsSame = False
            End If
            Return bIsSame
        End Function
        Public Sub SetInputBufferIndex(ByVal index As Integer)
            m_intInputBufferIndex = index
        End Sub
        Public Sub SetOutputBufferIndex(ByVal index As Integer)
            m_intOutputBufferIndex = index
        End Sub
        ''' <summary>
        ''' Writes the 15 fields in the order the string constructor reads them; the ID fields other
        ''' than the first get a '#' prefix.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sToString As String = ""
            sToString &= m_intID.ToString & ":"
            sToString &= "#" & m_intLineageID.ToString & ":"
            sToString &= m_strName & ":"
            sToString &= m_strUpstreamComponentName & ":"
            sToString &= "#" & m_intInputId.ToString & ":"
            sToString &= m_strInputName.ToString & ":"
            sToString &= m_bOutputColumnIsUsed.ToString & ":"
            sToString &= "#" & m_intOutColID.ToString & ":"
            sToString &= "#" & m_intOutColLineageID.ToString & ":"
            sToString &= m_strOutColName & ":"
            sToString &= m_intDataType.ToString & ":"
            sToString &= m_intLength.ToString & ":"
            sToString &= m_intPrecision.ToString & ":"
            sToString &= m_intScale.ToString & ":"
            ' The closing ';' lets several records be joined into one string.
            sToString &= m_intCodePage.ToString & ";"
            Return sToString
        End Function

#Region " Properties "
        Public ReadOnly Property InputColumnId() As Integer
            Get
                Return m_intID
            End Get
        End Property
        Public ReadOnly Property InputColumnLineageId() As Integer
            Get
                Return m_intLineageID
            End Get
        End Property
        Public ReadOnly Property InputColumnName() As String
            Get
                Return m_strName
            End Get
        End Property
        Public ReadOnly Property InputColumnUpstreamComponentName() As String
            Get
                Return m_strUpstreamComponentName
            End Get
        End Property
        Public ReadOnly Property InputId() As Integer
            Get
                Return m_intInputId
            End Get
        End Property
        Public ReadOnly Property InputName() As String
            Get
                Return m_strInputName
            End Get
        End Property
        ''' <summary>
        ''' Settable so that SetAllUnused can clear it; the output IDs are left as they are.
        ''' </summary>
        Public Property OutputColumnIsUsed() As Boolean
            Get
                Return m_bOutputColumnIsUsed
            End Get
            Set(ByVal value As Boolean)
                m_bOutputColumnIsUsed = value
            End Set
        End Property
        Public ReadOnly Property OutputColumnId() As Integer
            Get
                Return m_intOutColID
            End Get
        End Property
        Public ReadOnly Property OutputColumnLineageId() As Integer
            Get
                Return m_intOutColLineageID
            End Get
        End Property
        Public Property OutputColumnName() As String
            Get
                Return m_strOutColName
            End Get
            Set(ByVal value As String)
                m_strOutColName = value
            End Set
        End Property
        Public Property InputBufferIndex() As Integer
            Get
                Return m_intInputBufferIndex
            End Get
            Set(ByVal value As Integer)
                m_intInputBufferIndex = value
            End Set
        End Property
        Public Property OutputBufferIndex() As Integer
            Get
                Return m_intOutputBufferIndex
            End Get
            Set(ByVal value As Integer)
                m_intOutputBufferIndex = value
            End Set
        End Property
        Public ReadOnly Property DataType() As Integer
            Get
                Return m_intDataType
            End Get
        End Property
        Public ReadOnly Property Length() As Integer
            Get
                Return m_intLength
            End Get
        End Property
        Public ReadOnly Property Precision() As Integer
            Get
                Return m_intPrecision
            End Get
        End Property
        Public ReadOnly Property Scale() As Integer
            Get
                Return m_intScale
            End Get
        End Property
        Public ReadOnly Property CodePage() As Integer
            Get
                Return m_intCodePage
            End Get
        End Property
#End Region
    End Class
    ''' <summary>
    ''' Holds one VirtualInputColumn for each virtual column of each attached input.
    ''' </summary>
    Public Class VirtualInputColumns
        Private ReadOnly m_collection As ArrayList
        Public Sub New(ByVal metaData As Wrapper.IDTSComponentMetaData100)
            m_collection = Nothing
            ' The first output is the one every entry is matched against, so the component needs
            ' at least one output.
            Dim outError As Wrapper.IDTSOutput100 = metaData.OutputCollection.Item(0)
            m_collection = New ArrayList()
            For Each input As Wrapper.IDTSInput100 In metaData.InputCollection
                ' Unattached inputs have no virtual columns to read and are skipped.
                If input.IsAttached Then
                    Dim vInput As Wrapper.IDTSVirtualInput100 = input.GetVirtualInput()
                    For Each vCol As Wrapper.IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
                        Dim vic As VirtualInputColumn = New VirtualInputColumn(input, vCol, outError)
                        m_collection.Add(vic)
                    Next
                End If
            Next
        End Sub
        ''' <summary>
        ''' Returns the list itself rather than a copy, so callers can add or remove entries.
        ''' </summary>
        Public ReadOnly Property Collection() As ArrayList
            Get
                Return m_collection
            End Get
        End Property
        ''' <summary>
        ''' Clears only the used flag on each entry; output names and IDs are left in place.
        ''' </summary>
        Public Sub SetAllUnused()
            For Each x As VirtualInputColumn In m_collection
                x.OutputColumnIsUsed = False
            Next
        End Sub
        ''' <summary>
        ''' Starts from the input column name and adds "(n)" until no other entry's output name
        ''' matches, then stores the result as virCol's output name.
        ''' </summary>
        Public Sub SetUniqueAlias(ByVal virCol As VirtualInputColumn)
            Dim name As String = virCol.InputColumnName
            Dim counter As Integer = 1
            Dim goodToGo As Boolean = False
            Dim iterator As Integer = 0
            ' Each pass rescans the whole list for the current candidate; the counter check bounds
            ' the loop.
            While Not goodToGo AndAlso iterator < Integer.MaxValue
                goodToGo = True
                For Each col As VirtualInputColumn In m_collection
                    ' The entry itself, matched by input ID and lineage ID, is skipped so its own
                    ' current name does not count as a clash.
                    If col.InputId = virCol.InputId AndAlso col.InputColumnLineageId = virCol.InputColumnLineageId Then
                        Continue For
                    ElseIf name.Equals(col.OutputColumnName) Then
                        ' For example, if "Amount" is taken the next pass tries "Amount(1)", and
                        ' if that is taken too it tries "Amount(2)"; matching is case-sensitive.
                        goodToGo = False
                        name = Convert.ToString(virCol.InputColumnName) & "(" & counter.ToString & ")"
                        counter += 1
                        Exit For
                    End If
                Next
                iterator += 1
            End While
            virCol.OutputColumnName = name
        End Sub
    End Class
End Namespace
