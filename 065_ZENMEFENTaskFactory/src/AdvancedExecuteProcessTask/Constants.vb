Option Explicit On
Option Strict On

''' <summary>
''' Holds constant values for this Task
''' </summary>
Namespace AdvancedExecuteProcessTask
Public Class Constants

    'Holds constants used in the DTSX XML persistance file
    Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask.UI.AdvancedExecuteProcessTaskUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
    Public Const TASK_TYPE As String = "DTS100"
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.AdvancedExecuteProcess.ico"
    ''' <summary>
    ''' These names key the saved settings, so changing either value stops existing packages from
    ''' finding their stored process steps and fail flag.
    ''' </summary>
    Public Const PROPERTY_PROCESSSTEPS As String = "ProcessSteps"
    Public Const PROPERTY_FAILTASK As String = "FailTaskIfStepUnsuccessful"

End Class
End Namespace
