Imports System
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Security.Permissions
Imports System.Management
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Microsoft.SqlServer.Dts
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Management
Imports Microsoft.DataWarehouse.Design
Imports Microsoft.DataTransformationServices.Controls
Imports Microsoft.DataTransformationServices.VsIntegration
Imports Microsoft.SqlServer.Dts.Design
Imports Microsoft.SqlServer.IntegrationServices.Designer.Model
Imports Microsoft.SqlServer.Dts.Tasks.FileSystemTask
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Management.Smo


Namespace DynamicData.UI
Partial Public Class DynamicDataForm
      Inherits ZENMEFEN.TaskFactory.BaseForm

#Region "Windows Form Designer generated code"



#End Region

End Class
End Namespace
