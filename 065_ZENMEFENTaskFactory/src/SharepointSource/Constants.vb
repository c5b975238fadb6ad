' Holds the string keys, a batch-size limit, an embedded icon resource name and a UI type name for
' the SharePoint source component.
Imports Microsoft.SqlServer.Dts.Pipeline

#If SQL2016 Then
Imports Microsoft.SqlServer.Dts.DtsBase
#End If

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
    ''' The only numeric value here: a count (5000) rather than a key string.
    ''' </summary>
    Public Const MaxBatchSize As Integer = 5000
    Public Const View As String = "InputView"
    Public Const ViewID As String = "InputViewID"
    Public Const Choices As String = "Choices"
    Public Const FieldType As String = "FieldType"
    Public Const FilterCriteria As String = "FilterCriteria"
    Public Const IconFile As String = "ZENMEFEN.TaskFactory.sharepoint_source.ico"

    ''' <summary>
    ''' Assembly-qualified type name giving type, assembly, version, culture and public key token,
    ''' so the UI type can be resolved from this string alone.
    ''' </summary>
    Public Const UiTypeName As String = "ZENMEFEN.TaskFactory.SharepointSource.UI.SharepointSourceUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

    Public Const ExtraQueryOptions As String = "Extra Query Options"
    Public Const UseAdvancedQuery As String = "Use Advanced Query"
    ''' <summary>
    ''' Declared Shared rather than Const, so these two strings are fields that can be reassigned at
    ''' run time.
    ''' </summary>
    Public Shared IncludeFolders As String = "IncludeFolders"
    Public Shared IncludeHidden As String = "IncludeHiddenColumns"
End Class
End Namespace
