' Provides the settings form for the null handler transform, built on the shared data-cleansing
' base form. The constructor forwards the component's connections, variables, metadata and service
' provider. It then selects the null-handler action list from an embedded XML resource. The Load
' handler fills in the header label, description and icon.
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace NullHandlerTransform.UI
Public Class NullHandlerTransformForm
    Inherits BaseDataCleansingUIForm

    ''' <summary>
    ''' The help key is fixed, and any value assigned is dropped.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-nullhandler"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

#Region " Constructors "

    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider)
        MyBase.New(connections, variables, metaData, serviceProvider)
        ' Passes the embedded resource name and the group key, which together pick this form's
        ' actions. This happens before the designer controls are built.
        SetActions("ZENMEFEN.TaskFactory.NullHandlerActions.xml", "NullHandler")
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub NullHandlerTransformForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            TaskNameLabel.Text = "Null Handler Transform"
            TaskDescriptionLabel.Text = "Configure the properties below to handle nulls in your data flow"
            IconPictureBox.Image = My.Resources.NULLHandler_small

        Catch ex As Exception
            ' An error while setting the header is shown to the user, and the form is closed.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()
        End Try
    End Sub

#End Region

End Class
End Namespace
