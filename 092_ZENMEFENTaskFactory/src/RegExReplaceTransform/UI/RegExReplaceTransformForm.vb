' Editor for a regular-expression replace transform built on the shared data-cleansing form. The
' base constructor receives the design-time context. SetActions then names an embedded action
' definition and its key. Load only fills in the header text and icon.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace RegExReplaceTransform.UI
Public Class RegExReplaceTransformForm
    Inherits BaseDataCleansingUIForm

#Region " Constructor "

    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-regexreplace"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, _
                   ByVal metaData As IDTSComponentMetaData100, _
                   ByVal serviceProvider As IServiceProvider)

        ' The base constructor runs first, so its state exists before SetActions and
        ' InitializeComponent use it.
        MyBase.New(connections, variables, metaData, serviceProvider)

        'We now implement new components using the 100 versions of the interfaces in the SIDE-BY-SIDE fashion.

        SetActions("ZENMEFEN.TaskFactory.RegExReplaceActions.xml", "RegExReplace")

        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Despite its name, this handles this form's own Load event. If the header or icon cannot be
    ''' set, the error is shown and the form closes.
    ''' </summary>
    Private Sub NullHandlerTransformForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            TaskNameLabel.Text = "RegEx Replace Transform"
            TaskDescriptionLabel.Text = "Configure the properties below to replace characters using regular expressions your data flow"
            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("RegexReplace_small"), System.Drawing.Image)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()
        End Try

    End Sub


End Class
End Namespace
