' Holds the fixed key strings a SharePoint source component uses to store and read its settings,
' plus a batch size limit, an embedded icon resource name and the assembly-qualified name of its
' editor UI type.
#Region "Imports"

Imports System.Collections.Generic
Imports Microsoft.VisualBasic


#End Region

Namespace SharepointSource


    Public Class Constants

#Region "Constants"
        Public Const BatchSize As String = "BatchSize"
        Public Const Query As String = "InputQuery"
        Public Const IsRecursive As String = "IsRecursive"
        Public Const List As String = "InputList"
        Public Shared IncludeFolders As String = "IncludeFolders"
        Public Shared IncludeHidden As String = "IncludeHiddenColumns"
        Public Const RemoveIDsFromResults As String = "RemoveIDsFromResults"
        ''' <summary>
        ''' These keys contain spaces, so any lookup must use them exactly as written.
        ''' </summary>
        Public Const DownloadAttachments As String = "Download Attachments"
        Public Const DownloadAttachmentsDirectory As String = "Download Attachments Directory"
        ''' <summary>
        ''' A numeric limit, not a setting key.
        ''' </summary>
        Public Const MaxBatchSize As Integer = 5000
        Public Const View As String = "InputView"
        Public Const ViewID As String = "InputViewID"
        Public Const Choices As String = "Choices"
        Public Const FieldType As String = "FieldType"
        Public Const FilterCriteria As String = "FilterCriteria"
        
        Public Const IconFile As String = "ZENMEFEN.TaskFactory.sharepoint_source.ico"
        ''' <summary>
        ''' Resolving this name needs the UI assembly's name, version, culture and token all to
        ''' match the deployed build.
        ''' </summary>
        Public Const UiTypeName As String = "ZENMEFEN.TaskFactory.SharepointSource.UI.SharepointSourceUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
        Public Const ExtraQueryOptions As String = "Extra Query Options"
        Public Const UseAdvancedQuery As String = "Use Advanced Query"

#End Region


    End Class

End Namespace
