Namespace CompressionTask
    ''' <summary>
    ''' A class that defines constants used by the CompressionTask and CompressionTaskUI
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Constants
        ''' <summary>
        ''' The UI to user. This needs to be replicated in order to avoid circular references at design time and runtime.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.CompressionTask.UI.CompressionTaskUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
        ''' <summary>
        ''' The type of task.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const TASK_TYPE As String = "DTS100"
        ''' <summary>
        ''' The icon displayed on the dtsx designer.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.CompressionTask.ico"

        ''' <summary>
        ''' The name of the task action property.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const PROPERTY_TASKACTION As String = "TaskAction"
        ''' <summary>
        ''' The name of the multiple property.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const PROPERTY_COMPRESSIONLEVEL As String = "ZipCompressionLevel"
        ''' <summary>
        ''' The name of the compression type peroperty.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const PROPERTY_COMPRESSIONTYPE As String = "CompressionType"

        ''' <summary>
        ''' The name of the password.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const PROPERTY_PASSWORD As String = "Password"

        ''' <summary>
        ''' The name of the temporary directory.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const PROPERTY_TEMPORARYDIRECTORY As String = "TemporaryDirectory"

        ''' <summary>
        ''' The source variable name.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const PROPERTY_SOURCE As String = "Source"
        ''' <summary>
        ''' The property value name of the source variable.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const PROPERTY_ISSOURCEVARIABLE As String = "IsSourceVariable"
        ''' <summary>
        ''' The destination variable name.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const PROPERTY_DESTINATION As String = "Destination"

        ''' <summary>
        ''' The property value name of the destination variable.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const PROPERTY_ISDESTINATIONVARIABLE As String = "IsDestinationVariable"
        ''' <summary>
        ''' The property name for creating a self extracting zip file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const PROPERTY_CREATESELFEXTRACTINGEXE As String = "CreateSelfExtractingExe"
        ''' <summary>
        ''' The property name for include sub directories which is only used for zip files.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const PROPERTY_INCLUDESUBDIRECTORIES As String = "IncludeSubdirectories"

        ''' <summary>
        ''' Each PROPERTY_ value equals the name of a CompressionTask property. Keep the two in step
        ''' when renaming either one.
        ''' </summary>
        Public Const PROPERTY_OVERWRITEDESTINATION As String = "OverwriteDestination"
        Public Const PROPERTY_CODEPAGE As String = "CodePage"
        ''' <summary>
        ''' CompressionTask does not assign this value; its CodePage field starts at 0.
        ''' </summary>
        Public Const DefaultCodePage As Integer = 437


    End Class
End Namespace
