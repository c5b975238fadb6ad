' Implements a data flow destination that consumes rows and, when its EnableDataDump custom
' property is true, writes them as delimited text to a file. The design-time members fix the
' component's shape to one input with no outputs and register six custom properties, which
' PerformUpgrade also adds to older metadata. At run time PreExecute resets the row counter, loads
' the properties into private fields and opens the writer. ProcessInput maps input columns to
' buffer positions and writes an optional header and then each row, and CleanupRes closes the
' writer at end of rowset and again from PostExecute. The header, separators and encoding all come
' from fields filled by LoadCustomProperties, so they hold only after PreExecute has run.
Imports System.Text
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.IO

Namespace TerminatorDestination
    ''' <summary>
    ''' The property names are the keys used to find custom properties by name in
    ''' AddCustomProperties and LoadCustomProperties, so changing a value makes saved metadata fall
    ''' back to the defaults in LoadCustomProperties.
    ''' </summary>
    Public Class Constants
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.TerminatorDestination.ico"
        ''' <summary>
        ''' Assembly-qualified type name the designer uses to load this component's editor; it must
        ''' match the UI assembly's name, version, culture and key token exactly.
        ''' </summary>
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.TerminatorDestination.UI.TerminatorDestinationUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

        Public Const PROPERTY_ENABLE_DATADUMP As String = "EnableDataDump"
        Public Const PROPERTY_DUMP_FILEPATH As String = "DumpFilePath"
        Public Const PROPERTY_COLUMN_SEPARATOR As String = "ColumnSeparator"
        Public Const PROPERTY_ROW_SEPARATOR As String = "RowSeparator"
        Public Const PROPERTY_SUPPORT_UNICODE As String = "SupportUnicode"
        Public Const PROPERTY_COL_NAMES_IN_FIRSTROW As String = "ColumnNamesInFirstRow"

    End Class

    ''' <summary>
    ''' CurrentVersion here is read back by PerformUpgrade, so raising it makes AddCustomProperties
    ''' run on metadata saved at a lower version.
    ''' </summary>
    <DtsPipelineComponent( _
          DisplayName:="TF Terminator Destination", _
          Description:="The terminator destination is used to terminate a data flow path without any setup.", _
          CurrentVersion:=2, _
          IconResource:=Constants.ICON_FILE, _
          UITypeName:=Constants.UI_TYPE_NAME, _
          ComponentType:=ComponentType.DestinationAdapter)> _
     <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
      Public Class TerminatorDestination
        Inherits BasePipelineComponent

        ''' <summary>
        ''' Created in PreExecute only when dumping is on and the input has columns; otherwise it
        ''' stays Nothing.
        ''' </summary>
        Private _myStreamWriter As StreamWriter
        ''' <summary>
        ''' Counts rows written in the current execution; it is reset in PreExecute and only its
        ''' zero value matters, because that gates the one-time header.
        ''' </summary>
        Private _rowCounter As Integer
        Private _inputColumns As Integer
        ''' <summary>
        ''' Maps input column ordinal to buffer column position, e.g. entry 0 holds the buffer index
        ''' of the first input column, which may sit at any position in the buffer.
        ''' </summary>
        Private _bufferIndexes As Integer()

        ''' <summary>
        ''' These initial values match the defaults in AddCustomProperties and the fallbacks in
        ''' LoadCustomProperties, which overwrites them in PreExecute.
        ''' </summary>
        Private _addDumpFileHeader As Boolean = True
        Private _enableDataDump As Boolean
        Private _dumpFilePath As String
        Private _columnSeperator As String = ","
        Private _rowSeperator As String = vbCrLf
        Private _supportUnicode As Boolean = False

        'Required Function for the Terminator Destination
        '
        Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)
            ' Reads CurrentVersion (2) from this class's own DtsPipelineComponent attribute, so
            ' the attribute is the single place the version is set.
            Dim currentVersion As Integer = (CType(System.Attribute.GetCustomAttribute(Me.GetType(), GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute)).CurrentVersion
            ' Metadata saved at a lower version gets any missing custom properties;
            ' AddCustomProperties checks each by name, so properties already present keep their
            ' values.
            If ComponentMetaData.Version < currentVersion Then
                AddCustomProperties()
            End If
            ' Stamping the current version means a later load at the same version skips the
            ' property step.
            ComponentMetaData.Version = currentVersion
        End Sub

        Public Overrides Function Validate() As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus
            Dim status As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus
            ' Invalid input columns report VS_NEEDSNEWMETADATA, which lets the designer repair
            ' them through ReinitializeMetaData instead of only failing validation.
            If Not ComponentMetaData.AreInputColumnsValid Then
                status = Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus.VS_NEEDSNEWMETADATA
            Else
                status = MyBase.Validate()
            End If
            Return status
        End Function

        ''' <summary>
        ''' Disables deleting input columns
        ''' </summary>
        ''' <param name="inputID"></param>
        ''' <remarks></remarks>
        Public Overrides Sub DeleteInput(ByVal inputID As Integer)
            Dim bCancel As Boolean
            ' The error is reported through FireError and the throw then aborts the call; the
            ' cancel flag is not consulted, so deletion is refused in every case.
            ErrorSupport.FireError(-1071611888, bCancel)
            Throw New PipelineComponentHResultException(-1071611888)
        End Sub

        ''' <summary>
        ''' Disables deleting output columns
        ''' </summary>
        Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
            Dim bCancel As Boolean
            ErrorSupport.FireError(-1071611887, bCancel)
            Throw New PipelineComponentHResultException(-1071611887)
        End Sub

        ''' <summary>
        ''' Disables adding inputs
        ''' </summary>
        Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As IDTSInput100
            Dim bCancel As Boolean
            ' As with the delete methods, the call always ends in an exception, so the input
            ' created in ProvideComponentProperties stays the only one.
            ErrorSupport.FireError(-1071611890, bCancel)
            Throw New PipelineComponentHResultException(-1071611890)
        End Function

        ''' <summary>
        ''' Disables adding outputs
        ''' </summary>
        Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputID As Integer) As IDTSOutput100
            Dim bCancel As Boolean
            ' Outputs are refused the same way, so the component never gains an output.
            ErrorSupport.FireError(-1071611889, bCancel)
            Throw New PipelineComponentHResultException(-1071611889)

        End Function

        ''' <summary>
        ''' Renames and sets the properties of the component
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()
            'The base class implementation cleans up all members in the MetaData for us, including
            'input and output columns, inputs, outputs, custom properties. It also sets IsSorted
            'of the ComponentMetaData to false.
            MyBase.RemoveAllInputsOutputsAndCustomProperties()
            ' No connection managers are used; the dump file is reached through the DumpFilePath
            ' property instead.
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            'Now add our thing

            Dim oInput As IDTSInput100 = ComponentMetaData.InputCollection.New()
            oInput.Name = "TerminatorInput"
            ' Marks the input as having side effects so the engine keeps this component even
            ' though it has no outputs for anything downstream to use.
            oInput.HasSideEffects = True


            ComponentMetaData.Name = "TF Terminator Destination"
            ComponentMetaData.Description = "The terminator destination is used to terminate a data flow path without any setup"
            ComponentMetaData.ContactInfo = "Terminator Destination;Northbrook Data, Inc; Task Factory (c) 2009 - 2016 Northbrook Data, Inc; http://www.northbrook.example;support@northbrook.example"

#Region "Custom Properties"

            ' New components get all six properties with their defaults here; PerformUpgrade
            ' reuses the same method for older metadata.
            AddCustomProperties()

#End Region

            SetComponentVersion()
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Each property is created only when a lookup by name finds none, so repeated calls add
        ''' nothing and leave existing values as they are.
        ''' </summary>
        Private Sub AddCustomProperties()
            'Add Custom Properties
            Dim cpcoll As IDTSCustomPropertyCollection100 = ComponentMetaData.CustomPropertyCollection

            If SharedMethods.GetCustomPropertyInCollection(cpcoll, Constants.PROPERTY_ENABLE_DATADUMP) Is Nothing Then
                SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.PROPERTY_ENABLE_DATADUMP, "Set this property to True if you want to save buffer data to text file", Convert.ToBoolean(False), "", True)

            End If

            If SharedMethods.GetCustomPropertyInCollection(cpcoll, Constants.PROPERTY_DUMP_FILEPATH) Is Nothing Then
                Dim cpDumpFile As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.PROPERTY_DUMP_FILEPATH, "Output file path for data dump", "", "", True)
            End If

            If SharedMethods.GetCustomPropertyInCollection(cpcoll, Constants.PROPERTY_COLUMN_SEPARATOR) Is Nothing Then
                Dim cpColSeparator As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.PROPERTY_COLUMN_SEPARATOR, "Output file column separator", ",", "", True)
            End If

            If SharedMethods.GetCustomPropertyInCollection(cpcoll, Constants.PROPERTY_ROW_SEPARATOR) Is Nothing Then
                ' The default is stored as the four-character escape text, which
                ' AddSpecialCharacters turns into CR LF at run time.
                Dim cpRowSeparator As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.PROPERTY_ROW_SEPARATOR, "Output file row separator", "\r\n", "", True)
            End If

            If SharedMethods.GetCustomPropertyInCollection(cpcoll, Constants.PROPERTY_SUPPORT_UNICODE) Is Nothing Then
                SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.PROPERTY_SUPPORT_UNICODE, "Unicode character support", Convert.ToBoolean(False), "", True)
            End If

            If SharedMethods.GetCustomPropertyInCollection(cpcoll, Constants.PROPERTY_COL_NAMES_IN_FIRSTROW) Is Nothing Then
                SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.PROPERTY_COL_NAMES_IN_FIRSTROW, "Output column names in the first row", Convert.ToBoolean(True), "", True)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Overridden with an empty body and no base call, so attaching a path runs no logic here.
        ''' </summary>
        Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)

        End Sub

        'Load persisted properties to local private copy
        Private Sub LoadCustomProperties()
            'Get properties and id columns
            Dim propEnableDataDump As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PROPERTY_ENABLE_DATADUMP)
            ' Each property falls back to the same default as AddCustomProperties when it is
            ' missing, so metadata lacking a property still loads.
            If Not propEnableDataDump Is Nothing Then
                EnableDataDump = CBool(propEnableDataDump.Value)
            Else
                EnableDataDump = False
            End If

            Dim propDataDumpFilePath As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PROPERTY_DUMP_FILEPATH)
            If Not propDataDumpFilePath Is Nothing Then
                DataDumpFilePath = CStr(propDataDumpFilePath.Value)
            Else
                DataDumpFilePath = ""
            End If

            Dim propColSeparator As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PROPERTY_COLUMN_SEPARATOR)
            If Not propColSeparator Is Nothing Then
                ColumnSeperator = CStr(propColSeparator.Value)
            Else
                ColumnSeperator = ","
            End If

            Dim propRowSeparator As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PROPERTY_ROW_SEPARATOR)
            If Not propRowSeparator Is Nothing Then
                RowSeperator = CStr(propRowSeparator.Value)
            Else
                RowSeperator = vbCrLf
            End If

            Dim propSupportUnicode As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PROPERTY_SUPPORT_UNICODE)
            If Not propSupportUnicode Is Nothing Then
                SupportUnicode = CBool(propSupportUnicode.Value)
            Else
                SupportUnicode = False
            End If

            Dim propColNamesInFirstRow As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PROPERTY_COL_NAMES_IN_FIRSTROW)
            If Not propColNamesInFirstRow Is Nothing Then
                AddDumpFileHeader = CBool(propColNamesInFirstRow.Value)
            Else
                AddDumpFileHeader = True
            End If

            ' Escape text is expanded only after all values are read, so both stored values and
            ' fallbacks pass through it; the fallbacks "," and CR LF come back unchanged.
            ColumnSeperator = AddSpecialCharacters(ColumnSeperator)
            RowSeperator = AddSpecialCharacters(RowSeperator)

        End Sub

        Private Function AddSpecialCharacters(ByVal separator As String) As String

            ' Only whole-string matches are translated: "\t" becomes a tab, while "\t;" or any
            ' other value is returned as it is.
            Select Case separator
                Case "\t"
                    separator = vbTab
                Case "\r"
                    separator = vbCr
                Case "\n"
                    separator = vbLf
                Case "\r\n"
                    separator = vbCrLf

            End Select

            Return separator

        End Function


        ''' <summary>
        ''' Required to propperly set the AutomaticColumnManagement not true so it does not look for an input.
        ''' </summary>
        Public Overrides Sub ReinitializeMetaData()
            ' Set before the base call so the base reinitialization runs with the flag already
            ' off.
            AlwaysUseAllVirtualInputColumns = False
            MyBase.ReinitializeMetaData()

        End Sub
        ''' <summary>
        ''' Covers runs where no buffer carried EndOfRowset; closing a StreamWriter that
        ''' ProcessInput already closed does not throw.
        ''' </summary>
        Public Overrides Sub PostExecute()
            ' Close the file 
            CleanupRes()
        End Sub
        Public Overrides Sub PreExecute()
            MyBase.PreExecute()

            ' Reset on every execution so the header is written afresh each run.
            _rowCounter = 0

            ' Must run before the file is opened, because EnableDataDump, DataDumpFilePath and
            ' SupportUnicode are read from the fields it fills.
            LoadCustomProperties()

            '-- Open output file.
            If EnableDataDump Then
                ' With no input columns no file is created or touched, and ProcessInput returns
                ' early as well, so the writer is never used while Nothing.
                If ComponentMetaData.InputCollection(0).InputColumnCollection.Count > 0 Then
                    ' Deleting first and then opening in append mode means each run starts a new
                    ' file rather than extending the previous dump. An empty path makes the
                    ' StreamWriter constructor throw, failing PreExecute.
                    If File.Exists(DataDumpFilePath) Then
                        File.Delete(DataDumpFilePath)
                    End If
                    If SupportUnicode Then
                        ' UTF-8 keeps non-ASCII text intact.
                        _myStreamWriter = New StreamWriter(DataDumpFilePath, True, System.Text.Encoding.UTF8)

                    Else
                        ' With ASCII encoding, characters outside the ASCII range are written as
                        ' question marks.
                        _myStreamWriter = New StreamWriter(DataDumpFilePath, True, System.Text.Encoding.ASCII)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Processes data passed into the function by Integration Services
        ''' </summary>
        ''' <param name="inputID">Int containing the passed input identifier</param>
        ''' <param name="buffer">PipelineBuffer containing the passed input data</param>
        ''' <remarks></remarks>
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)

            ' Increment perfmon counter
            Me.ComponentMetaData.IncrementPipelinePerfCounter(103UI, CType(buffer.RowCount, UInt32))

            ' When dumping is off, buffers are only counted and their rows are not read.
            If EnableDataDump Then
                If EnableDataDump AndAlso ComponentMetaData.InputCollection(0).InputColumnCollection.Count = 0 Then
                    Return
                End If

                ' The column map is rebuilt for every buffer from the input's lineage IDs; with
                ' three input columns _bufferIndexes gets entries 0 to 2, each holding that
                ' column's position in the buffer.
                _inputColumns = ComponentMetaData.InputCollection(0).InputColumnCollection.Count
                ReDim _bufferIndexes(_inputColumns - 1)
                For c = 0 To _inputColumns - 1
                    _bufferIndexes(c) = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, ComponentMetaData.InputCollection(0).InputColumnCollection(c).LineageID)
                Next

                Try
                    While buffer.NextRow()
                        ' add row header
                        If _rowCounter = 0 Then
                            If AddDumpFileHeader Then
                                AddHeaderName(buffer)
                            End If
                        End If

                        _rowCounter += 1
                        AddRowToFile(buffer)
                    End While
                Catch ex As Exception
                    ' Closes the writer before rethrowing, so the text written so far is flushed
                    ' and the file is released.
                    CleanupRes()
                    Throw ex
                End Try

                ' After the last buffer the writer is closed here, so the file is complete before
                ' PostExecute runs.
                If buffer.EndOfRowset Then
                    CleanupRes()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Close and Dispose flush pending text and release the file; the field still holds the
        ''' closed writer afterwards.
        ''' </summary>
        Public Sub CleanupRes()
            If _myStreamWriter Is Nothing = False Then
                _myStreamWriter.Close()
                _myStreamWriter.Dispose()

            End If

        End Sub

#Region "User-defined methods and properties"

        ''' <summary>
        ''' Private wrappers over the fields; LoadCustomProperties sets them and the file-writing
        ''' methods read them.
        ''' </summary>
        Private Property AddDumpFileHeader As Boolean
            Get
                Return _addDumpFileHeader
            End Get
            Set(value As Boolean)
                _addDumpFileHeader = value
            End Set
        End Property

        Private Property EnableDataDump As Boolean
            Get
                Return _enableDataDump
            End Get
            Set(value As Boolean)
                _enableDataDump = value
            End Set
        End Property

        Private Property DataDumpFilePath As String
            Get
                Return _dumpFilePath
            End Get
            Set(value As String)
                _dumpFilePath = value
            End Set
        End Property

        Private Property ColumnSeperator As String
            Get
                Return _columnSeperator
            End Get
            Set(value As String)
                _columnSeperator = value
            End Set
        End Property

        Private Property RowSeperator As String
            Get
                Return _rowSeperator
            End Get
            Set(value As String)
                _rowSeperator = value
            End Set
        End Property

        Private Property SupportUnicode As Boolean
            Get
                Return _supportUnicode
            End Get
            Set(value As Boolean)
                _supportUnicode = value
            End Set
        End Property

        ''' <summary>
        ''' Writes the input column names in input order, joined by ColumnSeperator and ended by
        ''' RowSeperator; e.g. columns Id and Name with the defaults give "Id,Name" followed by CR
        ''' LF. Names are written as they are.
        ''' </summary>
        Private Sub AddHeaderName(ByVal myBuffer As PipelineBuffer)
            For i = 0 To _inputColumns - 1
                _myStreamWriter.Write(Me.ComponentMetaData.InputCollection(0).InputColumnCollection(i).Name)
                If (i < _inputColumns - 1) Then
                    _myStreamWriter.Write(Me.ColumnSeperator)
                End If
            Next

            _myStreamWriter.Write(Me.RowSeperator)
        End Sub

        ''' <summary>
        ''' Writes each value's text form through StreamWriter.Write(Object), in input column order
        ''' via _bufferIndexes; e.g. a row of 1 and "abc" with separators "\t" and "\n" yields 1, a
        ''' tab, abc, then LF.
        ''' </summary>
        Private Sub AddRowToFile(ByVal myBuffer As PipelineBuffer)
            For i = 0 To _inputColumns - 1
                _myStreamWriter.Write(myBuffer(_bufferIndexes(i)))
                If (i < _inputColumns - 1) Then
                    _myStreamWriter.Write(Me.ColumnSeperator)
                End If
            Next

            _myStreamWriter.Write(Me.RowSeperator)
        End Sub

#End Region

    End Class

End Namespace
