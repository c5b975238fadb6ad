' Sets up the configuration dialog for the Null Handler data flow component through the shared
' data-cleansing form. The constructor passes the designer context to the base, selects the
' null-handler actions definition, and then builds the controls. On load, the header gets this
' component's name, description and icon, and any error there is shown before the dialog closes.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System
Imports System.ComponentModel.Design
Imports Microsoft.SqlServer.Dts.Design

Namespace NullHandlerTransform.UI
Public Class NullHandlerTransformForm
    Inherits BaseDataCleansingUIForm

    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
        MyBase.New(connections, variables, metaData, serviceProvider)
        ' The actions XML name and the "NullHandler" key reach the base form before
        ' InitializeComponent runs.
        Me.SetActions("ZENMEFEN.TaskFactory.NullHandlerActions.xml", "NullHandler")
        InitializeComponent()
    End Sub


#Region "Properties"

    ''' <summary>
    ''' Assignments are ignored, so this help key never changes.
    ''' </summary>
    Protected Overrides Property HelpLinkURL As String
        Get
            Return "taskfactory-help-nullhandler"
        End Get
        Set(ByVal value As String)
            ' Keep it in this format
        End Set
    End Property

#End Region

    Private Sub BaseForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "Null Handler Transform"
            TaskDescriptionLabel.Text = "Configure the properties below to handle nulls in your data flow"
            IconPictureBox.Image = My.Resources.NULLHandler_small
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            ' The dialog closes only after the error message has been shown.
            Me.Close()
        End Try
    End Sub

End Class
End Namespace
