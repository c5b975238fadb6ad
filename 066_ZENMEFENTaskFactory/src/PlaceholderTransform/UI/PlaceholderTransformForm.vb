' Shows a dialog for editing the name and description of a data flow component that passes data
' through unchanged. The constructor stores the connections, variables, component metadata and
' service provider, and creates the design-time wrapper while a loading indicator is visible. The
' Load handler fills the header and text boxes from the metadata. The OK handler validates the
' name, writes both values back to the same metadata object and closes the dialog with an OK
' result.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.DataTransformationServices.Controls

Namespace PlaceholderTransform.UI
Public Class PlaceholderTransformForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    Private _connections As Connections = Nothing
    Private _variables As Variables = Nothing
    Private _metadata As IDTSComponentMetaData100 = Nothing
    Private _instance As CManagedComponentWrapper = Nothing
    Private dataset As DataTable = Nothing

    Private _serviceProvider As IServiceProvider

    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
        ' The loading indicator is shown before the designer controls are built. It is hidden only
        ' after the Try block, so it still closes when Instantiate fails.
        ShowLoading("DevExpress.XtraGrid", "")
        InitializeComponent()

        Try
            _connections = connections
            _variables = variables
            _metadata = metaData
            _serviceProvider = serviceProvider
            ' Instantiate can throw. The exception is reported and swallowed, so the form is still
            ' built with the fields stored above already set and _instance left as Nothing.
            _instance = _metadata.Instantiate()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

        HideLoading()

    End Sub

    ''' <summary>
    ''' The setter discards any assigned value, so the base form always reads True.
    ''' </summary>
    Protected Overrides Property IsFreeTask() As Boolean
        Set(ByVal Value As Boolean)

        End Set
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The setter is a no-op, so this key is the only help target the form can use.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Set(ByVal Value As String)

        End Set
        Get
            Return "taskfactory-help-placeholdertransform"
        End Get
    End Property

    ''' <summary>
    ''' Any failure while filling the header or reading the metadata shows the message and closes
    ''' the form.
    ''' </summary>
    Private Sub PlaceholderTransform_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "Placeholder Transformation"
            TaskDescriptionLabel.Text = "This component does not modify data but can be used for prototyping"
            IconPictureBox.Image = My.Resources.PlaceholderTransform

            NameTextbox.Text = _metadata.Name
            DescriptionTextbox.Text = _metadata.Description

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()

        End Try

    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        Try
            ' The name is checked after trimming, so "   " counts as empty and the dialog stays
            ' open. The untrimmed text is stored on the next accepted click, so " Sort " keeps its
            ' spaces.
            If NameTextbox.Text.Trim.Length = 0 Then
                MessageHandler.ShowMessage("Please enter a name", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            _metadata.Name = NameTextbox.Text
            _metadata.Description = DescriptionTextbox.Text

            ' DialogResult is set only on success. On an exception the message is shown and the
            ' dialog stays open, with nothing after the failing assignment applied.
            Me.DialogResult = DialogResult.OK
            Me.Close()

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub

End Class
End Namespace
