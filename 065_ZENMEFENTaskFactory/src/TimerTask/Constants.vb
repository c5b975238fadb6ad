' Holds shared names for the timer task: the assembly-qualified editor type and the icon resource
' used by its registration attribute, plus one key per timer setting, each spelled exactly like
' the matching TimerTask property.
Namespace TimerTask
Public Class Constants
    Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.TimerTask.UI.TimerTaskUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
    Public Const TASK_TYPE As String = "DTS100"
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.Timer.ico"
    Public Const PROPERTY_TIMER_DAYS As String = "TimerDays"
    Public Const PROPERTY_TIMER_HOURS As String = "TimerHours"
    Public Const PROPERTY_TIMER_MINUTES As String = "TimerMinutes"
    Public Const PROPERTY_TIMER_SECONDS As String = "TimerSeconds"
    Public Const PROPERTY_TIMER_FROM As String = "TimerFrom"
    Public Const PROPERTY_TIMER_DATE_TIME As String = "TimerDateTime"
    Public Const PROPERTY_TIMER_VARIABLE As String = "TimerVariable"
    Public Const PROPERTY_TIMER_OPTION As String = "TimerOption"
End Class
End Namespace
