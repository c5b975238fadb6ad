Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Runtime.InteropServices
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Diagnostics

Namespace AdvancedExecuteProcessTask
''' <summary>
''' Accesses options to execute processes from within the project
''' </summary>
<Guid("2AABA876-67D7-40cc-9B4D-B57508FB2D3A")> _
 <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
 <DtsTaskAttribute( _
  TaskContact:="TF Advanced Execute Process Task; " _
  + " Northwind Software, Ltd; " _
  + "Task Factory (c) 2009 - 2016 Northwind Software, Ltd; " _
  + "http://www.northwind.example;" _
  + "support@northwind.example", _
  TaskType:="DTS100" _
  , DisplayName:="TF Advanced Execute Process Task" _
  , UITypeName:="ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask.UI.AdvancedExecuteProcessTaskUI, ZENMEFEN.TaskFactory140.UI, " + _
            "Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39" _
  , Description:="Task to execute command line processes in SSIS" _
  , IconResource:="ZENMEFEN.TaskFactory.AdvancedExecuteProcess.ico")> _
Public Class AdvancedExecuteProcessTask
    Inherits Task
    Implements IDTSComponentPersist

#Region "Private Fields"
    Private m_variableDispenser As VariableDispenser
    ''' <summary>
    ''' The events interface to use to post event messages.
    ''' </summary>
    Private m_Events As IDTSComponentEvents

#Region "Step Related Variables"

    ''' <summary>
    ''' Holds the collection of steps
    ''' </summary>
    Private _processSteps As String = String.Empty

    ''' <summary>
    ''' Holds the list of steps
    ''' </summary>
    Private _psList As List(Of ProcessStep)

    Private _failTaskifStepUnsuccessful As Boolean
#End Region
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Serialized string of the steps.
    ''' </summary>
    <TaskPropertyAttribute()> _
    Public Property ProcessSteps() As String
        Get
            Return _processSteps
        End Get
        Set(ByVal value As String)
            _processSteps = value
        End Set
    End Property

    ''' <summary>
    ''' Determines if the task should fail is a step fails.  Set to false, will log an error and move on for error tolerance.
    ''' </summary>
    <TaskPropertyAttribute()> Public Property FailTaskIfStepUnsuccessful() As Boolean
        Get
            Return _failTaskifStepUnsuccessful
        End Get
        Set(ByVal value As Boolean)
            _failTaskifStepUnsuccessful = value
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Executes the command line steps of the task
    ''' </summary>
    Public Overrides Function Execute(ByVal connections As Connections, ByVal variableDispenser As VariableDispenser, ByVal componentEvents As IDTSComponentEvents, ByVal log As IDTSLogging, ByVal transaction As Object) As DTSExecResult
        ' Any exception is reported through componentEvents and turns into Failure.
        Try
            m_variableDispenser = variableDispenser
            m_Events.FireInformation(0, "AdvancedExecuteProcess.Execute", Me._processSteps, "", 0, False)


            ' An empty step string runs nothing and still returns Success.
            If Not String.IsNullOrEmpty(Me._processSteps) Then
                ' we got items in the collection
                _psList = SharedMethods.DeserializeListObject(Of ProcessStep)(Me._processSteps)
                'RunSteps
                Return RunSteps()
            End If
            Execute = DTSExecResult.Success
        Catch ex As Exception
            componentEvents.FireError(0, "Execute", ex.Message, String.Empty, 0)
            Execute = DTSExecResult.Failure
        End Try

    End Function

    ''' <summary>
    ''' Executes the command line steps.
    ''' </summary>
    ''' <returns>
    ''' <list type="bullet">
    ''' <item>Failure - Failure to execute the command line steps</item>
    ''' <item>Success - Successfully executed the command line steps</item>
    ''' <item>Canceled - Client cancelled the execution during a step</item>
    ''' </list> 
    ''' </returns>
    Private Function RunSteps() As DTSExecResult

        ' Steps run in ascending StepOrder. List.Sort is not stable, so steps sharing an order
        ' value may run in either order.
        _psList.Sort(Function(ps1 As ProcessStep, ps2 As ProcessStep) ps1.StepOrder.CompareTo(ps2.StepOrder))

        For Each p As ProcessStep In _psList

            Try

                ' Variable references are expanded just before each step runs.
                Dim PKGLocation As String = SharedMethods.ReplaceVariablesInMessage(p.StepCommand, m_variableDispenser)

                Dim Commandline_adhoc As String = String.Empty
                Dim CommandLine_isolated As String = String.Empty

                ' Text with a double quote is written to a uniquely named .bat file and run from
                ' there instead of inline after cmd /C, where cmd's quote handling could change
                ' it.
                If PKGLocation.Trim.Contains("""") Then
                    m_Events.FireInformation(0, "RunSteps", "Creating isolated storeage bat file", "", 0, False)
                    ' Machine- and assembly-scoped store, so the file lands in a folder shared by
                    ' every user running this assembly.
                    Dim User As IsolatedStorageFile = IsolatedStorageFile.GetStore(IsolatedStorageScope.Assembly Or IsolatedStorageScope.Machine, Nothing, Nothing)

                    ' A fresh GUID per step keeps names apart; CreateNew throws rather than
                    ' overwrite an existing file.
                    Dim isoFile As String = "file_" & System.Guid.NewGuid().ToString() & ".bat"

                    Dim IsoStream As New IsolatedStorageFileStream(isoFile, System.IO.FileMode.CreateNew, User)
                    Dim isoWriter As New StreamWriter(IsoStream)
                    isoWriter.Write(PKGLocation)
                    isoWriter.Close()
                    IsoStream.Close()

                    ' The store does not expose the physical path, which cmd.exe needs, so the
                    ' non-public m_FullPath field is read by reflection. If that field is absent,
                    ' this throws and the step fails.
                    Commandline_adhoc = IsoStream.GetType().GetField("m_FullPath", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic).GetValue(IsoStream).ToString()
                    CommandLine_isolated = Commandline_adhoc

                    m_Events.FireInformation(0, "RunSteps", "Created isolated storeage bat file -> " & Commandline_adhoc, "", 0, False)

                Else
                    Commandline_adhoc = PKGLocation
                End If

                Dim pprocess As New Process()
                pprocess.StartInfo.FileName = "cmd.exe"
                ' Commands start in the root of the drive holding this assembly, e.g. C:\, so
                ' relative paths resolve from there.
                pprocess.StartInfo.WorkingDirectory = Path.GetPathRoot(System.Reflection.Assembly.GetExecutingAssembly().Location)
                ' /C runs the command and ends cmd; cmd's exit code becomes the exit code compared
                ' below.
                pprocess.StartInfo.Arguments = "/C " + Commandline_adhoc

                pprocess.StartInfo.WindowStyle = p.WindowStyle

                ' Shell execute has to be off for the output streams to be redirected.
                pprocess.StartInfo.UseShellExecute = False

                pprocess.StartInfo.CreateNoWindow = (p.WindowStyle = ProcessWindowStyle.Hidden)

                ' A hidden window always captures both streams, so the text reaches the
                ' information events even when no variable is named. A visible window captures a
                ' stream only when its variable is set.
                pprocess.StartInfo.RedirectStandardOutput = (p.WindowStyle = ProcessWindowStyle.Hidden) Or _
                 p.StandardOutputVariable.Length > 0

                pprocess.StartInfo.RedirectStandardError = (p.WindowStyle = ProcessWindowStyle.Hidden) Or _
                 p.ErrorOutputVariable.Length > 0

                m_Events.FireInformation(0, "AdvancedExecuteProcess RunStep", "Executing command '" & PKGLocation & "'", "", 0, False)
                pprocess.Start()
                ' The streams are drained while the process runs, so a full pipe cannot stall it.
                Dim StdOutRead As System.Threading.Tasks.Task(Of String) = If(pprocess.StartInfo.RedirectStandardOutput, pprocess.StandardOutput.ReadToEndAsync(), Nothing)
                Dim StdErrorRead As System.Threading.Tasks.Task(Of String) = If(pprocess.StartInfo.RedirectStandardError, pprocess.StandardError.ReadToEndAsync(), Nothing)


                ' The step's outcome is decided by HasExited below: a process still running after
                ' the wait timed out or was cancelled, and it is killed.
                Dim executeResult As DTSExecResult = WaitForProcessExit(pprocess, m_Events, p)

                Dim StdError As String = String.Empty
                Dim StdOut As String = String.Empty

                ' The output is taken only from a step that ended: one still running after a
                ' timeout or cancel keeps its pipes open, so its output is not waited for.
                If pprocess.StartInfo.RedirectStandardOutput AndAlso executeResult = DTSExecResult.Completion Then
                    StdOut = StdOutRead.Result
                End If
                If pprocess.StartInfo.RedirectStandardError AndAlso executeResult = DTSExecResult.Completion Then
                    StdError = StdErrorRead.Result
                End If

                If pprocess.HasExited Then

                    ' The exit code must equal SuccessExitCode exactly. With
                    ' FailTaskIfStepUnsuccessful off, a mismatch is only logged as information and
                    ' the next step still runs.
                    If p.SuccessExitCode <> pprocess.ExitCode Then
                        If _failTaskifStepUnsuccessful Then
                            m_Events.FireError(0, "AdvancedExecuteProcess RunStep", "Failed on Step '" + p.StepName + "' with exit code '" + CStr(pprocess.ExitCode) + "' with error '" + StdError + "' and output of '" + StdOut + "'", "", 0)
                            Return DTSExecResult.Failure
                        Else
                            m_Events.FireInformation(0, "AdvancedExecuteProcess RunStep", "Failed on Step '" + p.StepName + "' with exit code '" + CStr(pprocess.ExitCode) + "' with error '" + StdError + "' and output of '" + StdOut + "'", "", 0, False)
                        End If
                    Else
                        m_Events.FireInformation(0, "AdvancedExecuteProcess Run Steps", "Command '" + p.StepName + "' ran successfully.", "", 0, False)
                    End If

                Else
                    ' ensure the process isn't running. A cancel ends the run, and later steps do
                    ' not run; after a timeout the next step runs.
                    pprocess.Kill()
                    If executeResult = DTSExecResult.Canceled Then Return DTSExecResult.Canceled
                    m_Events.FireInformation(0, "AdvancedExecuteProcess Run Steps", "Command '" + p.StepName + "' was killed because of a timeout", "", 0, False)
                End If

                ' Output is stored even after a tolerated failure, and is empty after a timeout.
                ' Errors while setting the variable are ignored, so a bad variable name does not
                ' fail the step.
                If p.StandardOutputVariable.Length > 0 Then
                    Try
                        SharedMethods.SetVariable(m_variableDispenser, p.StandardOutputVariable, StdOut)
                    Catch ex As Exception

                    End Try
                End If
                If p.ErrorOutputVariable.Length > 0 Then
                    Try
                        SharedMethods.SetVariable(m_variableDispenser, p.ErrorOutputVariable, StdError)
                    Catch ex As Exception

                    End Try
                End If

                m_Events.FireInformation(0, "Execute Output", StdOut, "", 0, False)
                m_Events.FireInformation(0, "Execute Error Output", StdError, "", 0, False)

                ' The temporary .bat file is removed only on this path, and a failed delete is
                ' ignored.
                Try
                    If Not String.IsNullOrEmpty(CommandLine_isolated) Then
                        'Delete the file
                        File.Delete(CommandLine_isolated)
                    End If
                Catch
                End Try

            Catch ex As Exception
                ' Any exception, such as a failed start, stops all remaining steps whatever
                ' FailTaskIfStepUnsuccessful says.
                Dim fire As Boolean = m_Events.FireError(0, "Execute", "Step '" & p.StepName.ToString() & "' failed with error message " & ex.Message, "", 0)

                Return DTSExecResult.Failure

            End Try

        Next


        Return DTSExecResult.Success
    End Function

    ''' <summary>
    ''' Waits for the process to return.
    ''' </summary>
    ''' <param name="Process">The process that is being run.</param>
    ''' <param name="Events">The events object to fire events.</param>
    ''' <param name="p">The process step.</param>
    ''' <returns>
    ''' <list type="bullet">
    ''' <item>Failure - The process timed out.</item>
    ''' <item>Canceled - Client cancelled the execution</item>
    ''' <item>Completion - The process has exited</item>
    ''' </list> 
    ''' </returns>
    Private Function WaitForProcessExit(ByVal Process As Process, ByVal Events As IDTSComponentEvents, ByVal p As ProcessStep) As DTSExecResult
        ' CommandTimeout is in seconds, and 0 means no limit. Values above 2,147,483 overflow the
        ' Integer product and throw.
        Dim milliSecondsRemaining As Integer = p.CommandTimeout * 1000 ' p.CommandTimeout is in seconds

        While True
            Dim wait As Integer
            ' Waits in slices of at most one second so cancellation can be polled in between. The
            ' remaining time is a multiple of 1000, so e.g. a timeout of 3 gives three 1000 ms
            ' slices and then reaches exactly 0.
            wait = If(p.CommandTimeout = 0 OrElse milliSecondsRemaining > 1000, _
             1000, milliSecondsRemaining)

            Dim result As Boolean = Process.WaitForExit(wait)

            If p.CommandTimeout <> 0 Then
                milliSecondsRemaining -= wait
            End If

            ' Exit is checked before the timeout, so a process that ends in the last slice counts
            ' as completed.
            If Process.HasExited Then
                Return DTSExecResult.Completion
            ElseIf p.CommandTimeout <> 0 AndAlso milliSecondsRemaining = 0 Then
                Return DTSExecResult.Failure
            ElseIf (Events IsNot Nothing) AndAlso Events.FireQueryCancel() Then
                Return DTSExecResult.Canceled
            End If
        End While
    End Function

    Public Sub LoadFromXML(node As System.Xml.XmlElement, infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML
        'Load all objects
        PropertyPersister.LoadFromXML(Me, node, infoEvents)

    End Sub

    Public Sub SaveToXML(doc As System.Xml.XmlDocument, infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML
        Dim objectElement As System.Xml.XmlElement = PropertyPersister.SaveToXML(Me, doc)
    End Sub

    Public Overrides Function Validate(connections As Connections, variableDispenser As VariableDispenser,
                                        componentEvents As IDTSComponentEvents,
                                        log As IDTSLogging) As DTSExecResult
        Licensing.CheckLicense("IsAdvancedExecuteProcessTaskEnabled")

        'Get objects
        m_variableDispenser = variableDispenser
        ' This is the only place m_Events is set, so Validate must run before Execute or Execute's
        ' first event call throws.
        m_Events = componentEvents

        ' An empty step list fails validation, although Execute alone would accept it.
        If _processSteps Is Nothing OrElse _processSteps.Length = 0 Then
            componentEvents.FireError(0, "Validate", "Please fill in the steps for this task.", String.Empty, 0)
            Return DTSExecResult.Failure
        End If

        ' Only checks that each command's variable references expand; nothing is run, and the
        ' expanded text is discarded.
        Dim ps As List(Of ProcessStep) = SharedMethods.DeserializeListObject(Of ProcessStep)(Me._processSteps)

        For Each p As ProcessStep In ps
            Try
                Dim PKGLocation As String = SharedMethods.ReplaceVariablesInMessage(p.StepCommand, m_variableDispenser)
            Catch ex As Exception
                componentEvents.FireError(0, "Validate", "Could not validate the steps. Error is: " + ex.Message, String.Empty, 0)
                Return DTSExecResult.Failure
            End Try
        Next

        'Call base class
        Return MyBase.Validate(connections, variableDispenser, componentEvents, log)
    End Function

#End Region


End Class
End Namespace
