' Implements a pipeline source component that reads messages from a POP3 or IMAP account through
' an email connection manager and emits one row per message. At design time it builds a single
' output with eleven fixed columns. Each column carries Filter and UseInOutput custom properties,
' and the component has its own properties. PerformUpgrade adds whatever older saved versions
' lack. At run time, AcquireConnections sets m_EmailConnection before PreExecute subscribes to it
' and maps column names to buffer indexes and parsed filters. PrimeOutput then downloads the
' messages, writes the rows, can store the source messages in a variable, and can write a session
' log.
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.IO
Imports ZENMEFEN.TaskFactory.EmailConnectionManager
Imports Chilkat
Imports DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType

Namespace EmailSource

    <Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponent(DisplayName:="TF Email Source", ComponentType:=Microsoft.SqlServer.Dts.Pipeline.ComponentType.SourceAdapter _
    , IconResource:="ZENMEFEN.TaskFactory.EmailSource.ico" _
    , Description:="Provides the messages from a pop3 or IMAP email account" _
    , CurrentVersion:=6 _
    , UITypeName:="ZENMEFEN.TaskFactory.EmailSource.UI.EmailSourceUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39")> _
    Public Class EmailSourceAdapter
        Inherits BasePipelineComponent

        ''' <summary>
        ''' Set in AcquireConnections. PreExecute and PrimeOutput cast it to IIncomingMailConnection
        ''' to subscribe to its event and to download mail.
        ''' </summary>
        Private m_EmailConnection As BaseMailConnection
        ''' <summary>
        ''' Maps each output column name to its buffer column index. PreExecute fills it, and
        ''' PrimeOutput addresses every column through it by name.
        ''' </summary>
        Private m_DictionaryColumns As Dictionary(Of String, Integer)
        ''' <summary>
        ''' Holds parsed filters keyed by column name, only for columns whose Filter property has
        ''' text. The whole dictionary is handed to GetEmail.
        ''' </summary>
        Private m_DictionaryFilters As Dictionary(Of String, EmailColumnFilter)
        ''' <summary>
        ''' Stays Nothing unless the AttachmentsSaveToDirectory property has text, and that Nothing
        ''' or path is what GetEmail receives.
        ''' </summary>
        Private m_AttachmentsSaveToDirectory As String = Nothing
        ''' <summary>
        ''' Becomes True when the component name ends with "--DEBUG". It adds information events and
        ''' puts full exception text, including the stack trace, into reported messages.
        ''' </summary>
        Private m_IsDebug As Boolean = False
        ''' <summary>
        ''' While empty, PrimeOutput writes no variable.
        ''' </summary>
        Private m_MessagesVariableName As String = String.Empty
        ''' <summary>
        ''' While empty, no session log is kept or written. When set, the file at this path is
        ''' overwritten after each PrimeOutput.
        ''' </summary>
        Private m_LogFilePath As String = String.Empty
        ''' <summary>
        ''' Passed to GetEmail unchanged. It is empty unless the FilterDelimeter property has text.
        ''' </summary>
        Private m_FilterDelimeter As String = String.Empty

#Region "Design Time Methods"

        ''' <summary>
        ''' Sets up the component at design time 
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()

            MyBase.ProvideComponentProperties()

            ' Existing runtime connections are cleared so that the one created below is the only
            ' entry. AcquireConnections finds it by the name "EmailConnection".
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
            ComponentMetaData.UsesDispositions = True
            ComponentMetaData.Name = "TF Email Source"

            'Also create a runtime connection manager for this task
            Dim conn As IDTSRuntimeConnection100
            conn = ComponentMetaData.RuntimeConnectionCollection.New()
            conn.Name = "EmailConnection"
            conn.Description = "Connection to the email account"

            'Need a custom property to store the name of the connection manager to use
            Dim propEmailConnectionMgr As IDTSCustomProperty100
            ' Holds the chosen connection manager's name. Validate fails while it is empty, and
            ' AcquireConnections skips acquiring when it is empty.
            propEmailConnectionMgr = ComponentMetaData.CustomPropertyCollection.New()
            propEmailConnectionMgr.Name = "EmailConnectionManager"
            propEmailConnectionMgr.Description = "Connection manager used to communicate with an email account"
            propEmailConnectionMgr.Value = ""

            'Need a property to store the path to put the attachments in
            Dim propAttachmentsSaveToDirectory As IDTSCustomProperty100
            propAttachmentsSaveToDirectory = ComponentMetaData.CustomPropertyCollection.New()
            propAttachmentsSaveToDirectory.Name = "AttachmentsSaveToDirectory"
            ' CPET_NOTIFY lets the property be set through a property expression, so the directory
            ' can come from a variable.
            propAttachmentsSaveToDirectory.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            propAttachmentsSaveToDirectory.Description = "The directory where the attachments of emails are saved."
            propAttachmentsSaveToDirectory.Value = String.Empty

            'Need a property to store which variable is assigned the messages downloaded
            Dim propMessagesVariable As IDTSCustomProperty100
            propMessagesVariable = ComponentMetaData.CustomPropertyCollection.New()
            propMessagesVariable.Name = "MessagesVariable"
            propMessagesVariable.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            propMessagesVariable.Description = "Use this variable to store the variable that will store the messages that will be deleted using the Email Source Delete Mail task."
            propMessagesVariable.Value = String.Empty

            'Need a property to store the log file path
            Dim logfilepath = SharedMethods.CreateCustomProperty(ComponentMetaData, "LogFilePath", "The path to create a session log file", String.Empty, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "FilterDelimeter", "Set this value to enable the delimited filter search", String.Empty, "", True)

            ' Inputs and outputs are cleared so CreateEmailOutput leaves exactly one output, which
            ' all runtime code addresses as OutputCollection(0).
            ComponentMetaData.InputCollection.RemoveAll()
            ComponentMetaData.OutputCollection.RemoveAll()

            CreateEmailOutput()

            SetComponentVersion()

        End Sub

        ''' <summary>
        ''' Adds what older saved metadata lacks, cumulatively. For example, a version 3 component
        ''' gets LogFilePath, FilterDelimeter, the MessageID column and HasSideEffects, but not
        ''' MessagesVariable or AttachmentsSaveToDirectory.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)

            'get the current component version
            Dim mycurrentVersion As Integer = DirectCast(Attribute.GetCustomAttribute(Me.GetType(), GetType(Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute), False), Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute).CurrentVersion

            ' CurrentVersion comes from the class attribute and is 6. Each check uses <=, so an
            ' older component falls into every later step as well.
            If ComponentMetaData.Version < mycurrentVersion Then

                If ComponentMetaData.Version <= 2 Then
                    Dim propMessagesVariable = SharedMethods.CreateCustomProperty(ComponentMetaData, "MessagesVariable", String.Empty, String.Empty, "", True)

                    ' Nested inside the version 2 check: version 1 or lower gets both properties,
                    ' while version 2 gets only MessagesVariable.
                    If ComponentMetaData.Version <= 1 Then
                        Dim propAttachmentsSaveToDirectory = SharedMethods.CreateCustomProperty(ComponentMetaData, "AttachmentsSaveToDirectory", String.Empty, String.Empty, "", True)
                    End If
                End If

                If ComponentMetaData.Version <= 3 Then
                    Dim logfilepath = SharedMethods.CreateCustomProperty(ComponentMetaData, "LogFilePath", String.Empty, String.Empty, "", True)
                    Dim delim = SharedMethods.CreateCustomProperty(ComponentMetaData, "FilterDelimeter", "Set this value to enable the delimited filter search", String.Empty, "", True)
                End If

                If ComponentMetaData.Version <= 4 Then
                    'check if message id column exists already
                    Dim outputmsgid As IDTSOutputColumn100 = Nothing
                    ' Indexing a missing column name throws. The empty Catch turns that into
                    ' Nothing, so the column is created only when it is absent and is never
                    ' duplicated.
                    Try
                        outputmsgid = ComponentMetaData.OutputCollection(0).OutputColumnCollection("MessageID")
                    Catch
                    End Try
                    If outputmsgid Is Nothing Then
                        ' Uses the same type, length and code page as CreateEmailOutput, so
                        ' upgraded and new components expose the same MessageID column.
                        CreateOutputColumn(ComponentMetaData.OutputCollection(0), "MessageID", DataType.DT_STR, 50, 0, 0, 1252)
                    End If
                End If

                ' With HasSideEffects set, the pipeline does not drop the component when nothing
                ' downstream consumes its output, so mail is still read.
                If ComponentMetaData.Version <= 5 Then ' update the sideEffects for the existing components
                    ComponentMetaData.OutputCollection(0).HasSideEffects = True
                End If

            End If

            ' Runs even when no step applied, so the stored version always ends at the current
            ' one.
            ComponentMetaData.Version = mycurrentVersion

        End Sub

        Private Sub CreateEmailOutput()

            'Create the output that contains all of the columns
            Dim mainOutput As IDTSOutput100 = ComponentMetaData.OutputCollection.New()
            mainOutput.Name = "Email Columns"
            ' Columns are fixed by this code rather than read from an external source, so no
            ' external metadata is kept.
            mainOutput.ExternalMetadataColumnCollection.IsUsed = False
            mainOutput.HasSideEffects = True

            'Build all of the columns
            CreateOutputColumn(mainOutput, "Body", DataType.DT_NTEXT, 0, 0, 0, 0)
            CreateOutputColumn(mainOutput, "BodyHTML", DataType.DT_NTEXT, 0, 0, 0, 0)
            ' Header text columns are DT_STR of length 4000 with code page 1252. Body and BodyHTML
            ' are DT_NTEXT with no length.
            CreateOutputColumn(mainOutput, "Subject", DataType.DT_STR, 4000, 0, 0, 1252)
            CreateOutputColumn(mainOutput, "FromEmail", DataType.DT_STR, 4000, 0, 0, 1252)
            CreateOutputColumn(mainOutput, "DateSent", DataType.DT_DATE, 0, 0, 0, 0)
            CreateOutputColumn(mainOutput, "To", DataType.DT_STR, 4000, 0, 0, 1252)
            CreateOutputColumn(mainOutput, "Size", DataType.DT_I4, 0, 0, 0, 0)
            CreateOutputColumn(mainOutput, "Priority", DataType.DT_I4, 0, 0, 0, 0)
            CreateOutputColumn(mainOutput, "Attachments", DataType.DT_STR, 4000, 0, 0, 1252)
            CreateOutputColumn(mainOutput, "RelatedItems", DataType.DT_STR, 4000, 0, 0, 1252)
            ' Length 50 here must match the column PerformUpgrade adds.
            CreateOutputColumn(mainOutput, "MessageID", DataType.DT_STR, 50, 0, 0, 1252)

        End Sub

        ''' <summary>
        ''' Applies whatever type, length and code page the designer requests, with no check, so a
        ''' user can widen or change a column directly.
        ''' </summary>
        Public Overrides Sub SetOutputColumnDataTypeProperties(ByVal outputId As Integer, ByVal outputColumnId As Integer, ByVal dataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByVal length As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal codePage As Integer)
            ComponentMetaData.OutputCollection.GetObjectByID(outputId).OutputColumnCollection.GetObjectByID(outputColumnId).SetDataTypeProperties(dataType, length, precision, scale, codePage)
        End Sub

        ''' <summary>
        ''' PreExecute reads the Filter property of every column in the output, so every column
        ''' created here must carry it.
        ''' </summary>
        Private Shared Sub CreateOutputColumn(ByVal output As IDTSOutput100, ByVal name As String, ByVal dataType As DataType, _
            ByVal length As Integer, ByVal precision As Integer, _
            ByVal scale As Integer, ByVal codePage As Integer)


            'Output Columns
            Dim outputCol As IDTSOutputColumn100 = output.OutputColumnCollection.New()
            outputCol.SetDataTypeProperties(dataType, length, precision, scale, codePage)
            ' Errors and truncation fail the component instead of redirecting rows, since no error
            ' output exists. A value longer than its column, say a 5000-character subject, stops
            ' execution.
            outputCol.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
            outputCol.TruncationRowDisposition = DTSRowDisposition.RD_FailComponent
            outputCol.Name = name

            Dim filterProperty As IDTSCustomProperty100
            filterProperty = outputCol.CustomPropertyCollection.New()
            filterProperty.Name = "Filter"
            filterProperty.Description = "The filter used for this email column"
            filterProperty.Value = String.Empty

            Dim UseInOutput As IDTSCustomProperty100
            UseInOutput = outputCol.CustomPropertyCollection.New()
            UseInOutput.Name = "UseInOutput"
            UseInOutput.Description = "Property to determine if the column will be part of the output"
            UseInOutput.Value = True

        End Sub

#End Region

        Public Overrides Function Validate() As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus

            ' The license check runs before any metadata check.
            Licensing.CheckLicense("IsEmailSourceEnabled")

            ' An empty connection manager name returns VS_ISBROKEN with error code 9 before base
            ' validation runs.
            If Not SharedMethods.DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection("EmailConnectionManager")) Then
                ComponentMetaData.FireError(9, ComponentMetaData.Name, "Please select an email connection manager.", "", 0, False)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            Return MyBase.Validate()
        End Function
#Region "Runtime Methods"

        ''' <summary>
        ''' Reports a non-critical connection error as an information event, so processing continues
        ''' instead of failing.
        ''' </summary>
        Private Sub BaseMailConnection_NonCriticalErrorThrown(message As String)
            ComponentMetaData.FireInformation(0, ComponentMetaData.Name, message, "", 0, False)
        End Sub


        ''' <summary>
        ''' Pre-Excecute Task
        ''' </summary>
        Public Overrides Sub PreExecute()

            MyBase.PreExecute()

            'component debugging
            If ComponentMetaData.Name.EndsWith("--DEBUG", StringComparison.InvariantCulture) Then
                ' The comparison is case-sensitive. For example, a component named "Mail--DEBUG"
                ' enables debugging, but "Mail--debug" does not.
                m_IsDebug = True
            End If

            'Handle the case of a non-critical error being thrown to display the message in the UI while processing can continue
            AddHandler DirectCast(m_EmailConnection, IIncomingMailConnection).NonCriticalErrorThrown, AddressOf BaseMailConnection_NonCriticalErrorThrown


            'assume the outputs are set up appropriately 

            m_DictionaryColumns = New Dictionary(Of String, Integer)()

            ' Both dictionaries are rebuilt on every PreExecute, so a repeated execution does not
            ' hit duplicate keys in Add.
            m_DictionaryFilters = New Dictionary(Of String, EmailColumnFilter)

            Dim propertyAttachmentsSaveTo As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("AttachmentsSaveToDirectory")
            ' Each property is null-checked, and only non-empty text replaces the field's default,
            ' so a blank property leaves Nothing or String.Empty in place.
            If Not propertyAttachmentsSaveTo Is Nothing Then
                If propertyAttachmentsSaveTo.Value.ToString().Length > 0 Then
                    m_AttachmentsSaveToDirectory = propertyAttachmentsSaveTo.Value.ToString()
                End If
            End If

            Dim propertyMessagesVariable As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("MessagesVariable")
            If Not propertyMessagesVariable Is Nothing Then
                If propertyMessagesVariable.Value.ToString().Length > 0 Then
                    ' Converted with the invariant culture, so the variable name does not depend
                    ' on machine settings.
                    m_MessagesVariableName = Convert.ToString(propertyMessagesVariable.Value, System.Globalization.CultureInfo.InvariantCulture)
                End If
            End If

            Dim propLogFilePath As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("LogFilePath")
            If Not propLogFilePath Is Nothing Then
                If propLogFilePath.Value.ToString().Length > 0 Then
                    m_LogFilePath = propLogFilePath.Value.ToString()
                End If
            End If

            Dim propDelim As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("FilterDelimeter")
            If Not propDelim Is Nothing Then
                If propDelim.Value.ToString().Length > 0 Then
                    m_FilterDelimeter = propDelim.Value.ToString()
                End If
            End If

            ' Buffer order need not match column order, so each column's index is looked up by its
            ' lineage ID in the first output's buffer.
            For Each outputCol As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection

                'Add the output column and buffer position to the dictionary
                m_DictionaryColumns.Add(outputCol.Name, BufferManager.FindColumnByLineageID(ComponentMetaData.OutputCollection(0).Buffer, outputCol.LineageID))

                'Check to see if there is a filter to apply
                Dim filterText As String
                ' The Filter value is XML. It is parsed, @@ variable tokens are substituted, and
                ' the result is stored by column name, while an empty filter leaves the column out
                ' of m_DictionaryFilters.
                filterText = outputCol.CustomPropertyCollection("Filter").Value.ToString()
                If Not filterText Is Nothing Then
                    If filterText.Length > 0 Then
                        Dim filter As New EmailColumnFilter

                        filter.LoadColumnFilterFromXML(filterText)
                        filter = ResolveVariables(filter)

                        m_DictionaryFilters.Add(outputCol.Name, filter)
                    End If
                End If

            Next

        End Sub


        Private Function ResolveVariables(ByVal filter As EmailColumnFilter) As EmailColumnFilter
            Dim filterText As String = filter.FilterText

            ' Text without "@@" is returned unchanged, with no variable lookup.
            If filterText.Contains("@@") Then
                Dim regex As New System.Text.RegularExpressions.Regex("@@([a-zA-Z0-9_]+)(\s|$)")
                Dim variableName As String = regex.Match(filterText).Groups(1).Captures(0).Value

                Try
                    Dim value As Object = GetVariableValue(variableName)
                    ' The evaluator runs once per match, so several different variables in one
                    ' filter are each resolved. Group 2 re-appends the whitespace the pattern
                    ' consumed.
                    filter.FilterText = regex.Replace(filterText, Function(m As System.Text.RegularExpressions.Match) GetVariableValue(m.Groups(1).Value).ToString() & m.Groups(2).Value)
                Catch ex As Exception
                    ' The failure is reported as an error and then rethrown, so PreExecute fails
                    ' rather than running with an unresolved filter.
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, "Could not resolve the variables in the filter: " & ex.Message, "", 0, False)
                    Throw
                End Try
            End If
            Return filter
        End Function


        ''' <summary>
        ''' Downloads the email messages and creates a row for each message
        ''' </summary>
        Public Overrides Sub PrimeOutput(ByVal outputs As Integer, ByVal outputIDs As Integer(), ByVal buffers As PipelineBuffer())

            ' The component has a single output, so only the first buffer is used.
            Dim Buffer As PipelineBuffer = buffers(0)

            Try
                If m_IsDebug Then
                    ComponentMetaData.FireInformation(0, ComponentMetaData.Name, "DEBUG (PrimeOutput): Download Messages", "", 0, False)
                End If


                ' The connection keeps a session log only when a log path is configured, because
                ' that log is written in Finally.
                m_EmailConnection.KeepSessionLog = Not String.IsNullOrEmpty(m_LogFilePath)

                ' Filtering is done by GetEmail using the per-column filters, the attachment
                ' directory and the delimiter. This loop only turns the returned messages into
                ' rows.
                Dim Messages As IList(Of EmailMessage) = DirectCast(m_EmailConnection, IIncomingMailConnection).GetEmail(m_DictionaryFilters, m_AttachmentsSaveToDirectory, m_FilterDelimeter)

                If m_IsDebug Then
                    ComponentMetaData.FireInformation(0, ComponentMetaData.Name, "DEBUG (PrimeOutput): Finished Downloading Messages", "", 0, False)
                End If

                ' Collects the underlying Chilkat.Email objects, one for each message whose row
                ' was completed.
                Dim mailmessages = New List(Of Chilkat.Email)

                For Each msg In Messages

                    ' Tracks whether AddRow ran, so the Catch removes only a row this message
                    ' actually added.
                    Dim rowAdded As Boolean = False
                    ' A failing message is reported as a warning and the loop moves on to the
                    ' next one.
                    Try

                        'Add messages to pipeline
                        Buffer.AddRow()
                        rowAdded = True
                        ' Body through Attachments are looked up without a check, while
                        ' RelatedItems and MessageID are guarded with ContainsKey, so metadata
                        ' lacking those two columns still works.
                        Buffer.SetString(m_DictionaryColumns("Body"), msg.Body)
                        Buffer.SetString(m_DictionaryColumns("BodyHTML"), msg.BodyHTML)
                        Buffer.SetString(m_DictionaryColumns("Subject"), msg.Subject)
                        Buffer.SetString(m_DictionaryColumns("FromEmail"), msg.From)
                        Buffer.SetDateTime(m_DictionaryColumns("DateSent"), msg.EmailDateLocal)
                        Buffer.SetString(m_DictionaryColumns("To"), msg.MessageTo)
                        Buffer.SetInt32(m_DictionaryColumns("Priority"), msg.Priority)
                        Buffer.SetInt32(m_DictionaryColumns("Size"), msg.Size)
                        ' Attachment values are joined with ";" by Dictionary_To_String.
                        Buffer.SetString(m_DictionaryColumns("Attachments"), Dictionary_To_String(msg.Attachments))

                        If m_DictionaryColumns.ContainsKey("RelatedItems") Then
                            Buffer.SetString(m_DictionaryColumns("RelatedItems"), Dictionary_To_String(msg.RelatedItems))
                        End If

                        If m_DictionaryColumns.ContainsKey("MessageID") Then
                            Buffer.SetString(m_DictionaryColumns("MessageID"), msg.MessageID)
                        End If

                        ' Added after the row is built, so a message whose row fails is not
                        ' handed on to the variable.
                        mailmessages.Add(DirectCast(msg.OriginalMessage, Chilkat.Email))

                    Catch ex As Exception
                        If rowAdded Then
                            ' Removes the partly filled row, so a failed message produces no row
                            ' downstream.
                            Buffer.RemoveRow()
                        End If
                        ' A failed message becomes a warning and does not stop the loop. The debug
                        ' branch includes the full stack trace.
                        If Not m_IsDebug Then
                            ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "DEBUG (PrimeOutput): Could not download email: " & ex.Message, "", 0)
                        Else
                            ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "DEBUG (PrimeOutput): Could not download email: " & ex.ToString(), "", 0)
                        End If
                    End Try
                Next

                If m_MessagesVariableName.Length > 0 Then
                    ' The variable receives a List(Of Chilkat.Email), which may be empty when
                    ' every message failed or none matched.
                    SetVariable(m_MessagesVariableName, mailmessages)
                End If

            Catch ex As Exception
                ' Failures outside the per-message Try, such as the download itself, are reported
                ' as errors and not rethrown, so execution reaches Finally.
                If Not m_IsDebug Then
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, "DEBUG (PrimeOutput): An error occurred during processing email: " & ex.Message, "", 0, False)
                Else
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, "DEBUG (PrimeOutput): An error occurred during processing email: " & ex.ToString(), "", 0, False)
                End If

            Finally
                ' End of rowset is signalled in Finally, so downstream components always see the
                ' end of data, even after a failure.
                Buffer.SetEndOfRowset()
                If Not String.IsNullOrEmpty(m_LogFilePath) Then
                    ' The session log is written after the rowset closes, on success and on
                    ' failure alike.
                    WriteLogFile(m_LogFilePath, m_EmailConnection.SessionLog)
                End If
            End Try

        End Sub

        Private Sub WriteLogFile(path As String, contents As String)
            Try
                ' File.CreateText overwrites an existing file, so each run keeps only its own
                ' session log.
                Using sw As StreamWriter = File.CreateText(path)
                    sw.Write(contents)
                End Using
            Catch ex As Exception
                ' A write failure is reported as an error event and not thrown, so the rest of
                ' Finally still completes.
                If Not m_IsDebug Then
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, "DEBUG (PrimeOutput): An error occurred writing the log file: " & ex.Message, "", 0, False)
                Else
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, "DEBUG (PrimeOutput): An error occurred writing the log file: " & ex.ToString(), "", 0, False)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Post-Excecute Task
        ''' </summary>
        Public Overrides Sub PostExecute()

            ' Debug only: records that PostExecute was reached before base cleanup runs.
            If m_IsDebug Then
                ComponentMetaData.FireInformation(0, ComponentMetaData.Name, "PostExecute called", "", 0, False)
            End If
            MyBase.PostExecute()

        End Sub

        'Converts the .net dictionary to a string for output
        Private Shared Function Dictionary_To_String(ByVal myDictionary As Dictionary(Of Integer, String)) As String
            ' Joins the values in the dictionary's enumeration order with ";" and no trailing
            ' separator. For example, {1:"a.pdf", 2:"b.txt"} gives "a.pdf;b.txt". An empty
            ' dictionary gives "" and Nothing gives Nothing.
            If Not myDictionary Is Nothing Then

                Dim FileString As String = String.Empty
                For Each str As String In myDictionary.Values
                    If FileString.Length > 0 Then
                        FileString += ";"
                    End If
                    FileString += str
                Next

                Return FileString

            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Acquires only when EmailConnectionManager has text, through the runtime connection named
        ''' "EmailConnection". A Nothing result leaves m_EmailConnection unchanged, and DirectCast
        ''' throws if the object is not a BaseMailConnection.
        ''' </summary>
        Public Overrides Sub AcquireConnections(ByVal transaction As Object)
            Dim nameProperty As IDTSCustomProperty100
            nameProperty = ComponentMetaData.CustomPropertyCollection("EmailConnectionManager")

            If Not nameProperty.Value Is Nothing Then
                If nameProperty.Value.ToString.Length > 0 Then

                    Dim retValue As Object
                    retValue = GetConnectionManager("EmailConnection").AcquireConnection(transaction)

                    If Not retValue Is Nothing Then
                        m_EmailConnection = DirectCast(retValue, BaseMailConnection)
                    End If
                End If
            End If

        End Sub

#End Region

    End Class

End Namespace
