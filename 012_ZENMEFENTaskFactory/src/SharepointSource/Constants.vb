' Gathers the fixed names shared across the SharePoint source code: text keys for its settings, an
' integer limit on batch size, an embedded icon resource name and an assembly-qualified UI type
' name.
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
        ''' An Integer limit, unlike the string setting name BatchSize.
        ''' </summary>
        Public Const MaxBatchSize As Integer = 5000
        Public Const View As String = "InputView"
        Public Const ViewID As String = "InputViewID"
        Public Const Choices As String = "Choices"
        Public Const FieldType As String = "FieldType"
        Public Const FilterCriteria As String = "FilterCriteria"

        Public Const IconFile As String = "ZENMEFEN.TaskFactory.sharepoint_source.ico"
        ''' <summary>
        ''' Uses the .NET assembly-qualified format: full type name, then assembly name, version,
        ''' culture and public key token, separated by commas.
        ''' </summary>
        Public Const UiTypeName As String = "ZENMEFEN.TaskFactory.SharepointSource.UI.SharepointSourceUI,ZENMEFEN.TaskFactory110.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

        ''' <summary>
        ''' Shared fields rather than Const, so neither can appear in attribute arguments or other
        ''' constant expressions.
        ''' </summary>
        Public Shared IncludeFolders As String = "IncludeFolders"
        Public Shared IncludeHidden As String = "IncludeHiddenColumns"
        Public Const ExtraQueryOptions As String = "Extra Query Options"
        Public Const UseAdvancedQuery As String = "Use Advanced Query"
    End Class
End Namespace
