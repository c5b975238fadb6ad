' Generates rows for a source component with a single output. At design time it registers three
' properties: a TotalRows count, a UseCustomValues flag and, on each output column, a CustomData
' property. PreExecute must run before PrimeOutput, because it loads _totalRows, _customValues and
' _columnCount. PrimeOutput then adds _totalRows rows to each buffer. Each column is filled from
' its pipe-separated CustomData entries, or with a value chosen by its data type when those
' entries run out or are not used. All random values share one Random instance that is guarded by
' a lock, and PerformUpgrade adds the version 2 properties to older saved components.
Imports System.ComponentModel
Imports System.IO
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace PlaceholderSource
<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
<DtsPipelineComponent( _
    DisplayName:="TF Placeholder Source" _
  , Description:="Acts as placeholder source to generate random or manually input data" _
  , IconResource:="ZENMEFEN.TaskFactory.DummySource.ico" _
  , CurrentVersion:=2 _
  , ComponentType:=ComponentType.SourceAdapter _
  , UITypeName:="ZENMEFEN.TaskFactory.PlaceholderSource.UI.PlaceholderSourceUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39")> _
Public Class PlaceholderSource
    Inherits BasePipelineComponent
#Region " Member Variables "


    ''' <summary>
    ''' Default row count, kept until ReinitializeMetaData or PreExecute reads the TotalRows
    ''' property.
    ''' </summary>
    Private _totalRows As Integer = 10000
    ''' <summary>
    ''' Single character built from code 12354, prefixed to every chunk of generated Unicode strings
    ''' in GetRandomString.
    ''' </summary>
    Private Shared unicodeChar1 As String = Convert.ToString(Convert.ToChar(12354))
    ''' <summary>
    ''' Shared by every instance of the component, so GetRandomValue holds a lock on it while
    ''' picking values.
    ''' </summary>
    Private Shared randomGenerator As New Random()
    ''' <summary>
    ''' Keyed by buffer column index, each list holding that column's CustomData entries in row
    ''' order; filled in PreExecute and read by GetCustomValue.
    ''' </summary>
    Private _customValues As New Dictionary(Of Integer, List(Of String))()
    ''' <summary>
    ''' PrimeOutput writes buffer indexes 0 to _columnCount - 1, so these must match the keys stored
    ''' in _customValues.
    ''' </summary>
    Private _columnCount As Integer = 0
#End Region

#Region " Design Time Methods "

    ''' <summary>
    ''' Rebuilds the component from scratch: no connections or inputs, one output, and the TotalRows
    ''' and UseCustomValues properties.
    ''' </summary>
    Public Overrides Sub ProvideComponentProperties()
        MyBase.ProvideComponentProperties()

        'Remove any default connections
        ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
        ComponentMetaData.UsesDispositions = True
        ComponentMetaData.Name = "TF Placeholder Source"
        ComponentMetaData.ContactInfo = "TF Placeholder Source" + Global.Microsoft.VisualBasic.ChrW(59) + "GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.vendor.example;support@vendor.example"

        'Clear any existing inputs/outputs
        ComponentMetaData.InputCollection.RemoveAll()
        ComponentMetaData.OutputCollection.RemoveAll()

        CreateCustomProperties()
        AddDefaultOutput()
        ' Must follow AddDefaultOutput because it reads OutputCollection(0); the new output has no
        ' columns yet, so here it only adds UseCustomValues, and columns get CustomData later in
        ' SetOutputColumnDataTypeProperties.
        CreateCustomProperties_V2()

        SetComponentVersion()
    End Sub

    Public Overrides Sub SetOutputColumnDataTypeProperties(ByVal outputID As Integer, ByVal outputColumnID As Integer, ByVal dataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByVal length As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal codePage As Integer)
        ' Get the output object that the column is going to be added to
        Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.GetObjectByID(outputID)
        Dim col As IDTSOutputColumn100 = output.OutputColumnCollection.GetObjectByID(outputColumnID)
        ' Columns added after the component is created only receive CustomData here, which
        ' PreExecute later reads for custom values.
        col.SetDataTypeProperties(dataType, length, precision, scale, codePage)

        ' Necessary extra step in order to use properties
        SharedMethods.CreateCustomPropertyInCollection(col.CustomPropertyCollection, "CustomData", "User provided data for the column", String.Empty, String.Empty, False, False)
    End Sub
    Public Overrides Sub ReinitializeMetaData()
        'Do not use all virtual input columns.
        Me.AlwaysUseAllVirtualInputColumns = False

        ' A missing or unset TotalRows falls back to the 10000 default instead of failing.
        Dim cp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("TotalRows")
        If cp IsNot Nothing AndAlso cp.Value IsNot Nothing Then
            _totalRows = Convert.ToInt32(cp.Value)
        Else
            _totalRows = 10000
        End If

        MyBase.ReinitializeMetaData()
    End Sub
#Region " Private Methods "
    Private Sub AddDefaultOutput()
        ' Adds a default output object
        Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
        output.Name = "Output1"

        ' No need to hook up the output to an existing connection
        output.ExternalMetadataColumnCollection.IsUsed = False
    End Sub

    Private Sub CreateCustomProperties()
        ' TotalRows is stored as an Int64 but read back with Convert.ToInt32, so a value above
        ' Int32.MaxValue raises an OverflowException there.
        SharedMethods.CreateCustomProperty(ComponentMetaData, "TotalRows", "", Convert.ToInt64(_totalRows), "", True)
    End Sub
#End Region

    Public Overrides Function Validate() As DTSValidationStatus
        'Check to make sure there are outputs.
        If Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection.Count = 0 Then
            ComponentMetaData.FireError(9, Me.ComponentMetaData.Name, "There are no columns define for this source.", "", 0, False)
            Return DTSValidationStatus.VS_ISBROKEN
        Else
            Return MyBase.Validate()
        End If
    End Function
#End Region

#Region "Runtime Methods"
    Public Overrides Sub PreExecute()
        MyBase.PreExecute()

        'Get the total rows and assign it to our internal variable
        Dim cp As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection("TotalRows")
        ' Unlike ReinitializeMetaData, there is no fallback here, so the TotalRows property must
        ' exist at run time.
        _totalRows = Convert.ToInt32(cp.Value)

        'Prepare the dictionaries that will be used to store custom values.
        For Each col As IDTSOutputColumn100 In Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection
            ' GetCustomValue receives buffer indexes from PrimeOutput, so the lists are keyed by
            ' buffer index rather than by lineage ID.
            Dim colIdx As Integer = Me.BufferManager.FindColumnByLineageID(Me.ComponentMetaData.OutputCollection(0).Buffer, col.LineageID)
            _customValues.Add(colIdx, New List(Of String)())

            Dim customData As String

            customData = SharedMethods.GetCustomPropertyValueInCollection(col.CustomPropertyCollection, "CustomData", String.Empty).ToString()

            ' Whitespace-only data counts as none: the list stays empty and every row of that
            ' column gets a generated value.
            If Not String.IsNullOrEmpty(customData) AndAlso Not customData.Trim().Length = 0 Then

                ' For example, "10|20|30" yields three entries for rows 0 to 2; "a||b" keeps an
                ' empty middle entry, which is later converted to the column type.
                Dim vValues As String() = customData.Split("|"c)
                For Each v As String In vValues
                    _customValues(colIdx).Add(v)
                Next
            End If
        Next

        ' Save the count of output columns for easy access
        _columnCount = Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection.Count
    End Sub

    Public Overrides Sub PrimeOutput(ByVal outputs As Integer, ByVal outputIDs() As Integer, ByVal buffers() As PipelineBuffer)
        'Check to see if we should be using the custom values.
        Dim useCustomValues As Boolean = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(Me.ComponentMetaData.CustomPropertyCollection, "UseCustomValues", False))
        For Each buff As PipelineBuffer In buffers
            Try
                For currentIndex As Integer = 0 To _totalRows - 1
                    ' This per-row Try means a failing row only fires an error, and generation
                    ' continues with the next row.
                    Try
                        buff.AddRow()
                        For colIndex As Integer = 0 To _columnCount - 1
                            If useCustomValues Then
                                buff(colIndex) = Me.GetCustomValue(buff, currentIndex, colIndex)
                            Else
                                buff(colIndex) = Me.GetRandomValue(buff, colIndex)
                            End If
                        Next
                    Catch ex As Exception
                        ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, ex.Message, "", 0, Nothing)
                    End Try
                Next
            Catch ex As Exception
                ' A failure outside the row loop fires an error and stops processing any further
                ' buffers.
                ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, ex.Message, "", 0, Nothing)
                Exit For
            Finally
                ' Finally also runs on Exit For, so every buffer entered is marked complete and
                ' downstream components are not left waiting for rows.
                buff.SetEndOfRowset()
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Returns the custom entry at rowIndex converted to the column's .NET type. With entries
    ''' "a|b|c", rows 0 to 2 get a, b and c, and row 3 onward gets a random value.
    ''' </summary>
    Private Function GetCustomValue(ByVal outputBuffer As PipelineBuffer, ByVal rowIndex As Integer, ByVal columnIndex As Integer) As Object
        If Not _customValues.ContainsKey(columnIndex) Then
            ' Raised when the buffer index was not registered in PreExecute, meaning the output
            ' columns and buffer indexes do not line up.
            Throw New ArgumentOutOfRangeException("columnIndex", "The specified column does not exist")
        End If

        'If there are more rows than accounted for in the grid, use the GetRandomValue method to generate random data.
        If rowIndex >= _customValues(columnIndex).Count Then
            Return Me.GetRandomValue(outputBuffer, columnIndex)
        Else
            'Convert the value to the proper data type and return it.
            Return Convert.ChangeType(_customValues(columnIndex)(rowIndex), BufferTypeToDataRecordType(outputBuffer.GetColumnInfo(columnIndex).DataType))
        End If
    End Function

    Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
        Dim newVersion As Integer = GetComponentVersion()

        If ComponentMetaData.Version < newVersion Then
            ' Saved versions 0 and 1 lack UseCustomValues and CustomData, so those are added
            ' before the version is stamped.
            If ComponentMetaData.Version < 2 Then
                Me.CreateCustomProperties_V2()
            End If

            Me.ComponentMetaData.Version = newVersion
        End If
    End Sub

    Public Overrides Sub PostExecute()
        MyBase.PostExecute()
    End Sub

    ''' <summary>
    ''' Picks a value suited to the column's buffer data type. All branches run under one lock on
    ''' the shared Random, so concurrent callers do not use it at the same time.
    ''' </summary>
    Private Function GetRandomValue(ByVal outputBuffer As PipelineBuffer, ByVal colIdx As Integer) As Object
        Dim result As Object
        Dim colInfo As BufferColumn = outputBuffer.GetColumnInfo(colIdx)

        SyncLock randomGenerator
        Select Case colInfo.DataType
            Case DataType.DT_BYTES
                ' MaxLength \ 2 characters at two bytes each: MaxLength 10 gives 5 characters and
                ' 10 bytes, while an odd 7 gives 3 characters and 6 bytes.
                result = GetBytes(GetRandomString(colInfo.MaxLength \ 2, False))
                Exit Select
            Case DataType.DT_IMAGE
                ' Image columns always get 100 characters, which is 200 bytes.
                result = GetBytes(GetRandomString(100, False))
                Exit Select
            Case DataType.DT_STR, DataType.DT_TEXT
                result = GetRandomString(colInfo.MaxLength, False)
                Exit Select
            Case DataType.DT_WSTR, DataType.DT_NTEXT
                result = GetRandomString(colInfo.MaxLength, True)
                Exit Select
            Case DataType.DT_DATE, DataType.DT_DBDATE, DataType.DT_DBTIMESTAMP
                result = GetRandomDateTime(True)
                Exit Select
            Case DataType.DT_DBTIMESTAMPOFFSET
                result = DateTimeOffset.Parse(GetRandomDateTime(True).ToString())
                Exit Select
            Case DataType.DT_DBTIMESTAMP2
                result = GetRandomDateTimeStamp(True)
                Exit Select
            Case DataType.DT_DBTIME2
                result = GetRandomTimeSpan()
                Exit Select
            Case DataType.DT_DBTIME
                result = GetRandomTimeSpan()
                Exit Select
            Case DataType.DT_GUID
                result = Guid.NewGuid()
                Exit Select
            Case DataType.DT_I1
                ' Random.Next excludes its upper bound, so this yields -127 to 126.
                result = randomGenerator.[Next](-127, 127)
                Exit Select
            Case DataType.DT_I2
                result = randomGenerator.[Next](Int16.MinValue, Int16.MaxValue)
                Exit Select
            Case DataType.DT_I4
                result = randomGenerator.[Next](Int32.MinValue, Int32.MaxValue)
                Exit Select
            Case DataType.DT_I8
                ' GetRandom works in Double, so the value stored for this type is a Double.
                result = GetRandom(Int64.MinValue, Int64.MaxValue)
                Exit Select
            Case DataType.DT_UI1, DataType.DT_UI2, DataType.DT_UI4, DataType.DT_UI8
                ' Every unsigned width gets a value from 1 to 254.
                result = randomGenerator.[Next](1, 255)
                Exit Select
            Case DataType.DT_CY, DataType.DT_R4, DataType.DT_R8, DataType.DT_DECIMAL, DataType.DT_NUMERIC
                Dim fNum As Double = GetRandom(0.1, 254.9)
                ' The remainder keeps the value within 9^(Precision - Scale). Example with
                ' precision 5 and scale 2: 123.456 mod 729 rounds to 123.46, while precision 3 and
                ' scale 2 give 123.456 mod 9 = 6.456, which rounds to 6.46. When precision and
                ' scale are both 0, the modulus is 1, so the clamp below yields 1.0.
                fNum = Math.Round(fNum Mod (9 ^ (colInfo.Precision - colInfo.Scale)), colInfo.Scale, MidpointRounding.AwayFromZero)
                If fNum < 1.0 Then
                    fNum = 1.0
                End If

                'Convert to a double to allow BIDS Helper to validate without breaking.
                result = Convert.ToDouble(fNum.ToString(GetPrecisionAndScaleFormat(colInfo)))
                Exit Select
            Case DataType.DT_BOOL
                ' Boolean columns always receive True.
                result = True
                Exit Select
            Case Else
                ' Any data type not listed gets Nothing.
                result = Nothing
                Exit Select
        End Select
        End SyncLock


        Return result
    End Function
    Private Function GetBytes(ByVal str As String) As Byte()
        ' Two bytes per character; BlockCopy copies the raw character values, so a 5-character
        ' string fills 10 bytes.
        Dim dataBytes As Byte() = New Byte(str.Length * 2 - 1) {}
        Buffer.BlockCopy(str.ToCharArray(), 0, dataBytes, 0, dataBytes.Length)
        Return dataBytes
    End Function
    ''' <summary>
    ''' Precision 5 and scale 2 give "###.##", and precision 4 with scale 0 gives "####"; the "#"
    ''' pattern drops leading zeros.
    ''' </summary>
    Private Function GetPrecisionAndScaleFormat(ByVal colInfo As BufferColumn) As String
        If colInfo.Scale > 0 Then
            Dim p = New String("#"c, colInfo.Precision - colInfo.Scale)
            Dim s = New String("#"c, colInfo.Scale)
            Return String.Format("{0}.{1}", p, s)
        Else
            Return New String("#"c, colInfo.Precision)
        End If
    End Function
    Private Shared Function GetRandom(ByVal lowerbound As Double, ByVal upperbound As Double) As Double
        ' Rnd returns a value in [0, 1), so results lie in [lower, upper + 1). For example, (1,
        ' 255) gives values from 1 up to, but not including, 256.
        Return (upperbound - lowerbound + 1) * Rnd() + lowerbound
    End Function
    Private Shared Function GetRandomDateTimeStamp(ByVal addtimepart As Boolean) As DateTime
        ' Returns the current local date and time truncated to whole seconds, whatever the
        ' argument.
        Return New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second)
    End Function
    Private Shared Function GetRandomDateTime(ByVal addtimepart As Boolean) As DateTime
        ' Try to fit in but the max smalldatetime field
        If addtimepart Then
            ' Adds a fractional offset of 1 to just under 256 days to the current time, or to
            ' today's midnight below.
            Return Now.AddDays(GetRandom(1, 255))
        Else
            Return Today.AddDays(GetRandom(1, 255))
        End If
    End Function
    Private Shared Function GetRandomTimeSpan() As TimeSpan
        ' Current time of day truncated to whole seconds.
        Return New TimeSpan(DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second)
    End Function


    ' Need to make sure that we aren't returning a string that is longer
    ' than column length, for non-unicode columns this includes double byte
    ' characters (common in romanized Japanese)
    Private Shared Function GetRandomString(ByVal len As Integer, ByVal unicode As Boolean) As String
        ' Appends chunks of GetRandomFileName (12 characters) plus "@" until len is reached, then
        ' cuts the result. Example: len 20 needs two 13-character chunks (26 characters), trimmed
        ' to 20; Unicode chunks are 14 characters long.
        Dim s As String = ""
        Do

            If unicode Then
                s += "" + unicodeChar1 + Path.GetRandomFileName() + "@"
            Else
                s += Path.GetRandomFileName() + "@"
            End If

            ' The 10000 cap ends the loop early for very long columns: with len 20000, non-Unicode
            ' output stops at 10010 characters.
            If s.Length >= len OrElse s.Length > 10000 Then
                Exit Do
            End If
        Loop

        ' Left trims the result to exactly len characters; for len 0 the first chunk ends the loop
        ' and an empty string is returned.
        Return Left(s, len)
    End Function
#End Region

#Region "New Functionality For UpdateVersion 1"
    ''' <summary>
    ''' Called from ProvideComponentProperties, before any columns exist, and from PerformUpgrade,
    ''' where existing columns also receive CustomData.
    ''' </summary>
    Private Sub CreateCustomProperties_V2()
        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "UseCustomValues", String.Empty, False, "", True)

        Dim col As IDTSOutputColumn100
        For Each col In Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection
            SharedMethods.CreateCustomPropertyInCollection(col.CustomPropertyCollection, "CustomData", "User provided data for the column", String.Empty, String.Empty, False, False)
        Next
    End Sub
#End Region

End Class
End Namespace
