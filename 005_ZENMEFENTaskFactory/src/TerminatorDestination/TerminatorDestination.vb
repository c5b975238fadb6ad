' Defines a data flow destination that accepts one input and consumes its rows, optionally writing
' them to a delimited text file. At design time ProvideComponentProperties creates the single
' input and the custom properties keyed by the names in Constants, while the Insert and Delete
' overrides refuse any change to inputs or outputs. At run time PreExecute copies those properties
' into private fields, turns escape text in the separators into control characters and opens a
' StreamWriter. ProcessInput then maps input columns to buffer positions and writes an optional
' header plus one line per row. CleanupRes closes the writer at end of rowset, on error and in
' PostExecute.
Imports System.Text
Imports Microsoft.SqlServer.Dts.Pipeline
Imports System.ComponentModel
Imports System.IO
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Namespace TerminatorDestination
''' <summary>
''' Holds the names of the component's custom properties; CreateCustomProperties and LoadProperties
''' both look properties up by these exact strings, so renaming one orphans values already saved
''' under the old name.
''' </summary>
Public Class Constants

    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.TerminatorDestination.ico"
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.TerminatorDestination.UI.TerminatorDestinationUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

    Public Const PROPERTY_ENABLE_DATADUMP As String = "EnableDataDump"
    Public Const PROPERTY_DUMP_FILEPATH As String = "DumpFilePath"
    Public Const PROPERTY_COLUMN_SEPARATOR As String = "ColumnSeparator"
    Public Const PROPERTY_ROW_SEPARATOR As String = "RowSeparator"
    Public Const PROPERTY_SUPPORT_UNICODE As String = "SupportUnicode"
    Public Const PROPERTY_COL_NAMES_IN_FIRSTROW As String = "ColumnNamesInFirstRow"

End Class

''' <summary>
''' Destination with exactly one input and no outputs; rows are read and counted, and are written to
''' a file only when the EnableDataDump property is true.
''' </summary>
<EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
<DtsPipelineComponent( _
    DisplayName:="TF Terminator Destination", _
    Description:="The terminator destination is used to terminate a data flow path without any setup.", _
    IconResource:="ZENMEFEN.TaskFactory.TerminatorDestination.ico", _
    UITypeName:="ZENMEFEN.TaskFactory.TerminatorDestination.UI.TerminatorDestinationUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
    ComponentType:=ComponentType.DestinationAdapter, _
    CurrentVersion:=2 _
    )> _
Public Class TerminatorDestination
    Inherits BasePipelineComponent

    ''' <summary>
    ''' Opened in PreExecute only when the dump is enabled and the input has columns, so it stays
    ''' Nothing otherwise; the write methods rely on that guard.
    ''' </summary>
    Private stream As StreamWriter
    ''' <summary>
    ''' Rows written in the current run, across all buffers; reset in PreExecute and used so the
    ''' header is written only once.
    ''' </summary>
    Private rowCount As Int32
    Private bufferColCount As Integer
    ''' <summary>
    ''' Buffer column index for each input column, in input collection order; rebuilt on every
    ''' ProcessInput call.
    ''' </summary>
    Private bufferColIndexes As Integer()

#Region "Component Properties"
    Public Overloads Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
        ' Reads CurrentVersion from this class's own DtsPipelineComponent attribute (2 above). A
        ' component saved with version 1 gets any missing custom properties added, then is stamped
        ' 2; existing property values are kept because CreateCustomProperties only adds absent
        ' ones.
        Dim myversion As Integer = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute).CurrentVersion

        If Me.ComponentMetaData.Version < myversion Then
            CreateCustomProperties()
        End If
        Me.ComponentMetaData.Version = myversion

    End Sub


    Private _AddDumpFileHeader As Boolean
    ' Constructor
    Public Sub New()
        ' These defaults match the fallbacks LoadProperties uses when a property is missing from
        ' the metadata.
        Me.AddDumpFileHeader = True
        Me.ColumnSeperator = ","
        Me.RowSeperator = vbCrLf
        Me.SupportUnicode = False

    End Sub
    Private Property AddDumpFileHeader() As Boolean
        Get
            Return _AddDumpFileHeader
        End Get
        Set(ByVal value As Boolean)
            _AddDumpFileHeader = value
        End Set
    End Property
    Private _EnableDataDump As Boolean
    Private Property EnableDataDump() As Boolean
        Get
            Return _EnableDataDump
        End Get
        Set(ByVal value As Boolean)
            _EnableDataDump = value
        End Set
    End Property
    Private _DataDumpFilePath As String
    Private Property DataDumpFilePath() As String
        Get
            Return _DataDumpFilePath
        End Get
        Set(ByVal value As String)
            _DataDumpFilePath = value
        End Set
    End Property
    Private _ColumnSeperator As String
    Private Property ColumnSeperator() As String
        Get
            Return _ColumnSeperator
        End Get
        Set(ByVal value As String)
            _ColumnSeperator = value
        End Set
    End Property
    Private _RowSeperator As String
    Private Property RowSeperator() As String
        Get
            Return _RowSeperator
        End Get
        Set(ByVal value As String)
            _RowSeperator = value
        End Set
    End Property
    Private _SupportUnicode As Boolean
    Private Property SupportUnicode() As Boolean
        Get
            Return _SupportUnicode
        End Get
        Set(ByVal value As Boolean)
            _SupportUnicode = value
        End Set
    End Property
#End Region

    ' Request new metadata if the input columns are not valid
    Public Overrides Function Validate() As DTSValidationStatus
        ' Returning VS_NEEDSNEWMETADATA asks the designer to call ReinitializeMetaData rather than
        ' failing validation outright.
        If Not Me.ComponentMetaData.AreInputColumnsValid Then
            Return DTSValidationStatus.VS_NEEDSNEWMETADATA
        End If
        Return MyBase.Validate()
    End Function

    ' We will not delete input/output  
    Public Overrides Sub DeleteInput(ByVal inputID As Integer)
        Dim cancel As Boolean
        ' The error is raised to the component events first and then thrown, so the designer both
        ' reports it and aborts the change; the fixed single input is what PreExecute and
        ' ProcessInput address as Item(0).
        ErrorSupport.FireError(&HC0208010, cancel)
        Throw New PipelineComponentHResultException(&HC0208010)
    End Sub
    Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
        Dim cancel As Boolean
        ErrorSupport.FireError(&HC0208011, cancel)
        Throw New PipelineComponentHResultException(&HC0208011)
    End Sub

    Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, _
    ByVal inputID As Integer) As IDTSInput100
        Dim cancel As Boolean
        ErrorSupport.FireError(&HC020800E, cancel)
        Throw New PipelineComponentHResultException(&HC020800E)
    End Function

    Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, _
        ByVal outputID As Integer) As IDTSOutput100
        Dim cancel As Boolean
        ErrorSupport.FireError(&HC020800F, cancel)
        Throw New PipelineComponentHResultException(&HC020800F)
    End Function

    ' Initialization of component Properties
    Public Overrides Sub ProvideComponentProperties()
        MyBase.RemoveAllInputsOutputsAndCustomProperties()
        ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
        Dim in1 As IDTSInput100 = ComponentMetaData.InputCollection.[New]()
        in1.Name = "TerminatorInput"
        ' Marks the input as having side effects, since the component produces no output the
        ' engine could otherwise use to decide the component is needed.
        in1.HasSideEffects = True

        ComponentMetaData.Name = "TF Terminator Destination"
        ComponentMetaData.Description = "The terminator destination is used to terminate a data flow path without any setup"
        ComponentMetaData.ContactInfo = "Terminator Destination" + ";Example Vendor, Inc" + " Task Factory (c) 2009 - 2016 Example Vendor, Inc" + "; http://www.vendor.example" + ";support@vendor.example"
        CreateCustomProperties()
        MyBase.SetComponentVersion()

    End Sub
    ''' <summary>
    ''' Each property is created only when absent, which lets both ProvideComponentProperties and
    ''' PerformUpgrade call this without duplicating properties. The row separator default is stored
    ''' as the four characters \r\n and only becomes CR LF through ParseSap at run time.
    ''' </summary>
    Private Sub CreateCustomProperties()
        Const useDefaultGUID As String = ""
        Dim userComponentCustomProperties As IDTSCustomPropertyCollection100 = ComponentMetaData.CustomPropertyCollection
        If SharedMethods.GetCustomPropertyInCollection(userComponentCustomProperties, Constants.PROPERTY_ENABLE_DATADUMP) Is Nothing Then
            SharedMethods.CreateCustomProperty(Me.ComponentMetaData, Constants.PROPERTY_ENABLE_DATADUMP, "Set this property to True if you want to save buffer data to text file", Convert.ToBoolean(False), useDefaultGUID, True)
        End If
        If SharedMethods.GetCustomPropertyInCollection(userComponentCustomProperties, Constants.PROPERTY_DUMP_FILEPATH) Is Nothing Then
            SharedMethods.CreateCustomProperty(Me.ComponentMetaData, Constants.PROPERTY_DUMP_FILEPATH, "Output file path for data dump", "", useDefaultGUID, True)
        End If
        If SharedMethods.GetCustomPropertyInCollection(userComponentCustomProperties, Constants.PROPERTY_COLUMN_SEPARATOR) Is Nothing Then
            SharedMethods.CreateCustomProperty(Me.ComponentMetaData, Constants.PROPERTY_COLUMN_SEPARATOR, "Output file column separator", ",", useDefaultGUID, True)
        End If
        If SharedMethods.GetCustomPropertyInCollection(userComponentCustomProperties, Constants.PROPERTY_ROW_SEPARATOR) Is Nothing Then
            SharedMethods.CreateCustomProperty(Me.ComponentMetaData, Constants.PROPERTY_ROW_SEPARATOR, "Output file row separator", "\r\n", useDefaultGUID, True)
        End If
        If SharedMethods.GetCustomPropertyInCollection(userComponentCustomProperties, Constants.PROPERTY_SUPPORT_UNICODE) Is Nothing Then
            SharedMethods.CreateCustomProperty(Me.ComponentMetaData, Constants.PROPERTY_SUPPORT_UNICODE, "Unicode character support", Convert.ToBoolean(False), useDefaultGUID, True)
        End If
        If SharedMethods.GetCustomPropertyInCollection(userComponentCustomProperties, Constants.PROPERTY_COL_NAMES_IN_FIRSTROW) Is Nothing Then
            SharedMethods.CreateCustomProperty(Me.ComponentMetaData, Constants.PROPERTY_COL_NAMES_IN_FIRSTROW, "Output column names in the first row", Convert.ToBoolean(True), useDefaultGUID, True)
        End If

    End Sub

    ''' <summary>
    ''' Empty override, so attaching an upstream path causes no work in this class.
    ''' </summary>
    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
    End Sub

    ''' <summary>
    ''' Copies each custom property into its private field with CBool or CStr, falling back to the
    ''' constructor defaults when a property is not in the collection.
    ''' </summary>
    Private Sub LoadProperties()
        Dim property1 As IDTSCustomProperty100
        property1 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PROPERTY_ENABLE_DATADUMP)
        If property1 IsNot Nothing Then
            Me.EnableDataDump = CBool(property1.Value)
        Else
            Me.EnableDataDump = False
        End If

        Dim property2 As IDTSCustomProperty100
        property2 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PROPERTY_DUMP_FILEPATH)
        If property2 IsNot Nothing Then
            Me.DataDumpFilePath = CStr(property2.Value)
        Else
            Me.DataDumpFilePath = ""
        End If

        Dim property3 As IDTSCustomProperty100
        property3 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PROPERTY_COLUMN_SEPARATOR)
        If property3 IsNot Nothing Then
            Me.ColumnSeperator = CStr(property3.Value)
        Else
            Me.ColumnSeperator = ","
        End If

        Dim property4 As IDTSCustomProperty100
        property4 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PROPERTY_ROW_SEPARATOR)
        If property4 IsNot Nothing Then
            Me.RowSeperator = CStr(property4.Value)
        Else
            Me.RowSeperator = vbCrLf
        End If

        Dim property5 As IDTSCustomProperty100
        property5 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PROPERTY_SUPPORT_UNICODE)
        If property5 IsNot Nothing Then
            Me.SupportUnicode = CBool(property5.Value)
        Else
            Me.SupportUnicode = False
        End If

        Dim property6 As IDTSCustomProperty100
        property6 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.PROPERTY_COL_NAMES_IN_FIRSTROW)
        If property6 IsNot Nothing Then
            Me.AddDumpFileHeader = CBool(property6.Value)
        Else
            Me.AddDumpFileHeader = True
        End If
        ' Separators are converted after loading so that escape text typed in the editor becomes
        ' the real character; for example a stored \t becomes a tab, while | passes through
        ' unchanged.
        Me.ColumnSeperator = ParseSap(Me.ColumnSeperator)
        Me.RowSeperator = ParseSap(Me.RowSeperator)

    End Sub
    ''' <summary>
    ''' Only exact matches are translated: \r\n becomes CR LF, but text such as \t; or ;\n is
    ''' returned as typed, with the backslash kept.
    ''' </summary>
    Private Function ParseSap(ByVal sap As String) As String
        Select Case sap
            Case "\t"
                sap = vbTab
            Case "\r"
                sap = vbCr
            Case "\n"
                sap = vbLf
            Case "\r\n"
                sap = vbCrLf
        End Select
        Return sap

    End Function

    Public Overrides Sub ReinitializeMetaData()
        ' Set before the base call so base reinitialization runs with this setting in effect.
        Me.AlwaysUseAllVirtualInputColumns = False
        MyBase.ReinitializeMetaData()
    End Sub

#Region "Runtime"
    Public Overrides Sub PostExecute()
        CleanupRes()
    End Sub
    Public Overrides Sub PreExecute()
        MyBase.PreExecute()
        rowCount = 0
        LoadProperties()
        ' Same condition as the guard in ProcessInput; when it is false no writer is created and
        ' nothing is written.
        If Me.EnableDataDump AndAlso Me.ComponentMetaData.InputCollection.Item(0).InputColumnCollection.Count > 0 Then
            ' An existing file is deleted first, so opening in append mode still starts each run
            ' from an empty file instead of adding to the previous dump.
            If Not (File.Exists(DataDumpFilePath)) Then
            Else
                File.Delete(DataDumpFilePath)

            End If
            If (Me.SupportUnicode) Then
                stream = New StreamWriter(DataDumpFilePath, True, System.Text.Encoding.UTF8)
            Else
                ' Encoding.ASCII writes any character outside ASCII as a question mark, so
                ' SupportUnicode must be true to keep such text.
                stream = New StreamWriter(DataDumpFilePath, True, System.Text.Encoding.ASCII)
            End If
        End If
    End Sub

    Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
        ' Counting happens for every buffer, whether or not the dump is enabled.
        Me.ComponentMetaData.IncrementPipelinePerfCounter(103UI, CUInt(buffer.RowCount)) ' Add number of rows to "Rows Read" perfcounter

        If Me.EnableDataDump Then
            If Not (Me.EnableDataDump AndAlso Me.ComponentMetaData.InputCollection.Item(0).InputColumnCollection.Count = 0) Then ' Only if there are no input columns, don't access Input buffers - throws an invalid call to GetBuffer exception.
                ' The header takes names by the same index i from the input column collection. It
                ' lines up with the data because each buffer column is found by lineage ID.
                Dim in1 As IDTSInput100 = Me.ComponentMetaData.InputCollection.Item(0)
                ' Buffer column order need not follow the input collection order, so each input
                ' column is located by lineage ID; for input columns A and B held at buffer
                ' positions 3 and 0, bufferColIndexes becomes {3, 0}.
                bufferColCount = in1.InputColumnCollection.Count
                ReDim bufferColIndexes(bufferColCount - 1)
                For c As Integer = 0 To bufferColCount - 1
                    bufferColIndexes(c) = BufferManager.FindColumnByLineageID(in1.Buffer, in1.InputColumnCollection.Item(c).LineageID)
                Next
                Try
                    While buffer.NextRow()
                        ' rowCount is zero only before the first row of the run is written, so
                        ' with three buffers of two rows each the header is written once, ahead of
                        ' row one.
                        If rowCount = 0 AndAlso Me.AddDumpFileHeader Then
                            WriteHeaderToFile(buffer)
                        End If
                        rowCount = rowCount + 1
                        WriteBufferToFile(buffer)
                    End While
                Catch es As Exception
                    ' Closing the writer before rethrowing flushes the rows already written and
                    ' releases the file.
                    Me.CleanupRes()
                    Throw es
                End Try
                ' The last buffer closes the file right away; PostExecute calls CleanupRes again
                ' afterwards.
                If buffer.EndOfRowset Then
                    Me.CleanupRes()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no writer was opened; otherwise closes and disposes it, which also flushes
    ''' pending text.
    ''' </summary>
    Public Sub CleanupRes()
        If stream IsNot Nothing Then
            stream.Close()
            stream.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Names are joined with the column separator only between columns and followed by the row
    ''' separator; columns Id and Name with a comma and CR LF give the line Id,Name followed by CR
    ''' LF.
    ''' </summary>
    Private Sub WriteHeaderToFile(ByVal buffer As PipelineBuffer)
        For i As Integer = 0 To bufferColCount - 1 Step 1
            stream.Write(ComponentMetaData.InputCollection.Item(0).InputColumnCollection.Item(i).Name)
            If i < bufferColCount - 1 Then stream.Write(Me.ColumnSeperator)
        Next
        stream.Write(Me.RowSeperator)
    End Sub

    Private Sub WriteBufferToFile(ByVal buffer As PipelineBuffer)
        For i As Integer = 0 To bufferColCount - 1 Step 1
            ' Each value is written through StreamWriter.Write(Object) as its text form, with no
            ' quoting or escaping, so a value that contains the separator is not set apart from
            ' its neighbours.
            stream.Write(buffer.Item(bufferColIndexes(i)))
            If i < bufferColCount - 1 Then stream.Write(Me.ColumnSeperator)
        Next
        stream.Write(Me.RowSeperator)
    End Sub
#End Region

End Class
End Namespace
