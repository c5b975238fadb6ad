' Dialog that edits only the name and description of a pipeline component's metadata and leaves
' its data settings alone. The constructor stores the design-time context and creates the
' design-time wrapper. Load copies the metadata into the text boxes. OK writes them back and
' closes with an OK result.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace PlaceholderTransform.UI
Public Class PlaceholderTransformForm
    Inherits BaseForm

    Private mConnections As Connections = Nothing
    Private mVariables As Variables = Nothing
    Private mMetaData As IDTSComponentMetaData100 = Nothing
    Private mDesignTimeComponent As CManagedComponentWrapper = Nothing
    Private mDestinationMetaDataTable As DataTable = Nothing
    Private mServiceProvider As IServiceProvider


    ''' <summary>
    ''' Always reports True, and assignments are ignored.
    ''' </summary>
    Protected Overrides Property IsFreeTask() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing...
        End Set
    End Property

    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-placeholdertransform"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)

        ' The loading indicator wraps InitializeComponent and the setup below. It is hidden at the
        ' end even when setup fails, because the catch swallows the exception.
        ShowLoading("DevExpress.XtraGrid", "")

        InitializeComponent()

        Try
            mConnections = connections
            mVariables = variables
            mMetaData = metaData
            mServiceProvider = serviceProvider

            ' If this throws, the error is shown but the form is still built, and
            ' mDesignTimeComponent stays Nothing.
            mDesignTimeComponent = mMetaData.Instantiate

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try


        HideLoading()

    End Sub

    ''' <summary>
    ''' Reads mMetaData. If the constructor left it Nothing, the exception is reported and the form
    ''' closes before it is shown.
    ''' </summary>
    Private Sub PlaceholderTransformForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            TaskNameLabel.Text = "Placeholder Transformation"
            TaskDescriptionLabel.Text = "This component does not modify data but can be used for prototyping"
            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("PlaceholderTransform"), System.Drawing.Image)
            NameTextbox.Text = mMetaData.Name
            DescriptionTextbox.Text = mMetaData.Description

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()
        End Try

    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click

        Try

            ' Whitespace-only names are rejected, so "  " trims to length 0. The form stays open
            ' for correction.
            If NameTextbox.Text.Trim.Length = 0 Then
                MessageHandler.ShowMessage("Please enter a name", "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, Nothing)
                Return
            End If

            ' The untrimmed text is stored, so " Sales " keeps its spaces. The metadata changes
            ' only on this path, never on cancel.
            mMetaData.Name = NameTextbox.Text
            mMetaData.Description = DescriptionTextbox.Text

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            ' A failure while writing back is shown as information, and the dialog stays open
            ' without an OK result.
            MessageHandler.ShowMessage(ex.Message, "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, Nothing)
        End Try

    End Sub

End Class
End Namespace
