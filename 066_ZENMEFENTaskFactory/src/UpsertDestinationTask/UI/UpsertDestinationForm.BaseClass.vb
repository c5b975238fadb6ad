Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory.HTMLEditor
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities140
Imports ZENMEFEN.TaskFactory.UpsertDestinationTask.Core
Imports ZENMEFEN.TaskFactory.UpsertDestinationTask.Core.Schema
Imports ZENMEFEN.TaskFactory140
Imports ZENMEFEN.TaskFactory.Common
Imports System.Data.SqlClient

Namespace UpsertDestinationTask.UI
    Partial Public Class UpsertDestinationForm
        Inherits MappedColumnsBaseForm

#Region "Variables"
#End Region

    End Class
End Namespace
