' Provides the settings form for the case transform, built on the shared data-cleansing base form.
' The constructor passes the component's connections, variables, metadata and service provider to
' the base form. It then names an embedded XML action list and its key before the designer
' controls are built. On load, only the header text and icon are set.
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace CaseAndStandardizationTransform.UI
Public Class CaseAndStandardizationTransformForm
    Inherits BaseDataCleansingUIForm

    ''' <summary>
    ''' This form reports False whatever is assigned, because the setter ignores its value.
    ''' </summary>
    Protected Overrides Property IsFreeTask() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            'DO NOTHING
        End Set
    End Property

    ''' <summary>
    ''' This is a fixed help key, not a full address. Writes to it are discarded.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-casetransform"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

#Region " Constructors "

    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider)
        MyBase.New(connections, variables, metaData, serviceProvider)
        ' The action list is chosen by embedded resource name plus a group key. It is set before
        ' the designer controls exist.
        SetActions("ZENMEFEN.TaskFactory.CaseAndStandardizationActions.xml", "CaseAndStandardization")
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Despite its name, this handler is bound to this form's own Load event.
    ''' </summary>
    Private Sub NullHandlerTransformForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            TaskNameLabel.Text = "Case Transform"
            TaskDescriptionLabel.Text = "Configure the properties below to case data in your data flow"
            IconPictureBox.Image = My.Resources.CaseTransform_small

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()
        End Try
    End Sub

#End Region

End Class
End Namespace
