Imports Microsoft.SqlServer.Dts.Runtime

Namespace AdvancedExecutePackageTask

''' <summary>
''' Event sink for a child package. It forwards errors, warnings, information, progress, custom
''' events and breakpoints to the parent's IDTSComponentEvents and drops every other event.
''' </summary>
Friend Class PackageEvents
    Implements IDTSEvents

#Region "Class Level Private variables"

    Private mEvents As IDTSComponentEvents

#End Region

#Region "Methods"

    ''' <summary>
    ''' Constructor for the class
    ''' </summary>
    ''' <param name="componentsEvents">IDTSComponentEvents</param>
    ''' <remarks>Pass through constructor to initialize events member</remarks>
    ''' 
    Public Sub New(ByVal componentsEvents As IDTSComponentEvents)
        ' Every forwarding handler calls this. If it is Nothing, each of them throws.
        mEvents = componentsEvents
    End Sub

#End Region

#Region "IDTSEvents Interface Implementaion"

    ''' <summary>
    ''' This event is raised when the execution reaches a breakpoint, as defined by a container,
    ''' task, or task host.
    ''' </summary>
    ''' <param name="breakpointSite">Specifies the IDTSBreakpointSite through which the Integration
    ''' Services run-time engine communicates with the SSIS Designer during run-time execution in BI Dev Studio.</param>
    ''' <param name="breakpointTarget">Specifies a
    ''' Microsoft.SqlServer.Dts.Runtime.Breakpoints.BreakpointTarget.</param>
    Public Sub OnBreakpointHit(ByVal breakpointSite As IDTSBreakpointSite, ByVal breakpointTarget As BreakpointTarget) Implements IDTSEvents.OnBreakpointHit
        ' Only the target is forwarded; breakpointSite is not used.
        mEvents.FireBreakpointHit(breakpointTarget)
    End Sub

    ''' <summary>
    ''' This event is raised by a task during execution to report that custom events are available.
    ''' </summary>
    ''' <param name="taskHost">Specifies the task host raising the custom event.</param>
    ''' <param name="eventName">Specifies the name of the event.</param>
    ''' <param name="eventText">Specifies the description of the event.</param>
    ''' <param name="arguments">Returns the array of event arguments if the custom event defines them.</param>
    ''' <param name="subComponent">Specifies the subcomponent reporting to this event.</param>
    ''' <param name="fireAgain">Specifies whether the event is called again, or control is returned to the
    ''' task that fired the event.</param>
    Public Sub OnCustomEvent(ByVal taskHost As TaskHost, ByVal eventName As String, ByVal eventText As String, ByRef arguments() As Object, ByVal subComponent As String, ByRef fireAgain As Boolean) Implements IDTSEvents.OnCustomEvent
        ' fireAgain is ByRef, so the parent's answer flows back to the child.
        mEvents.FireCustomEvent(eventName, eventText, arguments, subComponent, fireAgain)
    End Sub

    ''' <summary>
    ''' This event is raised when an error occurs.
    ''' </summary>
    ''' <param name="source">Specifies the Microsoft.SqlServer.Dts.Runtime.DtsObject associated
    ''' with the error.</param>
    ''' <param name="errorCode">Specifies the error code.</param>
    ''' <param name="subComponent">Specifies the subcomponent reporting the error.</param>
    ''' <param name="description">Specifies the description of the error.</param>
    ''' <param name="helpFile">Specifies the help file reference.</param>
    ''' <param name="helpContext">Specifies the help file context.</param>
    ''' <param name="idofInterfaceWithError">Specifies a string representation of the GUID for the
    ''' interface, as defined by the Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents interface.</param>
    ''' <returns>Always returns False</returns>
    Public Function OnError(ByVal source As DtsObject, ByVal errorCode As Integer, ByVal subComponent As String, ByVal description As String, ByVal helpFile As String, ByVal helpContext As Integer, ByVal idofInterfaceWithError As String) As Boolean Implements IDTSEvents.OnError
        ' The error code passes through unchanged and subComponent becomes the parent's source
        ' name. The child's source object and interface id are not passed on.
        mEvents.FireError(errorCode, subComponent, description, helpFile, helpContext)
        Return False
    End Function

    ''' <summary>
    ''' This event is raised after the execution status of an executable changes.
    ''' </summary>
    ''' <param name="exec">Specifies the executable that changed execution status.</param>
    ''' <param name="newStatus">Specifies the new execution status of the executable.</param>
    ''' <param name="fireAgain">Specifies whether the container is called again, or control is returned
    ''' to the run-time engine.</param>
    Public Sub OnExecutionStatusChanged(ByVal exec As Executable, ByVal newStatus As DTSExecStatus, ByRef fireAgain As Boolean) Implements IDTSEvents.OnExecutionStatusChanged
    End Sub

    ''' <summary>
    ''' This event is raised by a task during profile data gathering to report information messages.
    ''' </summary>
    ''' <param name="source">Specifies the Microsoft.SqlServer.Dts.Runtime.DtsObject associated
    ''' with the information.</param>
    ''' <param name="informationCode">Specifies the information code.</param>
    ''' <param name="subComponent">Specifies the subcomponent reporting the information.</param>
    ''' <param name="description">Specifies the description of the information.</param>
    ''' <param name="helpFile">Specifies the help file reference.</param>
    ''' <param name="helpContext">Specifies the help file context.</param>
    ''' <param name="idofInterfaceWithError">Specifies a string representation of the GUID for the
    ''' interface, as defined by the Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents interface.</param>
    ''' <param name="fireAgain">Specifies whether the event is called again, or control is returned
    ''' to the task.</param>
    Public Sub OnInformation(ByVal source As DtsObject, ByVal informationCode As Integer, ByVal subComponent As String, ByVal description As String, ByVal helpFile As String, ByVal helpContext As Integer, ByVal idofInterfaceWithError As String, ByRef fireAgain As Boolean) Implements IDTSEvents.OnInformation
        ' fireAgain is ByRef, so the parent's answer on whether to keep sending information
        ' reaches the child.
        mEvents.FireInformation(informationCode, subComponent, description, helpFile, helpContext, fireAgain)
    End Sub

    ''' <summary>
    ''' This event is raised immediately after the Validate method of a Task has completed execution.
    ''' </summary>
    ''' <param name="exec">Specifies the Microsoft.SqlServer.Dts.Runtime.Task that is the source of the event.</param>
    ''' <param name="fireAgain">Specifies whether the container is called again, or control is returned
    ''' to the run-time engine.</param>
    Public Sub OnPostExecute(ByVal exec As Executable, ByRef fireAgain As Boolean) Implements IDTSEvents.OnPostExecute
    End Sub

    ''' <summary>
    ''' This event is raised by Validate after it has finished.
    ''' </summary>
    ''' <param name="exec">Specifies the executable.</param>
    ''' <param name="fireAgain">Value that specifies whether the container is called again,
    ''' or control is returned to the run-time engine.</param>
    ''' 
    Public Sub OnPostValidate(ByVal exec As Executable, ByRef fireAgain As Boolean) Implements IDTSEvents.OnPostValidate
    End Sub

    ''' <summary>
    ''' This event is raised immediately before the Execute method of the task is called to perform
    ''' its work.
    ''' </summary>
    ''' <param name="exec">Specifies the container in which the event originated.</param>
    ''' <param name="fireAgain">Specifies whether the container is called again, or control is returned
    ''' to the run-time engine.</param>
    Public Sub OnPreExecute(ByVal exec As Executable, ByRef fireAgain As Boolean) Implements IDTSEvents.OnPreExecute
    End Sub

    ''' <summary>
    ''' This event is raised by Validate before it starts.
    ''' </summary>
    ''' <param name="exec">Specifies the executable.</param>
    ''' <param name="fireAgain">Value that specifies whether the container is called again,
    ''' or control is returned to the run-time engine.</param>
    Public Sub OnPreValidate(ByVal exec As Executable, ByRef fireAgain As Boolean) Implements IDTSEvents.OnPreValidate
    End Sub

    ''' <summary>
    ''' This event is raised to report the progress of a task during execution.
    ''' </summary>
    ''' <param name="taskHost">Specifies the task host that raised the event.</param>
    ''' <param name="progressDescription">Specifies a message describing the progress of the task
    ''' that owns the task host.</param>
    ''' <param name="percentComplete">The percentage complete for the rows processed and for the total row count.</param>
    ''' <param name="progressCountLow">The total number of rows processed.</param>
    ''' <param name="progressCountHigh">The total number of rows to be processed.</param>
    ''' <param name="subComponent">Specifies the subcomponent reporting the progress.</param>
    ''' <param name="fireAgain">Specifies whether the event is called again, or control is returned
    ''' to the task that fired the event.</param>
    Public Sub OnProgress(ByVal taskHost As TaskHost, ByVal progressDescription As String, ByVal percentComplete As Integer, ByVal progressCountLow As Integer, ByVal progressCountHigh As Integer, ByVal subComponent As String, ByRef fireAgain As Boolean) Implements IDTSEvents.OnProgress
        ' Percent and counts pass through unchanged. fireAgain flows back to the child.
        mEvents.FireProgress(progressDescription, percentComplete, progressCountLow, progressCountHigh, subComponent, fireAgain)
    End Sub

    ''' <summary>
    ''' This event is raised during synchronous execution to determine whether
    ''' run-time engine should stop execution.
    ''' </summary>
    ''' <returns>Always returns False</returns>
    Public Function OnQueryCancel() As Boolean Implements IDTSEvents.OnQueryCancel
        ' This sink never asks the child to stop.
        Return False
    End Function

    ''' <summary>
    ''' This event is raised by a task when it fails.
    ''' </summary>
    ''' <param name="taskHost">Specifies the task host raising this event.</param>
    Public Sub OnTaskFailed(ByVal taskHost As TaskHost) Implements IDTSEvents.OnTaskFailed
    End Sub

    ''' <summary>
    ''' This event is raised when the value of a variable changes.
    ''' </summary>
    ''' <param name="DtsContainer">Specifies the container in which the event originates.</param>
    ''' <param name="variable">Specifies the variable that changed value.</param>
    ''' <param name="fireAgain">Specifies whether the event is called again, or control is returned
    ''' to the run-time engine.</param>
    Public Sub OnVariableValueChanged(ByVal DtsContainer As DtsContainer, ByVal variable As Variable, ByRef fireAgain As Boolean) Implements IDTSEvents.OnVariableValueChanged
    End Sub

    Public Sub OnWarning(ByVal source As DtsObject, ByVal warningCode As Integer, ByVal subComponent As String, ByVal description As String, ByVal helpFile As String, ByVal helpContext As Integer, ByVal idofInterfaceWithError As String) Implements IDTSEvents.OnWarning
        ' As with errors, the source object and interface id are not passed on.
        mEvents.FireWarning(warningCode, subComponent, description, helpFile, helpContext)
    End Sub
#End Region

End Class

End Namespace
