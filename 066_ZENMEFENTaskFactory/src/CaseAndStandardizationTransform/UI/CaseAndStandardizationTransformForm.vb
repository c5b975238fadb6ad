' Sets up the configuration dialog for the Case Transform data flow component on top of the shared
' data-cleansing form. The constructor hands the designer context to the base form, selects which
' actions definition it uses, and then builds the controls. The property overrides pin the task as
' non-free and fix its help key. On load, the header shows this component's name, description and
' icon, and any failure there is reported before the dialog closes.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System
Imports System.ComponentModel.Design
Imports Microsoft.SqlServer.Dts.Design

Namespace CaseAndStandardizationTransform.UI
Partial Public Class CaseAndStandardizationTransformForm
    Inherits BaseDataCleansingUIForm

    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
        MyBase.New(connections, variables, metaData, serviceProvider)
        ' The actions XML name and the "CaseAndStandardization" key go to the base form before
        ' InitializeComponent, so the base has both before the designer controls exist.
        Me.SetActions("ZENMEFEN.TaskFactory.CaseAndStandardizationActions.xml", "CaseAndStandardization")
        InitializeComponent()
    End Sub


#Region "Properties"

    ''' <summary>
    ''' The getter always returns False and the setter discards its value, so nothing the base form
    ''' assigns can mark this task as free.
    ''' </summary>
    Protected Overrides Property IsFreeTask As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            'Keep it false (Premium Task Component)
        End Set
    End Property

    ''' <summary>
    ''' The setter ignores assignments, so this help key is always the one returned.
    ''' </summary>
    Protected Overrides Property HelpLinkURL As String
        Get
            Return "taskfactory-help-casetransform"
        End Get
        Set(ByVal value As String)
            ' Keep it in this format
        End Set
    End Property

#End Region

    Private Sub BaseForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "Case Transform"
            TaskDescriptionLabel.Text = "Configure the properties below to case data in your data flow"
            IconPictureBox.Image = My.Resources.CaseTransform_small

        Catch ex As Exception
            ' The error is shown with this form as owner before Close, so the user sees why the
            ' dialog went away.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()
        End Try
    End Sub

End Class
End Namespace
