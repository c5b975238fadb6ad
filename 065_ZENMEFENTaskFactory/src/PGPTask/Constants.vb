' Holds the string constants for the PGP task: an icon resource name, the UI type name, the task
' type, and the names under which the task's settings are identified.
Namespace PGPTask
    Public Class Constants
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.pgp.ico"
        Public Const PROPERTY_TASKACTION As String = "TaskAction"
        Public Const PROPERTY_SOURCEFILE As String = "SourceFile"
        ''' <summary>
        ''' Each name ending in IsVariable is a separate flag setting alongside the value it
        ''' qualifies, for example SourceFile.
        ''' </summary>
        Public Const PROPERTY_SOURCEFILEISVARIABLE As String = "SourceFileIsVariable"
        Public Const PROPERTY_SOURCEFILEISSIGNED As String = "SourceFileIsSigned"
        Public Const PROPERTY_DESTINATIONFILE As String = "DestinationFile"
        Public Const PROPERTY_DESTINATIONFILEISVARIABLE As String = "DestinationFileIsVariable"
        Public Const PROPERTY_PUBLICKEYRING As String = "PublicKeyRing"
        Public Const PROPERTY_PUBLICKEYRINGISVARIABLE As String = "PublicKeyRingIsVariable"
        Public Const PROPERTY_SELECTEDKEYS As String = "SelectedKeys"
        Public Const PROPERTY_PRIVATEKEYRING As String = "PrivateKeyRing"
        Public Const PROPERTY_PRIVATEKEYRINGISVARIABLE As String = "PrivateKeyRingIsVariable"
        Public Const PROPERTY_OVERWRITEEXISTINGFILE As String = "OverwriteExistingFile"
        Public Const PROPERTY_OUTPUTASASCII As String = "OutputAsAscii"
        Public Const PROPERTY_PASSWORD As String = "Password"
        Public Const PROPERTY_INCLUDEFILEDATA As String = "IncludeFileData"
        Public Const PROPERTY_RESULTSVARIABLE As String = "ResultsVariable"
        Public Const PROPERTY_USEOLDFORMAT As String = "UseOldFormat"
        Public Const PROPERTY_REMOVESOURCE As String = "RemoveSource"
        Public Const PROPERTY_VERIFYSIGNATURE As String = "VerifySignature"
        ''' <summary>
        ''' Assembly-qualified type name, in order: type, assembly, version, culture and public key
        ''' token.
        ''' </summary>
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.PGPTask.UI.PGPTaskUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
        ''' <summary>
        ''' Same task type text as the DtsTask attribute on the HTTP download task.
        ''' </summary>
        Public Const TASK_TYPE As String = "DTS100"
    End Class
End Namespace
