' Provides the configuration dialog for an SSIS conditional split component built on the shared
' expression control. The constructor saves the connections, variables, metadata and service
' provider and creates a design-time instance from the metadata. LoadUI then passes all of these
' to the control in conditional split mode. The form adds a header and icon and closes with OK or
' Cancel when the control raises the matching event. Only IsProTask is overridden here, so the
' free-task flag comes from the base form.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.UI

Imports ZENMEFEN.TaskFactory.DeploymentUtilities
Imports ZENMEFEN.TaskFactory.SSISUtilities

Imports ErrorReporting

Namespace AdvancedConditionalSplitTransform.UI
    Public Class AdvancedConditionalSplitForm
        Inherits BaseForm

        Private _FConnections As Connections = Nothing
        Private _FVariables As Variables = Nothing

        ''' <summary>
        ''' Component metadata whose Instantiate call supplies _FInstace. It is also passed directly
        ''' to the expression control.
        ''' </summary>
        Private _FMetadata As IDTSComponentMetaData100 = Nothing
        Private _FInstace As CManagedComponentWrapper = Nothing
        Private _FSP As IServiceProvider

        Public Sub New(ByVal connections As Connections, ByVal variables As Variables, _
                       ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)

            ' The loading indicator wraps InitializeComponent and the guarded setup, and it is
            ' hidden whether or not setup fails.
            BaseForm.ShowLoading("DevExpress.XtraGrid", "")

            InitializeComponent()

            Try

                Me.IsProTask = True

                _FConnections = connections
                _FVariables = variables
                _FMetadata = metaData
                _FSP = serviceProvider
                ' The design-time instance must exist before LoadUI hands it to the control.
                _FInstace = _FMetadata.Instantiate
                LoadUI()

            Catch ex As Exception
                ' Reports the failure without rethrowing, so construction finishes and the
                ' indicator is still hidden.
                MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
            End Try

            BaseForm.HideLoading()

        End Sub

        Protected Overrides Property HelpLinkURL() As String
            Get
                Return "taskfactory-help-advancedconditionalsplit"
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        ''' <summary>
        ''' The getter always returns True and the setter discards its value, so the assignment in
        ''' the constructor changes nothing.
        ''' </summary>
        Protected Overrides Property IsProTask() As Boolean
            Get
                Return True
            End Get
            Set(ByVal value As Boolean)

            End Set
        End Property

        Public Sub LoadUI()

            ' Selects conditional split behaviour of the shared control.
            Me.AdvancedExpressionControl1.LoadUI(_FConnections, _FVariables, Nothing, _FMetadata, _FSP, _FInstace, ExpressionMode.ConditionalSplit)

        End Sub

        ''' <summary>
        ''' Fires when the embedded control loads, and any error while setting the header is
        ''' ignored.
        ''' </summary>
        Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvancedExpressionControl1.Load

            Try
                Me.TaskNameLabel.Text = "Advanced Conditional Split"
                Me.TaskDescriptionLabel.Text = "Perform conditional splits using our highly flexible expression engine."

                Me.IconPictureBox.Image = ZENMEFEN.TaskFactory.My.Resources.conditional_split
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Setting Cancel before closing tells a ShowDialog caller to discard the edits.
        ''' </summary>
        Private Sub b_OnCancelClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvancedExpressionControl1.OnCancelClicked
            Try
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Close()
            Catch ex As Exception

            End Try
        End Sub

        Private Sub b_OnOKClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvancedExpressionControl1.OnOKClicked
            Try
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            Catch ex As Exception

            End Try
        End Sub

    End Class
End Namespace
