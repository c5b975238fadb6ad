Imports System.Diagnostics
Imports System.Runtime.InteropServices

Namespace AdvancedExecuteProcessTask
''' <summary>
''' One command-line step, deserialized from the task's ProcessSteps string. Defaults: exit code 0
''' means success, a timeout of 0 waits without limit, and the hidden window captures both output
''' streams.
''' </summary>
Public Class ProcessStep

    ''' <summary>
    ''' Used only in log and error messages.
    ''' </summary>
    Public Property StepName() As String = String.Empty

    ''' <summary>
    ''' Run through cmd /C after variable expansion; a double quote in the expanded text makes it
    ''' run from a temporary .bat file instead.
    ''' </summary>
    Public Property StepCommand() As String = String.Empty

    ''' <summary>
    ''' Optional step description
    ''' </summary>
    Public Property StepDescription() As String = String.Empty

    ''' <summary>
    ''' The order in which the steps are run.
    ''' </summary>
    Public Property StepOrder() As Integer = 0

    ''' <summary>
    ''' If the tool returns a success note, then this allows the package to continue.
    ''' </summary>
    Public Property SuccessExitCode() As Integer = 0

    ''' <summary>
    ''' Forces a timeout in the process.  
    ''' </summary>
    Public Property CommandTimeout() As Integer = 0


    ''' <summary>
    ''' Determines is the window is visible during execution of the process.
    ''' </summary>
    Public Property WindowStyle() As ProcessWindowStyle = ProcessWindowStyle.Hidden

    ''' <summary>
    ''' Variable to store the standard output from the command line
    ''' </summary>
    Public Property StandardOutputVariable() As String = String.Empty

    ''' <summary>
    ''' Variable to store the standard error from the command line
    ''' </summary>
    Public Property ErrorOutputVariable() As String = String.Empty
End Class
End Namespace
