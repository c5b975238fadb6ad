' String constants shared by the file-properties task: the names of its configurable properties,
' the two source-path type values, and the icon, UI type and task type given to the DtsTask
' attribute on FileProperties. The File_ names are spelled exactly like the task's public
' properties and label the warning raised when a variable cannot be set.
Namespace FilePropertiesTask
Public Class Constants

    ''' <summary>
    ''' These three match the configuration properties of the same names on FileProperties.
    ''' </summary>
    Public Const PROPERTY_STOP_EXECUTION_ON_ERROR As String = "StopExecutionOnError"
    Public Const PROPERTY_SELECTED_SOURCETYPE As String = "SelectedSourceType"
    Public Const PROPERTY_SELECTED_VARIABLE_OR_CONNECTIONMANAGER As String = "SelectedVariableOrConnectionManager"

    ''' <summary>
    ''' Each File_ name matches a FileProperties property whose value is the name of the package
    ''' variable that receives one file fact; SetSingleValue uses these names only in its warning
    ''' text.
    ''' </summary>
    Public Const PROPERTY_FILENAME As String = "File_FileName"
    Public Const PROPERTY_EXTENSION As String = "File_Extension"
    Public Const PROPERTY_CREATIONTIME As String = "File_CreationTime"
    Public Const PROPERTY_CREATIONTIMEUTC As String = "File_CreationTimeUtc"
    Public Const PROPERTY_LASTACCESSTIMEUTC As String = "File_LastAccessTimeUtc"
    Public Const PROPERTY_LASTACCESSTIME As String = "File_LastAccessTime"
    Public Const PROPERTY_LASTWRITETIME As String = "File_LastWriteTime"
    Public Const PROPERTY_LASTWRITETIMEUTC As String = "File_LastWriteTimeUtc"
    Public Const PROPERTY_FILEINUSE As String = "File_FileInUse"

    Public Const PROPERTY_HIDDEN As String = "File_Hidden"
    Public Const PROPERTY_READONLY As String = "File_Readonly"
    Public Const PROPERTY_COMPRESSED As String = "File_Compressed"

    Public Const PROPERTY_ARCHIVED As String = "File_Archived"
    Public Const PROPERTY_ENCRYPTED As String = "File_Encrypted"

    Public Const PROPERTY_FILECONTENT As String = "File_Content"
    Public Const PROPERTY_FILESIZE As String = "File_Size"
    Public Const PROPERTY_FILEEXISTS As String = "File_Exists"

    ''' <summary>
    ''' Execute compares SelectedSourceType with the connection-manager value exactly, so any other
    ''' text, including this Variable value or an empty string, reads the path from a variable. Both
    ''' values also appear in the missing-file message.
    ''' </summary>
    Public Const SOURCE_PATH_TYPE_VARIABLE As String = "Variable"
    Public Const SOURCE_PATH_TYPE_CONNECTION_MANAGER As String = "Connection Manager"

    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.FileProperties.ico"

    ''' <summary>
    ''' Root Element name needed for PropertyPersister
    ''' </summary>
    Public Const PROPERTY_DTS_PERSIST_ROOT_ELEMENT As String = "FlatFileControlFlow"
    Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.FilePropertiesTask.UI.FilePropertiesTaskUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
    Public Const TASK_TYPE As String = "DTS100"


End Class
End Namespace
