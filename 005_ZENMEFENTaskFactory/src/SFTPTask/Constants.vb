' Gathers shared string constants for an SFTP task: an assembly-qualified UI type name, a task
' type, an icon file name and the key strings for the task's settings. It holds no logic, and
' other code reads these values directly.
Namespace SFTPTask
Public NotInheritable Class Constants
#Region "Assembly Info"

    ''' <summary>
    ''' Assembly-qualified type name, in the form the runtime uses to load a type by name: type,
    ''' assembly, version, culture and public key token.
    ''' </summary>
    Public Const PropertyFileUiDescription As String = "ZENMEFEN.TaskFactory.SFTPTask.UI.SFTPTaskUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"

#End Region

#Region "Task Info"
    Public Const TaskType As String = "DTS100"
    Public Const IconFile As String = "ZENMEFEN.TaskFactory.SecureFTP.ico"
#End Region

#Region "Property Paths"

    ''' <summary>
    ''' Each value below is the literal key string, so changing a value changes the key, while
    ''' renaming a constant does not.
    ''' </summary>
    Public Const TaskAction As String = "TaskAction"
    Public Const StopPackageOnFailure As String = "StopPackageOnFailure"
    Public Const FileFilter As String = "FileFilter"
    Public Const ResultVariable As String = "ResultVariable"

    Public Const LocalPathStoredInVariable As String = "LocalPathStoredInVariable"
    Public Const LocalConnectionManagerName As String = "LocalConnectionManagerName"
    Public Const OverwriteLocalFile As String = "OverwriteLocalFile"

    ''' <summary>
    ''' The value spells FTP in capitals while the constant name does not, and only the string value
    ''' is what gets used.
    ''' </summary>
    Public Const RemoteFtpConnectionName As String = "RemoteFTPConnectionName"
    Public Const RemotePathStoredInVariable As String = "RemotePathStoredInVariable"
    Public Const RemotePathContainsFileName As String = "RemotePathContainsFileName"
    Public Const RemoteDirectoryOrFile As String = "RemoteDirectoryOrFile"
    Public Const OverwriteRemoteFile As String = "OverwriteRemoteFile"


    Public Const LocalFileVariableName As String = "LocalFileVariableName"
    Public Const IncludeSubdirectories As String = "IncludeSubdirectories"
    Public Const LocalFileFilter As String = "LocalFileFilter"
    Public Const NewFileName As String = "NewFileName"

#End Region

#Region "Constructor"
    ''' <summary>
    ''' A private constructor together with NotInheritable means the class cannot be created or
    ''' derived from, so it serves only as a holder of Const members.
    ''' </summary>
    Private Sub New()
    End Sub
#End Region
End Class
End Namespace
