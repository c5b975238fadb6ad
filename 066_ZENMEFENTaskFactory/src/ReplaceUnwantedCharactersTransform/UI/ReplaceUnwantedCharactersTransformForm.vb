' Configures the unwanted-character replacement transform on top of the shared data-cleansing
' form. It supplies only its own action set, help key and header text. Construction order matters:
' the base constructor takes the connections, variables, metadata and service provider, then
' SetActions runs, then the designer controls are built.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.DataTransformationServices.Controls

Namespace ReplaceUnwantedCharactersTransform.UI
Public Class ReplaceUnwantedCharactersTransformForm
    Inherits ZENMEFEN.TaskFactory.BaseDataCleansingUIForm

    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
        MyBase.New(connections, variables, metaData, serviceProvider)

        ' SetActions is called with this transform's own resource name and action key, before
        ' InitializeComponent creates the designer controls.
        MyBase.SetActions("ZENMEFEN.TaskFactory.ReplaceUnwantedCharactersActions.xml", "ReplaceUnwantedCharacters")

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The setter does nothing, so this key is always the help target.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Set(ByVal Value As String)

        End Set
        Get
            Return "taskfactory-help-replaceunwanted"
        End Get
    End Property

    ''' <summary>
    ''' A failure while setting the header texts or icon shows the error and closes the form.
    ''' </summary>
    Private Sub ReplaceUnwantedCharactersTransform_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "Replace Unwanted Characters Transform"
            TaskDescriptionLabel.Text = "Configure the properties below to replace unwanted characters your data flow"
            IconPictureBox.Image = My.Resources.CharReplace_small

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()

        End Try

    End Sub

End Class
End Namespace
