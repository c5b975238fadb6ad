' Gathers the SFTP task's fixed strings in one place: the assembly-qualified type name used to
' load the task's UI, a task type string, an icon file name, and the key strings for properties
' grouped by task action.
Namespace SFTPTask

    ''' <summary>
    ''' NotInheritable together with the private constructor means the class is never subclassed or
    ''' created; members are read as Constants.Name.
    ''' </summary>
    Public NotInheritable Class Constants

        ' Pipeline Execution Constants
        Public Const PropertyFileUiDescription As String = "ZENMEFEN.TaskFactory.SFTPTask.UI.SFTPTaskUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
        ' Script Task Constants
        Public Const TaskType As String = "DTS100"
        ''' <summary>
        ''' The icon name is a plain string, resolved by whatever code loads it.
        ''' </summary>
        Public Const IconFile As String = "ZENMEFEN.TaskFactory.SecureFTP.ico"

        ' property keys
        Public Const TaskAction As String = "TaskAction"
        ''' <summary>
        ''' Each key's string value, not the member name, is what is stored and looked up, so
        ''' changing a value changes the key.
        ''' </summary>
        Public Const StopPackageOnFailure As String = "StopPackageOnFailure"
        Public Const FileFilter As String = "FileFilter"
        Public Const ResultVariable As String = "ResultVariable"

        ' Download constants
        Public Const LocalPathStoredInVariable As String = "LocalPathStoredInVariable"
        Public Const LocalConnectionManagerName As String = "LocalConnectionManagerName"
        Public Const OverwriteLocalFile As String = "OverwriteLocalFile"

        ' Upload constants
        Public Const RemoteFtpConnectionName As String = "RemoteFTPConnectionName"
        Public Const RemotePathStoredInVariable As String = "RemotePathStoredInVariable"
        Public Const RemotePathContainsFileName As String = "RemotePathContainsFileName"
        Public Const RemoteDirectoryOrFile As String = "RemoteDirectoryOrFile"
        Public Const OverwriteRemoteFile As String = "OverwriteRemoteFile"
        Public Const LocalFileVariableName As String = "LocalFileVariableName"

        ' Remote File Exists constants
        Public Const IncludeSubdirectories As String = "IncludeSubdirectories"
        Public Const LocalFileFilter As String = "LocalFileFilter"

        ' Rename Remote File constants
        Public Const NewFileName As String = "NewFileName"

        ''' <summary>
        ''' A private empty constructor blocks instantiation from outside the class.
        ''' </summary>
        Private Sub New()
        End Sub

    End Class

End Namespace
