' Implements a data flow source that downloads messages from an email account through an acquired
' mail connection and emits one row per message on a single output. ProvideComponentProperties
' builds the custom properties and the eleven-column output. PerformUpgrade adds the properties
' and columns that newer versions expect to packages saved by older ones. At run time
' AcquireConnections must supply the connection before PreExecute runs. PreExecute reads the
' properties, maps column names to buffer indexes and loads the per-column filters. PrimeOutput
' then fetches the mail with those filters, fills the buffer, optionally stores the message
' objects in a variable and writes the session log.
Imports System
Imports System.Collections.Generic

Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.TaskFactory.EmailConnectionManager
Imports ZENMEFEN.TaskFactory.EmailIncomingConnectionManager
Imports System.IO
Imports ZENMEFEN.TaskFactory.ComponentUtilities
Imports ZENMEFEN.ExpressionEngine
Imports ZENMEFEN.ExpressionEngine.ExpressionEvaluation
Imports System.Text.RegularExpressions

Namespace EmailSource
    ''' <summary>
    ''' CurrentVersion here is read back by PerformUpgrade through reflection, so raising it needs a
    ''' matching upgrade step for packages at the old version.
    ''' </summary>
    <DtsPipelineComponent(DisplayName:="TF Email Source", _
     Description:="Provides the messages from a pop3 or IMAP email account", _
     IconResource:="ZENMEFEN.TaskFactory.EmailSource.ico", _
     CurrentVersion:=6, ComponentType:=ComponentType.SourceAdapter, _
     UITypeName:="ZENMEFEN.TaskFactory.EmailSource.UI.EmailSourceUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39")> _
    Public Class EmailSourceAdapter
        Inherits BasePipelineComponent

#Region " Private Attributes "

        ''' <summary>
        ''' Set only in AcquireConnections. It stays Nothing if the connection manager property is
        ''' empty or the acquire returns Nothing. PreExecute and PrimeOutput both dereference it, so
        ''' it must be set before they run.
        ''' </summary>
        Private _mConnectionManager As BaseMailConnection
        ''' <summary>
        ''' Maps each output column name to its buffer column index and is rebuilt in PreExecute.
        ''' PrimeOutput indexes it by fixed names, so Body, Subject and the other unguarded names
        ''' must exist, or every row fails in the per-message Try and is dropped with a warning.
        ''' </summary>
        Private _mBufferLookup As Dictionary(Of String, Integer)
        ''' <summary>
        ''' Holds parsed filters keyed by column name, only for columns whose Filter property is
        ''' non-empty. The whole dictionary is handed to GetEmail.
        ''' </summary>
        Private _mColumnFilters As Dictionary(Of String, EmailColumnFilter)
        ''' <summary>
        ''' Stays Nothing when AttachmentsSaveToDirectory is blank, and that Nothing is what
        ''' GetEmail receives.
        ''' </summary>
        Private _mAttachmentsDirectory As String = Nothing
        ''' <summary>
        ''' Set when the component name ends with "--DEBUG". It enables progress messages and puts
        ''' full exception text (ToString instead of Message) into warnings and errors.
        ''' </summary>
        Private _mDebugMode As Boolean = False
        ''' <summary>
        ''' Name of the package variable that receives the list of message objects whose rows were
        ''' added. Empty means no variable is written.
        ''' </summary>
        Private _mMessageIDsVariable As String = String.Empty
        ''' <summary>
        ''' When non-empty, PrimeOutput turns on the connection's session log and writes it to this
        ''' path at the end.
        ''' </summary>
        Private _mLogFilePath As String = String.Empty
        ''' <summary>
        ''' Passed unchanged to GetEmail. It stays empty when the property is blank.
        ''' </summary>
        Private _mFilterDelimeter As String = String.Empty

#End Region

#Region " Component Rules "

        ''' <summary>
        ''' Adds Email Columns Input and Output
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub ProvideComponentProperties()
            ' The base call runs first. The runtime connections, inputs and outputs are then
            ' cleared and rebuilt, so a second call leaves exactly one fresh output.
            MyBase.ProvideComponentProperties()

            'Reset component
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            'Name component
            ComponentMetaData.UsesDispositions = True
            ' Dispositions are enabled so the columns can carry the error and truncation
            ' dispositions that AddOutputColumn sets.
            ComponentMetaData.Name = "TF Email Source"

            'Apply custom properties

            Dim connectionManagerConnectionProperty As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.New()
            ' AcquireConnections looks up this runtime connection by the name EmailConnection, so
            ' the two strings must match.
            connectionManagerConnectionProperty.Name = "EmailConnection"
            connectionManagerConnectionProperty.Description = "Connection to the email account"

            ' Validate reports the component broken while this property has no value, and
            ' AcquireConnections skips acquisition while it is empty.
            Dim connectionManagerProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New()
            connectionManagerProperty.Name = "EmailConnectionManager"
            connectionManagerProperty.Description = "Connection manager used to communicate with an email account"
            connectionManagerProperty.Value = ""

            Dim attachmentsSaveToDirPropErty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New
            attachmentsSaveToDirPropErty.Name = "AttachmentsSaveToDirectory"
            ' CPET_NOTIFY lets the directory be supplied by a property expression.
            attachmentsSaveToDirPropErty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            attachmentsSaveToDirPropErty.Description = "The directory where the attachments of emails are saved."
            attachmentsSaveToDirPropErty.Value = String.Empty

            Dim messageIDsVariableProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection.New
            ' PreExecute copies this value into _mMessageIDsVariable, and PrimeOutput writes the
            ' message list to the variable it names.
            messageIDsVariableProperty.Name = "MessagesVariable"
            messageIDsVariableProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            messageIDsVariableProperty.Description = "Use this variable to store the variable that will store the messages that will be deleted using the Email Source Delete Mail task."
            messageIDsVariableProperty.Value = String.Empty

            SharedMethods.CreateCustomProperty(ComponentMetaData, "LogFilePath", "The path to create a session log file", _
                                               String.Empty, "", True)

            SharedMethods.CreateCustomProperty(ComponentMetaData, "FilterDelimeter", "Set this value to enable the delimited filter search", _
                                              String.Empty, "", True)

            ' Leaves no input and exactly one output, which PreExecute and PerformUpgrade address
            ' as OutputCollection(0).
            ComponentMetaData.InputCollection.RemoveAll()
            ComponentMetaData.OutputCollection.RemoveAll()

            AddEmailColumnsOutput()

            'Apply backwards compatibility
            SetComponentVersion()
        End Sub

        ''' <summary>
        ''' Sets backward compatibility levels.  For ever new change there should be a new version and the version histroy comment should be updated.
        ''' </summary>
        ''' <param name="pipelineVersion"></param>
        ''' <remarks></remarks>
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            ' Reads CurrentVersion from the DtsPipelineComponent attribute on the runtime type.
            ' For example, a version 3 package with CurrentVersion 6 runs the <=3, <=4 and <=5
            ' steps and ends stamped 6.
            Dim CurrentVersion As Integer = (CType(CType(Attribute.GetCustomAttribute(Me.GetType, GetType(Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute), False), Object), Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute)).CurrentVersion
            If ComponentMetaData.Version < CurrentVersion Then
                'Upgrade Version 3
                If ComponentMetaData.Version <= 2 Then
                    ' Upgraded packages get this property with an empty description, unlike newly
                    ' created components.
                    SharedMethods.CreateCustomProperty(ComponentMetaData, "MessagesVariable", _
                                                  String.Empty, String.Empty, "", True)

                    'Upgrade Version 2
                    If ComponentMetaData.Version <= 1 Then
                        SharedMethods.CreateCustomProperty(ComponentMetaData, "AttachmentsSaveToDirectory", _
                                                          String.Empty, String.Empty, "", True)
                    End If
                End If

                'Upgrade Version 4
                If ComponentMetaData.Version <= 3 Then
                    SharedMethods.CreateCustomProperty(ComponentMetaData, "LogFilePath", _
                                              String.Empty, String.Empty, "", True)

                    SharedMethods.CreateCustomProperty(ComponentMetaData, "FilterDelimeter", "Set this value to enable the delimited filter search", _
                                                      String.Empty, "", True)
                End If

                'Upgrade Version 5
                If ComponentMetaData.Version <= 4 Then
                    'Add MessageID column if it doesn't exist
                    Dim objTemp As IDTSOutputColumn100 = Nothing
                    ' A failed lookup leaves objTemp as Nothing, which is the signal to add the
                    ' column. A package that already has MessageID keeps its existing column.
                    Try
                        objTemp = ComponentMetaData.OutputCollection(0).OutputColumnCollection("MessageID")
                    Catch
                    End Try
                    If objTemp Is Nothing Then
                        AddOutputColumn(ComponentMetaData.OutputCollection(0), "MessageID", _
                                DataType.DT_STR, 50, 0, 0, 1252)
                    End If

                End If

                ' Version 6 marks the output as having side effects, as new components do, so the
                ' data flow keeps the component even when nothing downstream reads its columns.
                If ComponentMetaData.Version <= 5 Then
                    ComponentMetaData.OutputCollection(0).HasSideEffects = True
                End If
            End If

            ' The stamp is written even when no step ran, so a stored version higher than
            ' CurrentVersion is also set to CurrentVersion.
            ComponentMetaData.Version = CurrentVersion
        End Sub

#End Region

#Region " Output Creation Rules "

        ''' <summary>
        ''' Adds Email Columns output
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub AddEmailColumnsOutput()
            Dim output As IDTSOutput100 = Me.ComponentMetaData.OutputCollection.New()
            output.Name = "Email Columns"
            ' External metadata is not used, because the column set is fixed by this component
            ' rather than read from a source schema.
            output.ExternalMetadataColumnCollection.IsUsed = False
            output.HasSideEffects = True

            ' The NTEXT bodies have no length limit. The string columns are 4000 characters in
            ' code page 1252, except MessageID at 50. Column order only affects display, because
            ' PreExecute maps columns by name.
            AddOutputColumn(output, "Body", DataType.DT_NTEXT, 0, 0, 0, 0)
            AddOutputColumn(output, "BodyHTML", DataType.DT_NTEXT, 0, 0, 0, 0)
            AddOutputColumn(output, "Subject", DataType.DT_STR, 4000, 0, 0, 1252)
            AddOutputColumn(output, "FromEmail", DataType.DT_STR, 4000, 0, 0, 1252)
            AddOutputColumn(output, "DateSent", DataType.DT_DATE, 0, 0, 0, 0)
            AddOutputColumn(output, "To", DataType.DT_STR, 4000, 0, 0, 1252)
            AddOutputColumn(output, "Size", DataType.DT_I4, 0, 0, 0, 0)
            AddOutputColumn(output, "Priority", DataType.DT_I4, 0, 0, 0, 0)
            AddOutputColumn(output, "Attachments", DataType.DT_STR, 4000, 0, 0, 1252)
            AddOutputColumn(output, "RelatedItems", DataType.DT_STR, 4000, 0, 0, 1252)
            AddOutputColumn(output, "MessageID", DataType.DT_STR, 50, 0, 0, 1252)
        End Sub

        ''' <summary>
        ''' Lets the designer change a column's type, length, precision, scale and code page. The
        ''' values are applied to the column as given.
        ''' </summary>
        Public Overrides Sub SetOutputColumnDataTypeProperties(ByVal outputId As Integer, ByVal outputColumnId As Integer, ByVal dataType As DataType, ByVal length As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal codePage As Integer)
            ComponentMetaData.OutputCollection.GetObjectByID(outputId).OutputColumnCollection.GetObjectByID(outputColumnId).SetDataTypeProperties(dataType, length, precision, scale, codePage)
        End Sub

        ''' <summary>
        ''' Adds an IDTSOutputColumn100 to the specified IDTSOutput100.
        ''' </summary>
        ''' <param name="output">Output where a column is added.</param>
        ''' <param name="name">Name of the column.</param>
        ''' <param name="dataType">Data type of the column.</param>
        ''' <param name="length">Length of the output column.</param>
        ''' <param name="precision">Precision of the output column.</param>
        ''' <param name="scale">Scale of the output column.</param>
        ''' <remarks></remarks>
        Private Shared Sub AddOutputColumn(ByVal output As IDTSOutput100, ByVal name As String, ByVal dataType As DataType, ByVal length As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal codePage As Integer)

            Dim newColumn As IDTSOutputColumn100 = output.OutputColumnCollection.New
            newColumn.SetDataTypeProperties(dataType, length, precision, scale, codePage)
            ' Error and truncation on any column fail the component rather than redirecting the
            ' row.
            newColumn.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
            newColumn.TruncationRowDisposition = DTSRowDisposition.RD_FailComponent
            newColumn.Name = name

            ' The Filter property holds the filter XML that PreExecute parses. An empty value
            ' means the column adds no filter.
            Dim objFilterProperty As IDTSCustomProperty100 = newColumn.CustomPropertyCollection.New()
            objFilterProperty.Name = "Filter"
            objFilterProperty.Description = "The filter used for this email column"
            objFilterProperty.Value = String.Empty

            Dim columnUsage As IDTSCustomProperty100 = newColumn.CustomPropertyCollection.New
            columnUsage.Name = "UseInOutput"
            columnUsage.Description = "Property to determine if the column will be part of the output"
            ' New columns default to being part of the output.
            columnUsage.Value = True

        End Sub

#End Region

#Region " Validation "

        ''' <summary>
        ''' Performs Validatiion during package validation
        ''' </summary>
        ''' <returns>DTS Validation Status</returns>
        ''' <remarks></remarks>
        Public Overrides Function Validate() As DTSValidationStatus
            ' The license check runs before any property check.
            Licensing.CheckLicense("IsEmailSourceEnabled")
            ' A missing connection manager fires error 9 and stops validation here, so the base
            ' Validate does not run in that case.
            If Not SharedMethods.DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection("EmailConnectionManager")) Then
                ComponentMetaData.FireError(9, ComponentMetaData.Name, _
                    "Please select an email connection manager.", "", 0, False)

                ' VS_ISBROKEN asks the user to fix a setting instead of prompting a metadata
                ' rebuild.
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            Return MyBase.Validate()
        End Function

#End Region

#Region " Pre and Post Execution "

        ''' <summary>
        ''' Handles the connection's NonCriticalErrorThrown event, raising each such message as an
        ''' information event so it neither warns nor fails the run.
        ''' </summary>
        Private Sub HandleNonCriticalErrors(ByVal message As String)
            ComponentMetaData.FireInformation(0, ComponentMetaData.Name, message, "", 0, False)
        End Sub

        ''' <summary>
        ''' Looks up IDTSOutputColumn100.LineageID for Email Columns and Stores it for later use.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub PreExecute()
            MyBase.PreExecute()

            ' The suffix check is case-sensitive, so "--debug" does not enable debug mode.
            If ComponentMetaData.Name.EndsWith("--DEBUG", StringComparison.InvariantCulture) Then
                _mDebugMode = True
            End If

            'Catch non fatal error messages
            AddHandler CType(_mConnectionManager, IIncomingMailConnection).NonCriticalErrorThrown, AddressOf HandleNonCriticalErrors

            ' Both dictionaries are recreated on each execution so entries from a previous run do
            ' not carry over.
            _mBufferLookup = New Dictionary(Of String, Integer)
            _mColumnFilters = New Dictionary(Of String, EmailColumnFilter)

            Dim attachmentsDirectoryProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("AttachmentsSaveToDirectory")
            If Not attachmentsDirectoryProperty Is Nothing Then
                ' A blank value leaves the field at its initial value. The same pattern applies to
                ' the three properties that follow.
                If attachmentsDirectoryProperty.Value.ToString().Length > 0 Then
                    _mAttachmentsDirectory = attachmentsDirectoryProperty.Value.ToString()
                End If
            End If

            'Check if use messageIDs to delete mail is used
            Dim messageIDVariableProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("MessagesVariable")
            If Not messageIDVariableProperty Is Nothing Then
                If messageIDVariableProperty.Value.ToString().Length > 0 Then
                    ' The variable name is converted with the invariant culture.
                    _mMessageIDsVariable = Convert.ToString(messageIDVariableProperty.Value, System.Globalization.CultureInfo.InvariantCulture)
                End If
            End If

            Dim logFilePathProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("LogFilePath")
            If Not logFilePathProperty Is Nothing Then
                If logFilePathProperty.Value.ToString().Length > 0 Then
                    _mLogFilePath = logFilePathProperty.Value.ToString()
                End If
            End If

            Dim filterDelimeterProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("FilterDelimeter")
            If Not filterDelimeterProperty Is Nothing Then
                If filterDelimeterProperty.Value.ToString().Length > 0 Then
                    _mFilterDelimeter = filterDelimeterProperty.Value.ToString()
                End If
            End If

            ' Every output column gets a buffer index, filtered or not. Dictionary.Add throws if
            ' two columns share a name.
            For Each outputColumn As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                _mBufferLookup.Add(outputColumn.Name, BufferManager.FindColumnByLineageID(ComponentMetaData.OutputCollection(0).Buffer, outputColumn.LineageID))
                Dim filter As String = outputColumn.CustomPropertyCollection("Filter").Value.ToString()

                If Not filter Is Nothing AndAlso filter.Length > 0 Then
                    Dim columnFilter As New EmailColumnFilter

                    ' The filter object parses the XML first, then variable substitution rewrites
                    ' its FilterText.
                    columnFilter.LoadColumnFilterFromXML(filter)

                    columnFilter = ReplaceVariablesInFilterText(columnFilter)

                    _mColumnFilters.Add(outputColumn.Name, columnFilter)
                End If
            Next
        End Sub

        Private Function ReplaceVariablesInFilterText(ByVal columnFilter As EmailColumnFilter) As EmailColumnFilter
            Dim filterText As String = columnFilter.FilterText
            If filterText.Contains("@@") Then
                Dim regex As New Regex("@@([a-zA-Z0-9_]+)(\s|$)")
                Dim variableName As String = regex.Match(filterText).Groups(1).Captures(0).Value

                ' If the variable lookup fails, an error is fired and execution stops.
                Try
                    Dim variableValue As Object = GetVariableValue(variableName)

                    columnFilter.FilterText = regex.Replace(filterText, Function(m As Match) GetVariableValue(m.Groups(1).Value).ToString() & m.Groups(2).Value)
                Catch ex As Exception
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, "Could not resolve the variables in the filter: " & ex.Message, "", 0, False)
                    Throw
                End Try
            End If
            Return columnFilter
        End Function

        ''' <summary>
        ''' Reads in email messages and loads into the pipeline as data rows
        ''' </summary>
        ''' <param name="outputs">Number of outputs</param>
        ''' <param name="outputIDs">Array of outputs</param>
        ''' <param name="buffers">Array of buffers</param>
        ''' <remarks></remarks>
        Public Overrides Sub PrimeOutput(ByVal outputs As Integer, ByVal outputIDs() As Integer, ByVal buffers() As PipelineBuffer)
            ' The component has one output, so the first buffer is the only one.
            Dim buffer As PipelineBuffer = buffers(0)

            Try
                If _mDebugMode Then
                    ComponentMetaData.FireInformation(0, ComponentMetaData.Name, "DEBUG (PrimeOutput): Download Messages", "", 0, False)
                End If
                ' Session logging must be switched on before GetEmail so that the download is
                ' recorded.
                _mConnectionManager.KeepSessionLog = Not String.IsNullOrEmpty(_mLogFilePath)
                'Download Email Messages
                Dim emailMessages As IList(Of EmailMessage) = CType(_mConnectionManager, IIncomingMailConnection).GetEmail(_mColumnFilters, _
                                                                                                                          _mAttachmentsDirectory, _
                                                                                                                          _mFilterDelimeter)
                If _mDebugMode Then
                    ComponentMetaData.FireInformation(0, ComponentMetaData.Name, _
                                                      "DEBUG (PrimeOutput): Finished Downloading Messages", "", 0, False)
                End If
                ' Collects the underlying message objects only for rows that were fully written. A
                ' message whose row fails is left out.
                Dim messageList As New List(Of Chilkat.Email)

                ' A failure on one message is reported as a warning and the loop continues, so
                ' one bad email does not stop the rest.
                For Each message As EmailMessage In emailMessages
                    ' Tracks whether AddRow succeeded, so the catch removes only a row this
                    ' iteration created and no half-filled row reaches downstream.
                    Dim rowAdded As Boolean = False
                    Try
                        buffer.AddRow()
                        rowAdded = True

                        buffer.SetString(_mBufferLookup("Body"), message.Body)
                        buffer.SetString(_mBufferLookup("BodyHTML"), message.BodyHTML)
                        buffer.SetString(_mBufferLookup("Subject"), message.Subject)
                        buffer.SetString(_mBufferLookup("FromEmail"), message.From)
                        ' The local-time form of the sent date is what goes into DateSent.
                        buffer.SetDateTime(_mBufferLookup("DateSent"), message.EmailDateLocal)
                        buffer.SetString(_mBufferLookup("To"), message.MessageTo)

                        buffer.SetInt32(_mBufferLookup("Priority"), message.Priority)
                        buffer.SetInt32(_mBufferLookup("Size"), message.Size)
                        ' Attachment names are joined with semicolons. A message with no
                        ' attachment list passes Nothing.
                        buffer.SetString(_mBufferLookup("Attachments"), ConvertListToSemiColonDelimted(message.Attachments))

                        ' RelatedItems and MessageID are written only if the output has those
                        ' columns, so an output without them still loads.
                        If _mBufferLookup.ContainsKey("RelatedItems") Then
                            buffer.SetString(_mBufferLookup("RelatedItems"), ConvertListToSemiColonDelimted(message.RelatedItems))
                        End If

                        If _mBufferLookup.ContainsKey("MessageID") Then
                            buffer.SetString(_mBufferLookup("MessageID"), message.MessageID)
                        End If

                        ' This cast failing also lands in the catch, so the row is removed and the
                        ' message is skipped.
                        messageList.Add(CType(message.OriginalMessage, Chilkat.Email))

                    Catch ex As Exception
                        ' Removes this message's row and then reports a warning, so the loop goes
                        ' on to the next message.
                        If rowAdded Then buffer.RemoveRow()
                        If Not _mDebugMode Then
                            ComponentMetaData.FireWarning(0, ComponentMetaData.Name, _
                        "DEBUG (PrimeOutput): Could not download email: " & ex.Message, "", 0)
                        Else
                            ComponentMetaData.FireWarning(0, ComponentMetaData.Name, _
                        "DEBUG (PrimeOutput): Could not download email: " & ex.ToString, "", 0)
                        End If

                    End Try
                Next

                ' The variable is written only after the loop finishes. If an exception reaches
                ' the outer catch first, it is never set.
                If _mMessageIDsVariable.Length > 0 Then
                    SetVariable(_mMessageIDsVariable, messageList)
                End If

            Catch ex As Exception
                ' Failures outside the per-message loop, such as the download or the variable
                ' write, fire an error but are not rethrown.
                If Not _mDebugMode Then
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, _
                       "DEBUG (PrimeOutput): An error occurred during processing email: " & ex.Message, "", 0, False)
                Else
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, _
                       "DEBUG (PrimeOutput): An error occurred during processing email: " & ex.ToString, "", 0, False)
                End If
            Finally
                'Rowset is completed
                buffer.SetEndOfRowset()
                ' The Finally ends the rowset so downstream components finish even when the
                ' download fails. The log is then written whether or not processing succeeded.
                If Not String.IsNullOrEmpty(_mLogFilePath) Then
                    WriteLogFile(_mLogFilePath, _mConnectionManager.SessionLog)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' File.CreateText overwrites an existing file, so each run replaces the previous log. A
        ''' write failure fires an error but does not throw.
        ''' </summary>
        Private Sub WriteLogFile(ByVal filePath As String, sessionLog As String)
            Try
                Using sw As StreamWriter = File.CreateText(filePath)
                    sw.Write(sessionLog)
                End Using
            Catch ex As Exception
                If Not _mDebugMode Then
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, _
                                                            "DEBUG (PrimeOutput): An error occurred writing the log file: " & ex.Message, "", 0, False)
                Else
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, _
                                                           "DEBUG (PrimeOutput): An error occurred writing the log file: " & ex.ToString, "", 0, False)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Closes connection to mail server
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub PostExecute()
            ' Only reports the call in debug mode and then defers to the base implementation.
            If _mDebugMode Then
                ComponentMetaData.FireInformation(0, ComponentMetaData.Name, _
                    "PostExecute called", "", 0, False)
            End If
            MyBase.PostExecute()
        End Sub

        ''' <summary>
        ''' Joins the dictionary's values in enumeration order with ";" and ignores the integer
        ''' keys. For example, {1:"a.pdf", 2:"b.txt"} gives "a.pdf;b.txt". An empty dictionary gives
        ''' an empty string, and Nothing gives Nothing.
        ''' </summary>
        Private Shared Function ConvertListToSemiColonDelimted(ByVal list As Dictionary(Of Integer, String)) As String
            If Not list Is Nothing Then
                Dim sb As String = String.Empty
                For Each s As String In list.Values
                    If sb.Length > 0 Then
                        sb += ";"
                    End If

                    sb += s
                Next

                Return sb

            Else
                Return Nothing
            End If

        End Function

#End Region

#Region " Connection Manager "

        ''' <summary>
        ''' Acquires connection to email account
        ''' </summary>
        ''' <param name="transaction">Transaction object</param>
        ''' <remarks></remarks>
        Public Overrides Sub AcquireConnections(ByVal transaction As Object)
            ' Acquires only when EmailConnectionManager has a value; otherwise _mConnectionManager
            ' keeps whatever it held. CType throws InvalidCastException if the acquired object is
            ' not a BaseMailConnection.
            Dim connectionManagerProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("EmailConnectionManager")
            If Not connectionManagerProperty.Value Is Nothing Then
                If connectionManagerProperty.Value.ToString().Length > 0 Then
                    Dim connectionManagerObject As Object = GetConnectionManager("EmailConnection").AcquireConnection(transaction)
                    If Not connectionManagerObject Is Nothing Then
                        _mConnectionManager = CType(connectionManagerObject, BaseMailConnection)
                    End If
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
