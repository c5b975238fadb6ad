' Receives IDTSEvents callbacks from an executable and re-raises them on the IDTSComponentEvents
' interface given to the constructor. Errors, warnings, information, progress, custom events and
' breakpoint hits are forwarded. The source object and interface id are dropped from each
' forwarded event. The other callbacks do nothing, and cancel queries always answer False.
Imports Microsoft.SqlServer.Dts.Runtime

''' <summary>
''' Passes the events of an executable on to the events interface of the task.
''' </summary>
Friend Class ComponentEventsRelay
    Implements IDTSEvents

    ''' <summary>
    ''' Set once in the constructor and never checked for Nothing, so every forwarding call needs a
    ''' non-null interface.
    ''' </summary>
    Private m_Events As IDTSComponentEvents

    Public Sub New(ByVal componentEvents As IDTSComponentEvents)
        m_Events = componentEvents
    End Sub

    ''' <summary>
    ''' Only the target is passed on; the breakpoint site is not.
    ''' </summary>
    Public Sub OnBreakpointHit(ByVal breakpointSite As IDTSBreakpointSite, ByVal breakpointTarget As BreakpointTarget) Implements IDTSEvents.OnBreakpointHit
        m_Events.FireBreakpointHit(breakpointTarget)
    End Sub

    ''' <summary>
    ''' arguments and fireAgain are ByRef both here and on FireCustomEvent, so a change made by the
    ''' receiver reaches the original caller.
    ''' </summary>
    Public Sub OnCustomEvent(ByVal taskHost As TaskHost, ByVal eventName As String, ByVal eventText As String, ByRef arguments As Object(), ByVal subComponent As String, ByRef fireAgain As Boolean) Implements IDTSEvents.OnCustomEvent
        m_Events.FireCustomEvent(eventName, eventText, arguments, subComponent, fireAgain)
    End Sub

    ''' <summary>
    ''' Whatever FireError returns is discarded; this method always returns False.
    ''' </summary>
    Public Function OnError(ByVal source As DtsObject, ByVal errorCode As Integer, ByVal subComponent As String, ByVal description As String, ByVal helpFile As String, ByVal helpContext As Integer, ByVal idofInterfaceWithError As String) As Boolean Implements IDTSEvents.OnError
        m_Events.FireError(errorCode, subComponent, description, helpFile, helpContext)
        Return False
    End Function

    ''' <summary>
    ''' This callback, and the validate, pre/post execute, task-failed and variable-changed ones,
    ''' are empty. Any fireAgain flag they get keeps the caller's value.
    ''' </summary>
    Public Sub OnExecutionStatusChanged(ByVal exec As Executable, ByVal newStatus As DTSExecStatus, ByRef fireAgain As Boolean) Implements IDTSEvents.OnExecutionStatusChanged
    End Sub

    ''' <summary>
    ''' fireAgain is ByRef and is passed straight through, so the receiver can stop further
    ''' information events.
    ''' </summary>
    Public Sub OnInformation(ByVal source As DtsObject, ByVal informationCode As Integer, ByVal subComponent As String, ByVal description As String, ByVal helpFile As String, ByVal helpContext As Integer, ByVal idofInterfaceWithError As String, ByRef fireAgain As Boolean) Implements IDTSEvents.OnInformation
        m_Events.FireInformation(informationCode, subComponent, description, helpFile, helpContext, fireAgain)
    End Sub

    Public Sub OnPostExecute(ByVal exec As Executable, ByRef fireAgain As Boolean) Implements IDTSEvents.OnPostExecute
    End Sub

    Public Sub OnPostValidate(ByVal exec As Executable, ByRef fireAgain As Boolean) Implements IDTSEvents.OnPostValidate
    End Sub

    Public Sub OnPreExecute(ByVal exec As Executable, ByRef fireAgain As Boolean) Implements IDTSEvents.OnPreExecute
    End Sub

    Public Sub OnPreValidate(ByVal exec As Executable, ByRef fireAgain As Boolean) Implements IDTSEvents.OnPreValidate
    End Sub

    ''' <summary>
    ''' The description, percentage and low/high counts are forwarded unchanged.
    ''' </summary>
    Public Sub OnProgress(ByVal taskHost As TaskHost, ByVal progressDescription As String, ByVal percentComplete As Integer, ByVal progressCountLow As Integer, ByVal progressCountHigh As Integer, ByVal subComponent As String, ByRef fireAgain As Boolean) Implements IDTSEvents.OnProgress
        m_Events.FireProgress(progressDescription, percentComplete, progressCountLow, progressCountHigh, subComponent, fireAgain)
    End Sub

    ''' <summary>
    ''' The cancel query is never relayed to m_Events.FireQueryCancel, so this always reports that
    ''' there is no cancel.
    ''' </summary>
    Public Function OnQueryCancel() As Boolean Implements IDTSEvents.OnQueryCancel
        Return False
    End Function

    Public Sub OnTaskFailed(ByVal taskHost As TaskHost) Implements IDTSEvents.OnTaskFailed
    End Sub

    Public Sub OnVariableValueChanged(ByVal DtsContainer As Microsoft.SqlServer.Dts.Runtime.DtsContainer, ByVal variable As Variable, ByRef fireAgain As Boolean) Implements IDTSEvents.OnVariableValueChanged
    End Sub

    ''' <summary>
    ''' Forwarded with the code and help data unchanged; the source object is dropped.
    ''' </summary>
    Public Sub OnWarning(ByVal source As DtsObject, ByVal warningCode As Integer, ByVal subComponent As String, ByVal description As String, ByVal helpFile As String, ByVal helpContext As Integer, ByVal idofInterfaceWithError As String) Implements IDTSEvents.OnWarning
        m_Events.FireWarning(warningCode, subComponent, description, helpFile, helpContext)
    End Sub

End Class
