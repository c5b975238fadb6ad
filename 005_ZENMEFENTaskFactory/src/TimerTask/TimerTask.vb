' Integration Services control-flow task that blocks until a computed end time passes. Execute
' picks the end time by TimerOption: a duration added to the task's or the package's start, a
' fixed date-time text, or a date read from a package variable. It then polls the clock each
' second until that time is reached. Validate rejects settings Execute cannot use, and the
' persistence methods hand property reading and writing to PropertyPersister.
Imports System
Imports System.Data.OleDb
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.TimerTask.Enums
Imports ZENMEFEN.TaskFactory.TimerTask.PropertyPersister

Namespace TimerTask
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.Runtime.InteropServices.Guid("5BE8588A-B5DA-46BC-91A7-6982803AEA2F"), DtsTask( _
    DisplayName:="TF Timer Task", _
    Description:="Task to pause execution of package", _
    TaskContact:="Example Software, Inc; Task Factory (c) 2009 - 2011 Example Software, Inc; http://www.vendor.example;support@vendor.example", _
    UITypeName:=Constants.PROPERTY_FILE_UI_DESCRIPTION, _
    IconResource:=Constants.ICON_FILE, _
    TaskType:=Constants.TASK_TYPE _
)> Public Class TimerTask
    Inherits Task
    Implements IDTSComponentPersist

#Region "Properties"

    ''' <summary>
    ''' With this default and all four durations at zero, Validate fails until at least one of days,
    ''' hours, minutes or seconds is above zero.
    ''' </summary>
    <TaskProperty()> _
    Public Property TimerOption As TimerType = TimerType.PauseFor

    <TaskProperty()> _
    Public Property TimerDays As Int16 = 0

    <TaskProperty()> _
    Public Property TimerHours As Int16 = 0

    <TaskProperty()> _
    Public Property TimerMinutes As Int16 = 0

    <TaskProperty()> _
    Public Property TimerFrom As TimerFromEnum = TimerFromEnum.TimerTask

    <TaskProperty()> _
    Public Property TimerSeconds As Int16 = 0

    ''' <summary>
    ''' Defaults to the current time as sortable text ("s"), which Execute reads the same under
    ''' every culture.
    ''' </summary>
    <TaskProperty()> _
    Public Property TimerDateTime As String = Now.ToString("s")

    ''' <summary>
    ''' Holds the name of the package variable read in DateTimeVariable mode; left empty, Validate
    ''' fails for that mode.
    ''' </summary>
    <TaskProperty()> _
    Public Property TimerVariable As String = String.Empty

#End Region

    Public Overrides Sub Update(ByRef ObjectXml As String)
        MyBase.Update(ObjectXml)
    End Sub

    Public Overrides Function Validate(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variableDispenser As Microsoft.SqlServer.Dts.Runtime.VariableDispenser, ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents, _
         ByVal log As Microsoft.SqlServer.Dts.Runtime.IDTSLogging) As Microsoft.SqlServer.Dts.Runtime.DTSExecResult
        ' Each branch checks only the settings its own TimerOption uses, so an empty TimerVariable
        ' is accepted in PauseFor mode. The first failing branch fires one error, and settings
        ' that pass go on to base validation.
        If TimerOption = TimerType.PauseFor And TimerDays <= 0 And TimerHours <= 0 And TimerMinutes <= 0 And TimerSeconds <= 0 Then
            componentEvents.FireError(0, "Validate", "Please enter a value greater than zero for days, hours, minutes or seconds.", String.Empty, 0)
            Return DTSExecResult.Failure
        ElseIf TimerOption = TimerType.PauseFor And Convert.ToInt16(TimerFrom) = 0 Then
            componentEvents.FireError(0, "Validate", "Please select the object whose start time will be used.", String.Empty, 0)
            Return DTSExecResult.Failure
        ElseIf TimerOption = TimerType.ExactDateTime And TimerDateTime = String.Empty Then
            componentEvents.FireError(0, "Validate", "Please enter a date and time.", String.Empty, 0)
            Return DTSExecResult.Failure
        ElseIf TimerOption = TimerType.DateTimeVariable And TimerVariable = String.Empty Then
            componentEvents.FireError(0, "Validate", "Please select a variable.", String.Empty, 0)
            Return DTSExecResult.Failure
        End If
        Return MyBase.Validate(connections, variableDispenser, componentEvents, log)
    End Function

    Public Overrides Function Execute(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variableDispenser As Microsoft.SqlServer.Dts.Runtime.VariableDispenser, ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents,
     ByVal log As Microsoft.SqlServer.Dts.Runtime.IDTSLogging, ByVal transaction As Object) As Microsoft.SqlServer.Dts.Runtime.DTSExecResult

        Try

            Dim startTime As DateTime = Now
            Dim endTime As DateTime = Now

            Select Case TimerOption

                Case TimerType.PauseFor

                    If TimerFrom = TimerFromEnum.Package Then

                        ' Package mode measures from System::StartTime, so time already spent
                        ' earlier in the package counts. With a package start of 10:00:00,
                        ' TimerMinutes 5 and this task beginning at 10:03:00, the wait ends at
                        ' 10:05:00, about two minutes later.
                        startTime = Convert.ToDateTime(SharedMethods.GetVariable(variableDispenser, "System::StartTime"))

                    End If

                    endTime = startTime.AddDays(TimerDays)
                    endTime = endTime.AddHours(TimerHours)
                    endTime = endTime.AddMinutes(TimerMinutes)
                    endTime = endTime.AddSeconds(TimerSeconds)

                Case TimerType.ExactDateTime

                    ' Sortable text ("s") reads the same under every culture. Older text is parsed
                    ' with the culture in effect at run time.
                    If Not DateTime.TryParseExact(TimerDateTime, "s", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, endTime) Then endTime = Convert.ToDateTime(TimerDateTime)

                Case TimerType.DateTimeVariable

                    ' Convert.ToDateTime accepts a DateTime value or text parsed in the run-time
                    ' culture; anything else throws and ends in the Catch below.
                    endTime = Convert.ToDateTime(SharedMethods.GetVariable(variableDispenser, TimerVariable))

            End Select

            ' Polls once a second until the clock reaches endTime, so the pause can overrun by up
            ' to a second. An end time already in the past returns Success at once.
            While Now.CompareTo(endTime) = -1

                Threading.Thread.Sleep(1000)

            End While

            Return DTSExecResult.Success

        Catch ex As Exception

            ' Any failure, such as an unreadable date or a missing variable, is reported as one
            ' error event, and the task returns Failure instead of throwing.
            Dim message As String = SharedMethods.GetException(ex)

            componentEvents.FireError(0, "TimerTask", String.Format("Error: {0}", message), "", 0)

            Return DTSExecResult.Failure

        End Try

    End Function

    Sub LoadFromXML(ByVal node As System.Xml.XmlElement, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML

        ' Saved packages that store TimerFrom as timer_task have the attribute rewritten in place
        ' to the enum member name TimerTask before PropertyPersister reads the node.
        Dim TimerFromProperty As Xml.XmlAttribute = node.Attributes("TimerFrom")

        If TimerFromProperty IsNot Nothing AndAlso TimerFromProperty.Value = "timer_task" Then TimerFromProperty.Value = "TimerTask"

        PropertyPersister.LoadFromXML(Me, node, infoEvents)

    End Sub

    Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML

        ' Writing is left entirely to PropertyPersister, the counterpart of the LoadFromXML call
        ' above.
        PropertyPersister.SaveToXML(Me, doc)

    End Sub

End Class
End Namespace
