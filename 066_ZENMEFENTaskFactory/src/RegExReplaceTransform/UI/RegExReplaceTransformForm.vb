' Configures the regular-expression replace transform by reusing the shared data-cleansing form.
' It adds only the action set, a help key and header text. The base constructor receives the
' connections, variables, metadata and service provider first.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.DataTransformationServices.Controls

Namespace RegExReplaceTransform.UI
Public Class RegExReplaceTransformForm
    Inherits ZENMEFEN.TaskFactory.BaseDataCleansingUIForm

    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
        MyBase.New(connections, variables, metaData, serviceProvider)

        ' SetActions is given a resource name and an action key. It runs after the base
        ' constructor and before InitializeComponent, so it is called before this form's designer
        ' controls exist.
        MyBase.SetActions("ZENMEFEN.TaskFactory.RegExReplaceActions.xml", "RegExReplace")

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Assigned values are ignored, and the getter always returns this fixed help key.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Set(ByVal Value As String)

        End Set
        Get
            Return "taskfactory-help-regexreplace"
        End Get
    End Property

    ''' <summary>
    ''' If setting the header or icon fails, the message is shown and the form closes instead of
    ''' opening partly labelled.
    ''' </summary>
    Private Sub RegExReplaceTransform_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "RegEx Replace Transform"
            TaskDescriptionLabel.Text = "Configure the properties below to replace characters using regular expressions your data flow"
            IconPictureBox.Image = My.Resources.RegexReplace_small

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()

        End Try

    End Sub

End Class
End Namespace
