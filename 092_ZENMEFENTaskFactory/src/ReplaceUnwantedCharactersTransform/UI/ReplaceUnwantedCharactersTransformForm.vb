' Editor for a transform that replaces unwanted characters, built on the same shared
' data-cleansing form. Only the action resource, its key, the help link and the header differ per
' component.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace ReplaceUnwantedCharactersTransform.UI
Public Class ReplaceUnwantedCharactersTransformForm
    Inherits BaseDataCleansingUIForm

#Region " Constructor "

    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-replaceunwanted"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, _
                   ByVal metaData As IDTSComponentMetaData100, _
                   ByVal serviceProvider As IServiceProvider)

        ' Context goes to the base class before the action definition is chosen and the controls
        ' are created.
        MyBase.New(connections, variables, metaData, serviceProvider)

        'We now implement new components using the 100 versions of the interfaces in the SIDE-BY-SIDE fashion.

        SetActions("ZENMEFEN.TaskFactory.ReplaceUnwantedCharactersActions.xml", "ReplaceUnwantedCharacters")

        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Handles this form's Load event whatever its name. Any failure setting the header text or
    ''' icon reports the message and closes the form.
    ''' </summary>
    Private Sub NullHandlerTransformForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            TaskNameLabel.Text = "Replace Unwanted Characters Transform"
            TaskDescriptionLabel.Text = "Configure the properties below to replace unwanted characters your data flow"
            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("CharReplace_small"), System.Drawing.Image)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()
        End Try

    End Sub
End Class
End Namespace
