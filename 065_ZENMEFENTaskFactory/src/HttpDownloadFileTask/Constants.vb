' Holds the string constants shared by the HTTP download file task: its icon resource, its task
' type, its editor's type name and the names of its stored properties.
Namespace HttpDownloadFileTask
    Public Class Constants
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.HttpDownloadFile.ico"
        ''' <summary>
        ''' Each PROPERTY_ value is a lookup key, so renaming one changes which property code using
        ''' it reads or writes.
        ''' </summary>
        Public Const PROPERTY_HTTPCONNECTIONMANAGERNAME As String = "HttpConnectionManagerName"
        Public Const PROPERTY_FILETODOWNLOADURL As String = "FileToDownloadURL"
        Public Const PROPERTY_FILETODOWNLOADSTORAGEVALUE As String = "FileToDownloadStorageValue"
        Public Const PROPERTY_STOPPACKAGEONFAILURE As String = "StopPackageOnFailure"
        Public Const PROPERTY_LOCALPATHSTORAGEVALUE As String = "LocalPathStorageValue"
        Public Const PROPERTY_LOCALFILEVALUE As String = "LocalFileValue"
        Public Const PROPERTY_OVERWRITELOCALFILE As String = "OverwriteLocalFile"
        Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.HttpDownloadFileTask.UI.HttpDownloadFileTaskUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
        Public Const TASK_TYPE As String = "DTS100"
    End Class
End Namespace
