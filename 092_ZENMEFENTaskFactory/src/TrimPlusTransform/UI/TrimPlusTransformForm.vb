' Defines the designer form for the Trim Plus data-flow transform, built on the shared
' data-cleansing base form. The constructor hands connections, variables, component metadata and
' services to the base. It then registers the "TrimPlus" action set from an XML resource name
' before building the controls. On load, the form sets its header text and icon.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace TrimPlusTransform.UI
Public Class TrimPlusTransformForm
    Inherits BaseDataCleansingUIForm

#Region "Overridden Properties"

    ''' <summary>
    ''' The setter discards its value, so the help key always stays "taskfactory-help-trimplus".
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-trimplus"
        End Get

        Set(ByVal value As String)

        End Set
    End Property
#End Region

#Region "Constructor"
    Public Sub New(ByVal connections As Connections, _
                   ByVal variables As Variables, _
                   ByVal metaData As IDTSComponentMetaData100, _
                   ByVal serviceProvider As System.IServiceProvider)

        MyBase.New(connections, variables, metaData, serviceProvider)
        Me.SetActions("ZENMEFEN.TaskFactory.TrimPlusActions.xml", "TrimPlus")
        Me.InitializeComponent()
    End Sub
#End Region

#Region "Private Form Methods"

    Private Sub TrimPlusTransformFormForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.TaskNameLabel.Text = "Trim Plus Transform"
            Me.TaskDescriptionLabel.Text = "Configure the properties below to trim characters in your data flow"
            Me.IconPictureBox.Image = My.Resources.TrimPlus_small
        Catch ex As Exception
            ' Any failure while filling the header is shown to the user, and the form closes
            ' instead of opening half set up.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()
        End Try
    End Sub

#End Region
End Class
End Namespace
