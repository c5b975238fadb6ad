' Holds the string keys that name component settings, plus one numeric limit and two strings that
' locate resources, as shared values in one class.
Namespace SharepointSource
Public Class Constants
    Public Const BatchSize As String = "BatchSize"
    Public Const Query As String = "InputQuery"
    Public Const IsRecursive As String = "IsRecursive"
    Public Const List As String = "InputList"
    Public Const RemoveIDsFromResults As String = "RemoveIDsFromResults"
    Public Const DownloadAttachments As String = "Download Attachments"
    Public Const DownloadAttachmentsDirectory As String = "Download Attachments Directory"
    ''' <summary>
    ''' Unlike the keys around it, this is a number, 5000, not a setting name.
    ''' </summary>
    Public Const MaxBatchSize As Integer = 5000
    Public Const View As String = "InputView"
    Public Const ViewID As String = "InputViewID"
    Public Const Choices As String = "Choices"
    Public Const FieldType As String = "FieldType"
    Public Const FilterCriteria As String = "FilterCriteria"
    Public Const IconFile As String = "ZENMEFEN.TaskFactory.sharepoint_source.ico"
    ''' <summary>
    ''' Assembly-qualified type name, with the type, assembly, version, culture and public key token
    ''' separated by commas.
    ''' </summary>
    Public Const UiTypeName As String = "ZENMEFEN.TaskFactory.SharepointSource.UI.SharepointSourceUI,ZENMEFEN.TaskFactory130.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
    Public Const ExtraQueryOptions As String = "Extra Query Options"
    Public Const UseAdvancedQuery As String = "Use Advanced Query"
    ''' <summary>
    ''' These two are Shared fields, not Const, so their values can be reassigned at run time.
    ''' </summary>
    Public Shared IncludeFolders As String = "IncludeFolders"
    Public Shared IncludeHidden As String = "IncludeHiddenColumns"
End Class
End Namespace
