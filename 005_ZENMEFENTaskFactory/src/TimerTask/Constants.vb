' Holds the string constants the timer task uses: the designer UI type name, task type and icon
' given to its DtsTask attribute, and one name string per persisted timer property.
Namespace TimerTask
Public Class Constants
    Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.TimerTask.UI.TimerTaskUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
    Public Const TASK_TYPE = "DTS100"
    Public Const ICON_FILE = "ZENMEFEN.TaskFactory.Timer.ico"

    ''' <summary>
    ''' Each PROPERTY_TIMER_ value is spelled exactly like the matching TimerTask property name.
    ''' </summary>
    Public Const PROPERTY_TIMER_DAYS = "TimerDays"
    Public Const PROPERTY_TIMER_HOURS = "TimerHours"
    Public Const PROPERTY_TIMER_MINUTES = "TimerMinutes"
    Public Const PROPERTY_TIMER_SECONDS = "TimerSeconds"
    Public Const PROPERTY_TIMER_FROM = "TimerFrom"
    Public Const PROPERTY_TIMER_DATE_TIME = "TimerDateTime"
    Public Const PROPERTY_TIMER_VARIABLE = "TimerVariable"
    Public Const PROPERTY_TIMER_OPTION = "TimerOption"

End Class
End Namespace
