' Implements an SSIS control-flow task that holds up the package until a target time chosen by
' TimerOption. The target is one of three things: a days/hours/minutes/seconds offset from the
' package start or from the moment the task runs, a fixed date stored as text, or a date read from
' a variable. Validate checks only what the chosen option needs. Execute computes the target and
' polls until it passes. LoadFromXML and SaveToXML hand the properties to PropertyPersister.
Imports ZENMEFEN.TaskFactory.TimerTask.Enums
Imports Microsoft.SqlServer.Dts.Runtime

Namespace TimerTask
<Microsoft.SqlServer.Dts.Runtime.DtsTask( _
   TaskContact:="GarbeNix, Inc; Task Factory (c) 2009 - 2011 GarbeNix, Inc; http://www.garbenix.com;support@garbenix.com", _
   TaskType:=Constants.TASK_TYPE, _
   DisplayName:="TF Timer Task", _
   UITypeName:=Constants.PROPERTY_FILE_UI_DESCRIPTION, _
   Description:="Task to pause execution of package", _
   IconResource:=Constants.ICON_FILE)> _
<System.Runtime.InteropServices.Guid("5BE8588A-B5DA-46BC-91A7-6982803AEA2F"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
Public Class TimerTask
    Inherits Microsoft.SqlServer.Dts.Runtime.Task
    Implements IDTSComponentPersist

#Region "Properties"

    ''' <summary>
    ''' With these defaults (pause, measured from the task, every offset zero), Validate fails until
    ''' days, hours, minutes or seconds is set above zero.
    ''' </summary>
    Private _Timer_Option As TimerType = TimerType.PauseFor
    <TaskProperty()> _
    Public Property TimerOption() As TimerType
        Get
            Return _Timer_Option
        End Get
        Set(ByVal value As TimerType)
            _Timer_Option = value
        End Set
    End Property

    Private _Timer_Days As Int16 = 0
    <TaskProperty()> _
    Public Property TimerDays() As Int16
        Get
            Return _Timer_Days
        End Get
        Set(ByVal value As Int16)
            _Timer_Days = value
        End Set
    End Property

    Private _Timer_Hours As Int16 = 0
    <TaskProperty()> _
    Public Property TimerHours() As Int16
        Get
            Return _Timer_Hours
        End Get
        Set(ByVal value As Int16)
            _Timer_Hours = value
        End Set
    End Property

    Private _Timer_Minutes As Int16 = 0
    <TaskProperty()> _
    Public Property TimerMinutes() As Int16
        Get
            Return _Timer_Minutes
        End Get
        Set(ByVal value As Int16)
            _Timer_Minutes = value
        End Set
    End Property


    Private _Timer_From As TimerFromEnum = TimerFromEnum.TimerTask
    <TaskProperty()> _
    Public Property TimerFrom() As TimerFromEnum
        Get
            Return _Timer_From
        End Get
        Set(ByVal value As TimerFromEnum)
            _Timer_From = value
        End Set
    End Property

    Private _Timer_Seconds As Int16 = 0
    <TaskProperty()> _
    Public Property TimerSeconds As Int16
        Get
            Return _Timer_Seconds
        End Get
        Set(ByVal value As Int16)
            _Timer_Seconds = value
        End Set
    End Property

    ''' <summary>
    ''' The default is when this object was created, written as sortable text ("s"), which Execute
    ''' reads the same under every culture.
    ''' </summary>
    Private _Timer_Date_Time As String = DateTime.Now.ToString("s")
    <TaskProperty()> _
    Public Property TimerDateTime() As String
        Get
            Return _Timer_Date_Time
        End Get
        Set(ByVal value As String)
            _Timer_Date_Time = value
        End Set
    End Property

    Private _Timer_Variable As String = String.Empty
    <TaskProperty()> _
    Public Property TimerVariable() As String
        Get
            Return _Timer_Variable
        End Get
        Set(ByVal value As String)
            _Timer_Variable = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Adds nothing to the base behaviour; the older TimerFrom spelling is handled in LoadFromXML
    ''' instead.
    ''' </summary>
    Public Overrides Sub Update(ByRef ObjectXml As String)
        MyBase.Update(ObjectXml)

    End Sub

#Region "Validate"

    ''' <summary>
    ''' Checks run in order, and the first failing one fires one error and returns Failure;
    ''' otherwise the base result is returned. The pause check rejects only when every offset is
    ''' zero or less, so 1 day with -2 hours passes and Execute then waits 22 hours.
    ''' </summary>
    Public Overrides Function Validate(connections As Connections, _
                                       variableDispenser As VariableDispenser, _
                                       componentEvents As IDTSComponentEvents, _
                                       log As IDTSLogging) As DTSExecResult

        If TimerOption = TimerType.PauseFor And TimerDays <= 0 And TimerHours <= 0 And
            TimerMinutes <= 0 And TimerSeconds <= 0 Then
            componentEvents.FireError(0, "Validate", "Please enter a value greater than zero for days, hours, minutes or seconds.", String.Empty, 0)
            Return DTSExecResult.Failure
        End If

        ' Compares the numeric enum value rather than a named member, so any TimerFrom whose value
        ' is 0 counts as no selection.
        If TimerOption = TimerType.PauseFor And Convert.ToInt16(TimerFrom) = 0 Then
            componentEvents.FireError(0, "Validate", "Please select the object whose start time will be used.", String.Empty, 0)
            Return DTSExecResult.Failure
        End If

        If TimerOption = TimerType.ExactDateTime And TimerDateTime = String.Empty Then
            componentEvents.FireError(0, "Validate", "Please enter a date and time.", String.Empty, 0)
            Return DTSExecResult.Failure
        End If

        If TimerOption = TimerType.DateTimeVariable And TimerVariable = String.Empty Then
            componentEvents.FireError(0, "Validate", "Please select a variable.", String.Empty, 0)
            Return DTSExecResult.Failure
        End If

        Return MyBase.Validate(connections, variableDispenser, componentEvents, log)
    End Function

#End Region

#Region "Execute"

    ''' <summary>
    ''' Returns Success once the clock reaches the target; any exception, such as a value that
    ''' cannot become a date, is reported through FireError and returns Failure.
    ''' </summary>
    Public Overrides Function Execute(connections As Connections, _
                                      variableDispenser As VariableDispenser, _
                                      componentEvents As IDTSComponentEvents, _
                                      log As IDTSLogging, _
                                      transaction As Object) As DTSExecResult

        Try
            ' Both start at the moment of execution, so any TimerFrom other than Package measures
            ' the pause from when this task starts.
            Dim currentDate As DateTime = Now
            Dim fromDateTime As DateTime = Now

            Select Case TimerOption
                Case Enums.TimerType.PauseFor

                    Select Case TimerFrom
                        Case Enums.TimerFromEnum.Package
                            ' Example: the package started at 10:00:00, TimerMinutes is 5 and this
                            ' task runs at 10:03:00, so the target is 10:05:00 and the wait is
                            ' about two minutes; run at 10:06 instead, it would not wait.
                            currentDate = Convert.ToDateTime(SharedMethods.GetVariable(variableDispenser, "System::StartTime"))
                    End Select

                    fromDateTime = currentDate.AddDays(TimerDays).AddHours(TimerHours).AddMinutes(TimerMinutes).AddSeconds(TimerSeconds)


                Case Enums.TimerType.ExactDateTime
                    ' Sortable text ("s") reads the same under every culture. Older text is parsed
                    ' with the current culture; text that cannot be parsed throws, which the Catch
                    ' turns into Failure.
                    If Not DateTime.TryParseExact(TimerDateTime, "s", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, fromDateTime) Then fromDateTime = Convert.ToDateTime(TimerDateTime)

                Case Enums.TimerType.DateTimeVariable
                    ' The variable's value goes through Convert.ToDateTime, so a string value is
                    ' parsed with the current culture.
                    fromDateTime = Convert.ToDateTime(SharedMethods.GetVariable(variableDispenser, TimerVariable))


            End Select
            ' Polls once a second while blocking the thread, so the task ends up to about a second
            ' after the target; a target already past skips the loop and succeeds at once.
            Do While Now < fromDateTime
                Threading.Thread.Sleep(1000)
            Loop
            Return DTSExecResult.Success

        Catch ex As Exception
            Dim msg As String = SharedMethods.GetException(ex)
            componentEvents.FireError(Nothing, "TimerTask", String.Format("Error: {0}", msg), "", Nothing)
            Return DTSExecResult.Failure
        End Try

    End Function

#End Region

#Region "Save/Load XML"

    ''' <summary>
    ''' Rewrites the older stored value "timer_task" to the spelling of the TimerFromEnum.TimerTask
    ''' member, in the package node itself; this must happen before PropertyPersister reads the
    ''' node.
    ''' </summary>
    Public Sub LoadFromXML(node As System.Xml.XmlElement, infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML

        Dim attr1 = node.Attributes("TimerFrom")

        If attr1 IsNot Nothing AndAlso attr1.Value = "timer_task" Then
            attr1.Value = "TimerTask"
        End If

        PropertyPersister.LoadFromXML(Me, node, infoEvents)

    End Sub

    ''' <summary>
    ''' Writing is left entirely to PropertyPersister, the counterpart of the load above.
    ''' </summary>
    Public Sub SaveToXML(doc As System.Xml.XmlDocument, infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML

        PropertyPersister.SaveToXML(Me, doc)
    End Sub
#End Region

End Class
End Namespace
