' Builds the Trim Plus editor on top of BaseDataCleansingUIForm. The constructor hands the
' pipeline context to the base form and loads its action list from an embedded XML resource under
' the "TrimPlus" key. On load, the form fills its header labels and icon, and any failure there
' shows an error and closes the form.
Imports ZENMEFEN.TaskFactory.UI

Namespace TrimPlusTransform.UI
Public Class TrimPlusTransformForm
        Inherits BaseDataCleansingUIForm

        Public Sub New(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider)
            MyBase.New(connections, variables, metaData, serviceProvider)
            ' The actions are set before InitializeComponent, so they are in place before this
            ' form's own controls are built.
            SetActions("ZENMEFEN.TaskFactory.TrimPlusActions.xml", "TrimPlus")
            InitializeComponent()
        End Sub

#Region "Public Routines"
        ''' <summary>
        ''' The setter discards its value, so this property always returns the same help key.
        ''' </summary>
        Protected Overrides Property HelpLinkURL() As String
            Get
                Return "taskfactory-help-trimplus"
            End Get
            Set(ByVal value As String)
                'do nothing
            End Set
        End Property
#End Region

#Region "Private Events"
        Private Sub TrimPlusTransformForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                'set the task name and description for the form here by updating the label on the panel
                TaskNameLabel.Text = "Trim Plus Transform"
                TaskDescriptionLabel.Text = "Configure the properties below to trim characters in your data flow"
                'set the image
                IconPictureBox.Image = My.Resources.TrimPlus_small
            Catch ex As Exception
                ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
                Me.Close()
            End Try

        End Sub

#End Region

End Class
End Namespace
