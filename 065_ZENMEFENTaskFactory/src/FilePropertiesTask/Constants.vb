' Holds the fixed string keys used by the file-properties task: its setting names, the file
' attribute names it reports, the two accepted source-type values, the embedded icon resource
' name, the persistence root element and the assembly-qualified UI type name. These are Const
' members, so their values are copied into each referencing assembly at compile time. Changing one
' means rebuilding every project that uses it.
Imports System.Drawing.Design

Namespace FilePropertiesTask

    Public Class Constants

#Region "Constants"

        Public Const PROPERTY_STOP_EXECUTION_ON_ERROR As String = "StopExecutionOnError"
        Public Const PROPERTY_SELECTED_SOURCETYPE As String = "SelectedSourceType"
        Public Const PROPERTY_SELECTED_VARIABLE_OR_CONNECTIONMANAGER As String = "SelectedVariableOrConnectionManager"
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
        Public Const SOURCE_PATH_TYPE_VARIABLE As String = "Variable"
        ''' <summary>
        ''' The value contains a space, so any comparison against it must use this exact text, not
        ''' the constant's name.
        ''' </summary>
        Public Const SOURCE_PATH_TYPE_CONNECTION_MANAGER As String = "Connection Manager"
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.FileProperties.ico"
        Public Const PROPERTY_DTS_PERSIST_ROOT_ELEMENT As String = "FlatFileControlFlow"
        ''' <summary>
        ''' This is an assembly-qualified type name. Its version, culture and public key token must
        ''' match the built UI assembly, or a lookup by this string will not resolve.
        ''' </summary>
        Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.FilePropertiesTask.UI.FilePropertiesTaskUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"

        Public Const TASK_TYPE As String = "DTS100"

#End Region

    End Class

End Namespace
