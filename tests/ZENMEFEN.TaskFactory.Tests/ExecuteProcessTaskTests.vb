Imports System.Reflection
Imports ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask

' This test changes PATH, which the expression tests read to find vbnc: the classes run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Advanced Execute Process task starts "cmd.exe /C command". Test data points it at this
''' machine: a folder put first on the PATH holds an executable script of that name that runs the
''' command through /bin/sh.
''' </summary>
Public Class ExecuteProcessTaskTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "tf-process-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _path As String = Environment.GetEnvironmentVariable("PATH")

    Public Sub New()
        Directory.CreateDirectory(_folder)
        Dim shell = Path.Combine(_folder, "cmd.exe")
        File.WriteAllText(shell, "#!/bin/sh" & vbLf & "[ ""$1"" = /C ] && shift" & vbLf & "exec /bin/sh -c ""$*""" & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & shell).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", _folder & Path.PathSeparator & _path)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("PATH", _path)
        Directory.Delete(_folder, True)
    End Sub

    <Fact>
    Public Sub RunsTheStepsAndReportsTheExitCodeAndOutput()
        Dim package As New Package()
        package.Variables.Add("Greeting", False, "User", "")
        Dim steps As New List(Of ProcessStep) From {
            New ProcessStep() With {.StepName = "greet", .StepOrder = 1, .StepCommand = "echo hello", .StandardOutputVariable = "User::Greeting"},
            New ProcessStep() With {.StepName = "fail", .StepOrder = 2, .StepCommand = "echo broken; exit 3"}}
        Dim task As New AdvancedExecuteProcessTask.AdvancedExecuteProcessTask() With {
            .ProcessSteps = SharedMethods.SerializeListObject(steps), .FailTaskIfStepUnsuccessful = True}
        Dim events As New RecordingEvents()
        ' Validate keeps the events after the licence check, which refuses here.
        GetType(AdvancedExecuteProcessTask.AdvancedExecuteProcessTask).GetField("m_Events", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(task, events)

        Dim result = task.Execute(package.Connections, package.VariableDispenser, events, Nothing, Nothing)

        Assert.Equal(DTSExecResult.Failure, result)
        Assert.Equal("hello" & vbLf, package.Variables("User::Greeting").Value)
        Assert.Equal("Failed on Step 'fail' with exit code '3' with error '' and output of 'broken" & vbLf & "'", events.Errors.Single())
    End Sub

    <Fact>
    Public Sub StepWithLongOutput_Finishes()
        ' About 100 KB of output, more than a pipe holds.
        Dim steps As New List(Of ProcessStep) From {New ProcessStep() With {.StepName = "count", .StepCommand = "seq 20000"}}
        Dim task As New AdvancedExecuteProcessTask.AdvancedExecuteProcessTask() With {.ProcessSteps = SharedMethods.SerializeListObject(steps)}
        Dim events As New RecordingEvents()
        GetType(AdvancedExecuteProcessTask.AdvancedExecuteProcessTask).GetField("m_Events", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(task, events)

        Dim package As New Package()
        Dim run = Threading.Tasks.Task.Run(Function() task.Execute(package.Connections, package.VariableDispenser, events, Nothing, Nothing))

        Assert.True(run.Wait(30000))
        Assert.Equal(DTSExecResult.Success, run.Result)
    End Sub

    <Fact>
    Public Sub StepPastItsTimeout_IsStopped()
        Dim steps As New List(Of ProcessStep) From {New ProcessStep() With {.StepName = "wait", .StepCommand = "sleep 20", .CommandTimeout = 1}}
        Dim task As New AdvancedExecuteProcessTask.AdvancedExecuteProcessTask() With {.ProcessSteps = SharedMethods.SerializeListObject(steps)}
        Dim events As New RecordingEvents()
        GetType(AdvancedExecuteProcessTask.AdvancedExecuteProcessTask).GetField("m_Events", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(task, events)

        Dim package As New Package()
        Dim run = Threading.Tasks.Task.Run(Function() task.Execute(package.Connections, package.VariableDispenser, events, Nothing, Nothing))

        Assert.True(run.Wait(10000))
    End Sub

    <Fact>
    Public Sub CanceledStep_EndsTheRunAsCanceled()
        Dim package As New Package()
        package.Variables.Add("Later", False, "User", "")
        Dim steps As New List(Of ProcessStep) From {
            New ProcessStep() With {.StepName = "wait", .StepOrder = 1, .StepCommand = "sleep 20"},
            New ProcessStep() With {.StepName = "later", .StepOrder = 2, .StepCommand = "echo ran", .StandardOutputVariable = "User::Later"}}
        Dim task As New AdvancedExecuteProcessTask.AdvancedExecuteProcessTask() With {.ProcessSteps = SharedMethods.SerializeListObject(steps)}
        Dim events As New RecordingEvents() With {.CancelRequested = True}
        GetType(AdvancedExecuteProcessTask.AdvancedExecuteProcessTask).GetField("m_Events", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(task, events)

        Dim run = Threading.Tasks.Task.Run(Function() task.Execute(package.Connections, package.VariableDispenser, events, Nothing, Nothing))

        Assert.True(run.Wait(10000))
        Assert.Equal(DTSExecResult.Canceled, run.Result)
        Assert.Equal("", package.Variables("User::Later").Value)
    End Sub
End Class
