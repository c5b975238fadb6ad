Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Xml
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Reflection

Namespace AdvancedExecuteProcessTask

''' <summary>
''' Advanced Execute Process task
''' </summary>
''' <remarks></remarks>
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
<DtsTask( _
      DisplayName:="TF Advanced Execute Process Task" _
    , Description:="Task to execute command line processes in SSIS" _
    , TaskContact:="TF Advanced Execute Process Task;  Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example" _
    , UITypeName:="ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask.UI.AdvancedExecuteProcessTaskUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39" _
    , IconResource:="ZENMEFEN.TaskFactory.AdvancedExecuteProcess.ico" _
    , TaskType:=Constants.TASK_TYPE _
    )> _
<System.Runtime.InteropServices.Guid("2AABA876-67D7-40cc-9B4D-B57508FB2D3A")> _
Public Class AdvancedExecuteProcessTask
    Inherits Task
    Implements IDTSComponentPersist

#Region "Class Level Private variables"

    Private mVariables As VariableDispenser
    ''' <summary>
    ''' Set only in Validate. Execute and RunSteps use it, so they rely on Validate having run on
    ''' this instance first.
    ''' </summary>
    Private mEvents As IDTSComponentEvents

    ''' <summary>
    ''' The step list as it is persisted. Each Execute deserializes it again into mProcessStepsList.
    ''' </summary>
    Private mProcessSteps As String = String.Empty
    Private mProcessStepsList As List(Of ProcessStep)

    ''' <summary>
    ''' When True, a step whose exit code differs from its SuccessExitCode stops the run with an
    ''' error. When False, the mismatch is only logged as information and the next step runs.
    ''' </summary>
    Private mFailTaskIfStepUnsuccessful As Boolean

#End Region

#Region "Task Properties"

    ''' <summary>
    ''' This is the property that will store the list of process steps
    ''' </summary>
    ''' <value>List (of ProcessStep) serialized as a string</value>
    ''' <returns>See value</returns>
    <TaskProperty()> _
    Public Property ProcessSteps() As String
        Set(ByVal value As String)
            mProcessSteps = value
        End Set
        Get
            Return mProcessSteps
        End Get
    End Property

    <TaskProperty()> _
    Public Property FailTaskIfStepUnsuccessful() As Boolean
        Set(ByVal value As Boolean)
            mFailTaskIfStepUnsuccessful = value
        End Set
        Get
            Return mFailTaskIfStepUnsuccessful
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Run all the process steps
    ''' </summary>
    ''' <returns>Success, Failure or Canceled</returns>
    ''' 
    Public Overrides Function Execute(ByVal connections As Connections, ByVal variableDispenser As VariableDispenser, ByVal componentEvents As IDTSComponentEvents, ByVal log As IDTSLogging, ByVal transaction As Object) As DTSExecResult

        Try
            Me.mVariables = variableDispenser

            mEvents.FireInformation(0, "AdvancedExecuteProcess.Execute", Me.mProcessSteps, "", 0, False)

            ' An empty step list runs nothing and still returns Success.
            If String.IsNullOrEmpty(Me.mProcessSteps) = False Then
                mProcessStepsList = SharedMethods.DeserializeListObject(Of ProcessStep)(Me.mProcessSteps)
                Return RunSteps()
            End If

            Return DTSExecResult.Success

        Catch ex As Exception

            ' An exception thrown while deserializing or running steps is reported through
            ' componentEvents and ends as Failure.
            componentEvents.FireError(0, "Execute", ex.Message, String.Empty, 0)
        End Try

        Return DTSExecResult.Failure

    End Function

#Region "Private Helper Methods"


    ''' <summary>
    ''' Wait for a started process to exit, time out or be canceled
    ''' </summary>
    ''' <param name="proc"></param>
    ''' <param name="events"></param>
    ''' <param name="pStep"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WaitForProcess(ByVal proc As Process, ByVal events As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents, ByVal pStep As ProcessStep) As DTSExecResult

        ' CommandTimeout is in seconds, so 5 gives 5000 ms. Zero means wait with no limit.
        Dim timeOutRemaining As Integer = pStep.CommandTimeout * 1000

        Do

            Dim sleepTime As Integer

            ' Waits in slices of at most one second, so a cancel request is checked about once a
            ' second. With 2500 ms the slices are 1000, 1000 and 500, so the remainder reaches
            ' exactly 0 and the timeout test below matches.
            If pStep.CommandTimeout = 0 OrElse timeOutRemaining > 1000 Then
                sleepTime = 1000
            Else
                sleepTime = timeOutRemaining
            End If

            proc.WaitForExit(sleepTime)

            If pStep.CommandTimeout <> 0 Then

                timeOutRemaining = timeOutRemaining - sleepTime

            End If

            If proc.HasExited Then 'process finished

                ' Completion only means the process ended. The caller checks the exit code.
                Return DTSExecResult.Completion

            ElseIf pStep.CommandTimeout <> 0 AndAlso timeOutRemaining = 0 Then 'the process did not finish before the timeout

                ' The timed-out process is still running here. The caller decides whether to kill
                ' it.
                Return DTSExecResult.Failure

            ElseIf Not events Is Nothing AndAlso events.FireQueryCancel Then 'the process was canceled by the user

                ' Cancel is checked only after a slice in which the process did not exit, so an
                ' exit in the same slice wins.
                Return DTSExecResult.Canceled

            End If

        Loop

    End Function

    ''' <summary>
    ''' Sorts ascending by StepOrder. List.Sort is not stable, so steps with equal StepOrder may run
    ''' in either order.
    ''' </summary>
    Private Shared Function CompareColumnsByOrder(ByVal row1 As ProcessStep, ByVal row2 As ProcessStep) As Integer
        Return row1.StepOrder.CompareTo(row2.StepOrder)
    End Function

    ''' <summary>
    ''' Runs the steps one at a time in StepOrder. The first step that throws, or that returns an
    ''' unexpected exit code while FailTaskIfStepUnsuccessful is set, returns Failure and the
    ''' remaining steps are skipped. A step canceled by the user returns Canceled in the same way.
    ''' </summary>
    Private Function RunSteps() As DTSExecResult

        mProcessStepsList.Sort(AddressOf CompareColumnsByOrder)

        For Each step_ As ProcessStep In mProcessStepsList

            Try

                ' The quote test, the batch file and the log all use the command after
                ' ReplaceVariablesInMessage.
                Dim step_command As String = SharedMethods.ReplaceVariablesInMessage(step_.StepCommand, mVariables)
                Dim fileName As String = String.Empty
                Dim file_to_delete As String = String.Empty

                If step_command.Trim.Contains(""""c) Then

                    'To get around an issue with running a command with quotes in ".NET" we have to create a bat file on the fly. We can't just call a Bat file becuase it results in there being '/C' before it and that doesn't work.
                    mEvents.FireInformation(0, "RunSteps", "Creating isolated storeage bat file", "", 0, False)
                    ' The store is scoped to the assembly and the machine, so the batch file sits
                    ' in the machine-wide isolated storage for this assembly, not in a per-user
                    ' folder.
                    Dim isolatedStore As IsolatedStorageFile = IsolatedStorageFile.GetStore(IsolatedStorageScope.Assembly Or IsolatedStorageScope.Machine, Nothing, Nothing)

                    Dim filename_to_use As String = "file_" & System.Guid.NewGuid.ToString & ".bat"

                    ' CreateNew throws rather than overwriting. The GUID name keeps steps and
                    ' concurrent runs from colliding.
                    Dim isoStream As New System.IO.IsolatedStorage.IsolatedStorageFileStream(filename_to_use, FileMode.CreateNew, isolatedStore)

                    ' Create a stream writer and write some information to it.
                    Dim sw As StreamWriter = New StreamWriter(isoStream)
                    sw.Write(step_command)
                    sw.Close()
                    isoStream.Close()

                    ' Reads the full path from the private field m_FullPath. If the field is
                    ' absent, GetField returns Nothing and the step fails through the catch below.
                    fileName = isoStream.GetType.GetField("m_FullPath", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(isoStream).ToString

                    ' Only a generated batch file is deleted after the step. A plain command
                    ' leaves this empty.
                    file_to_delete = fileName

                    mEvents.FireInformation(0, "RunSteps", "Created isolated storeage bat file -> " & fileName, "", 0, False)

                Else

                    fileName = step_command

                End If

                Dim procForBatch As New Process
                ' Every step runs as "cmd.exe /C <command or batch file>", so the exit code
                ' checked below is the one cmd.exe reports.
                procForBatch.StartInfo.FileName = "cmd.exe"

                'set the working directory for this process. We need to get the directory root from the path to the local DLL.
                procForBatch.StartInfo.WorkingDirectory = Path.GetPathRoot(Assembly.GetExecutingAssembly.Location())

                procForBatch.StartInfo.Arguments = "/C " & fileName
                procForBatch.StartInfo.WindowStyle = step_.WindowStyle

                ' UseShellExecute must be False for stream redirection and CreateNoWindow to take
                ' effect.
                procForBatch.StartInfo.UseShellExecute = False
                procForBatch.StartInfo.CreateNoWindow = step_.WindowStyle = ProcessWindowStyle.Hidden
                ' Output is captured when the window is hidden or when a variable is named to
                ' receive it. The same rule applies to error output below.
                procForBatch.StartInfo.RedirectStandardOutput = step_.WindowStyle = ProcessWindowStyle.Hidden Or step_.StandardOutputVariable.Length > 0
                procForBatch.StartInfo.RedirectStandardError = step_.WindowStyle = ProcessWindowStyle.Hidden Or step_.ErrorOutputVariable.Length > 0

                mEvents.FireInformation(0, "AdvancedExecuteProcess RunStep", "Executing command '" & step_command & "'", String.Empty, 0, False)

                procForBatch.Start()
                ' The streams are drained while the process runs, so a full pipe cannot stall it.
                Dim standardOutputRead As System.Threading.Tasks.Task(Of String) = If(procForBatch.StartInfo.RedirectStandardOutput, procForBatch.StandardOutput.ReadToEndAsync(), Nothing)
                Dim standardErrorRead As System.Threading.Tasks.Task(Of String) = If(procForBatch.StartInfo.RedirectStandardError, procForBatch.StandardError.ReadToEndAsync(), Nothing)

                ' Completion means the step ended. Whether it ended is read again from HasExited
                ' below.
                Dim waitResult As DTSExecResult = WaitForProcess(procForBatch, Me.mEvents, step_)

                Dim standardError As String = String.Empty
                Dim standardOutput As String = String.Empty

                ' The output read during the run is taken once the step has ended. A step still
                ' running after a timeout or cancel keeps its pipes open, so its output is not
                ' waited for and it is killed below.
                If procForBatch.StartInfo.RedirectStandardOutput AndAlso waitResult = DTSExecResult.Completion Then
                    standardOutput = standardOutputRead.Result
                End If

                If procForBatch.StartInfo.RedirectStandardError AndAlso waitResult = DTSExecResult.Completion Then
                    standardError = standardErrorRead.Result
                End If

                ' False here means the wait ended by timeout or cancel.
                If procForBatch.HasExited Then

                    ' Only the exact SuccessExitCode counts as success. It defaults to 0.
                    If (step_.SuccessExitCode <> procForBatch.ExitCode) Then
                        If mFailTaskIfStepUnsuccessful Then
                            mEvents.FireError(0, "AdvancedExecuteProcess RunStep", "Failed on Step '" & step_.StepName & "' with exit code '" & procForBatch.ExitCode & "' with error '" & standardError & "' and output of '" & standardOutput & "'", "", 0)
                            Return DTSExecResult.Failure
                        Else
                            mEvents.FireInformation(0, "AdvancedExecuteProcess RunStep", "Failed on Step '" & step_.StepName & "' with exit code '" & procForBatch.ExitCode & "' with error '" & standardError & "' and output of '" & standardOutput & "'", "", 0, False)
                        End If
                    Else
                        mEvents.FireInformation(0, "AdvancedExecuteProcess Run Steps", "Command '" & step_.StepName & "' ran successfully.", "", 0, False)
                    End If

                Else
                    ' A cancel ends the run as Canceled, and later steps do not run. A timeout is
                    ' reported as information only, and the run continues with the next step
                    ' whatever FailTaskIfStepUnsuccessful says.
                    procForBatch.Kill()
                    If waitResult = DTSExecResult.Canceled Then Return DTSExecResult.Canceled
                    mEvents.FireInformation(0, "AdvancedExecuteProcess Run Steps", "Command '" & step_.StepName & "' was killed because of a timeout", "", 0, False)
                End If

                ' Also reached after a timeout, with empty output, and after an exit-code mismatch
                ' when FailTaskIfStepUnsuccessful is False. A failure to set the variable is
                ' ignored and does not fail the step.
                If step_.StandardOutputVariable.Length > 0 Then
                    Try
                        SharedMethods.SetVariable(mVariables, step_.StandardOutputVariable, standardOutput)
                    Catch exc As Exception
                    End Try
                End If

                If step_.ErrorOutputVariable.Length > 0 Then
                    Try
                        SharedMethods.SetVariable(mVariables, step_.ErrorOutputVariable, standardError)
                    Catch exc As Exception
                    End Try
                End If

                ' Logged for every step, even when empty.
                mEvents.FireInformation(0, "Execute Output", standardOutput, "", 0, False)
                mEvents.FireInformation(0, "Execute Error Output", standardError, "", 0, False)

                Try
                    ' A failed delete is ignored so that it cannot fail a step that already ran.
                    If String.IsNullOrEmpty(file_to_delete) = False Then
                        File.Delete(file_to_delete)
                    End If
                Catch
                End Try

            Catch exc As Exception
                ' Any exception inside a step ends the whole run, and later steps do not run.
                mEvents.FireError(0, "Execute", "Step '" & step_.StepName.ToString & "' failed with error message " & exc.Message, "", 0)
                Return DTSExecResult.Failure
            End Try

        Next

        Return DTSExecResult.Success

    End Function

    ''' <summary>
    ''' Load the properites for this class from XML
    ''' </summary>
    ''' <param name="node">XmlElement for the node that has been persisted</param>
    ''' <param name="infoEvents">Used to report information to SSIS</param>
    ''' <remarks>Just a pass through method to handle the task properties</remarks>
    ''' 
    Public Sub LoadFromXML(ByVal node As System.Xml.XmlElement, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML

        PropertyPersister.LoadFromXML(Me, node, infoEvents)

    End Sub


    ''' <summary>
    ''' Save the Task Properties to the Package
    ''' </summary>
    ''' <param name="doc">XML document to be persisted</param>
    ''' <param name="infoEvents">IDTSInfoEvents interface for reporting errors, warnings, and other information. The interface allows the component designer to add information messages to the Output window.</param>
    ''' <remarks>This is a pass-through method for handling our task properties</remarks>
    ''' 
    Public Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML

        PropertyPersister.SaveToXML(Me, doc)

    End Sub

    ''' <summary>
    ''' Validation method for this task 
    ''' </summary>
    ''' <param name="connections">Connections collection</param>
    ''' <param name="variableDispenser">Variables list or collection</param>
    ''' <param name="componentEvents">Component events interface</param>
    ''' <param name="log">Log interface</param>
    ''' <returns>See returns</returns>
    ''' 
    Public Overrides Function Validate(ByVal connections As Connections, ByVal variableDispenser As VariableDispenser, ByVal componentEvents As IDTSComponentEvents, ByVal log As IDTSLogging) As DTSExecResult

        Licensing.CheckLicense("IsAdvancedExecuteProcessTaskEnabled")

        Me.mVariables = variableDispenser
        ' Execute uses the event sink captured here.
        Me.mEvents = componentEvents

        ' A Nothing or empty step list fails validation, while Execute treats it as nothing to do.
        If (mProcessSteps Is Nothing OrElse mProcessSteps.Length = 0) Then

            componentEvents.FireError(0, "Validate", "Please fill in the steps for this task.", String.Empty, 0)
            Return DTSExecResult.Failure


        Else

            ' A deserialization error here is not caught and propagates out of Validate.
            Dim process_list As List(Of ProcessStep) = SharedMethods.DeserializeListObject(Of ProcessStep)(mProcessSteps)

            For Each step_ As ProcessStep In process_list

                Try
                    ' The substituted text is discarded. This only checks that each command's
                    ' substitution succeeds with the current variables; nothing is run.
                    SharedMethods.ReplaceVariablesInMessage(step_.StepCommand, mVariables)
                Catch ex As Exception
                    componentEvents.FireError(0, "Validate", "Could not validate the steps. Error is: " & ex.Message, String.Empty, 0)
                    Return DTSExecResult.Failure
                End Try

            Next

            Return MyBase.Validate(connections, variableDispenser, componentEvents, log)
        End If

    End Function
#End Region

End Class

''' <summary>
''' One command-line step, stored inside the serialized ProcessSteps list.
''' </summary>
Public Class ProcessStep

#Region "Properties"

    Private mStepName As String

    Public Property StepName() As String
        Set(ByVal value As String)
            mStepName = value
        End Set
        Get
            Return mStepName
        End Get
    End Property

    Private mStepCommand As String

    Public Property StepCommand() As String
        Set(ByVal value As String)
            mStepCommand = value
        End Set
        Get
            Return mStepCommand
        End Get
    End Property

    Private mStepDescription As String

    Public Property StepDescription() As String
        Set(ByVal value As String)
            mStepDescription = value
        End Set
        Get
            Return mStepDescription
        End Get
    End Property

    ''' <summary>
    ''' Lower values run first. Ties run in no fixed order.
    ''' </summary>
    Private mStepOrder As Integer

    Public Property StepOrder() As Integer
        Set(ByVal value As Integer)
            mStepOrder = value
        End Set
        Get
            Return mStepOrder
        End Get
    End Property

    Private mSuccessExitCode As Integer

    Public Property SuccessExitCode() As Integer
        Set(ByVal value As Integer)
            mSuccessExitCode = value
        End Set
        Get
            Return mSuccessExitCode
        End Get
    End Property

    ''' <summary>
    ''' In seconds. 0 means no limit.
    ''' </summary>
    Private _CommandTimeout As Integer
    Public Property CommandTimeout() As Integer
        Get
            Return _CommandTimeout
        End Get
        Set(ByVal value As Integer)
            _CommandTimeout = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden also turns on CreateNoWindow and redirection of both output streams.
    ''' </summary>
    Private _WindowStyle As Diagnostics.ProcessWindowStyle
    Public Property WindowStyle() As Diagnostics.ProcessWindowStyle
        Get
            Return _WindowStyle
        End Get
        Set(ByVal value As Diagnostics.ProcessWindowStyle)
            _WindowStyle = value
        End Set
    End Property

    ''' <summary>
    ''' The package variable name. Empty means the output is not stored.
    ''' </summary>
    Private _StandardOutputVariable As String
    Public Property StandardOutputVariable() As String
        Get
            Return _StandardOutputVariable
        End Get
        Set(ByVal value As String)
            _StandardOutputVariable = value
        End Set
    End Property

    Private _ErrorOutputVariable As String
    Public Property ErrorOutputVariable() As String
        Get
            Return _ErrorOutputVariable
        End Get
        Set(ByVal value As String)
            _ErrorOutputVariable = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Defaults: order 0, expected exit code 0, no timeout, hidden window and no capture variables.
    ''' Hidden still redirects the output so that it is logged.
    ''' </summary>
    Public Sub New()
        Me.mStepName = String.Empty
        Me.mStepCommand = String.Empty
        Me.mStepOrder = 0
        Me.mSuccessExitCode = 0
        Me.mStepDescription = String.Empty

        Me.CommandTimeout = 0
        Me.WindowStyle = ProcessWindowStyle.Hidden
        Me.StandardOutputVariable = String.Empty
        Me.ErrorOutputVariable = String.Empty
    End Sub

End Class

Public Class Constants

#Region "File based constants"

    ''' <summary>
    ''' Same type name as the UITypeName in the task attribute.
    ''' </summary>
    Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask.UI.AdvancedExecuteProcessTaskUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"

#End Region

    'Task type string, hardcoded and should never change
    Public Const TASK_TYPE As String = "DTS100"

    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.AdvancedExecuteProcess.ico"

    Public Const PROPERTY_PROCESSSTEPS As String = "ProcessSteps"
    Public Const PROPERTY_FAILTASK As String = "FailTaskIfStepUnsuccessful"

End Class

End Namespace
