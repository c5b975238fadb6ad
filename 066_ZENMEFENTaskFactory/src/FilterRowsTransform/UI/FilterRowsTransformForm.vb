' Provides the editor dialog for a row-filtering data-flow component. The constructor stores the
' connections, variables, component metadata and service provider, creates a design-time wrapper
' from the metadata, and hands all of it to an embedded expression control in FilterRows mode.
' That control raises OK and Cancel events, which set DialogResult and close the form. The Load
' handler fills in the header text and icon.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace FilterRowsTransform.UI
   Public Class FilterRowsTransformForm

      Private _connections As Connections = Nothing
      Private _variables As Variables = Nothing
      Private _metaData As IDTSComponentMetaData100 = Nothing
      Private _managedComponentWrapper As CManagedComponentWrapper = Nothing
      Private _serviceProvider As IServiceProvider

      Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
         ' HideLoading sits after the Try block, so the indicator is cleared whether or not setup
         ' throws.
         BaseForm.ShowLoading("DevExpress.XtraGrid", "")
         InitializeComponent()
         Try
            Me.IsProTask = True
            Me._connections = connections
            Me._variables = variables
            Me._metaData = metaData
            Me._serviceProvider = serviceProvider
            ' Metadata must be assigned before this call, because the wrapper is created from it.
            Me._managedComponentWrapper = Me._metaData.Instantiate()
            LoadUI()
         Catch ex As Exception
            ' Setup errors are reported in a message box instead of being rethrown, so
            ' construction still completes.
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
         End Try
         BaseForm.HideLoading()
      End Sub

      ''' <summary>
      ''' The getter returns True no matter what value is assigned, including the assignment in the
      ''' constructor.
      ''' </summary>
      Protected Overrides Property IsProTask() As Boolean
         Get
            Return True
         End Get
         Set(ByVal value As Boolean)

         End Set
      End Property

      Protected Overrides Property HelpLinkURL As String
         Get
            Return "taskfactory-help-filterrowstransform"
         End Get
         Set(value As String)

         End Set
      End Property


      Public Sub LoadUI()
         ' The control receives everything the constructor stored, and FilterRows selects its
         ' behaviour for this transform.
         Me.AdvancedExpressionControl1.LoadUI(Me._connections, Me._variables, Nothing, Me._metaData, Me._serviceProvider, Me._managedComponentWrapper, ExpressionMode.FilterRows)
      End Sub

      Private Sub AdvancedExpressionControl1_OnCancelClicked(sender As Object, e As EventArgs) Handles AdvancedExpressionControl1.OnCancelClicked
         Try
            ' Setting DialogResult before closing lets the caller of ShowDialog tell a cancel from
            ' a confirm.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
         Catch ex As Exception
         End Try
      End Sub

      Private Sub AdvancedExpressionControl1_OnOKClicked(sender As Object, e As EventArgs) Handles AdvancedExpressionControl1.OnOKClicked
         Try
            ' The OK result tells the caller to keep the settings made in the expression control.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
         Catch ex As Exception
         End Try
      End Sub

      Private Sub FilterRowsTransformForm_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
         Try
            Me.TaskNameLabel.Text = "Filter Rows Transform"
            Me.TaskDescriptionLabel.Text = "Configure the properties below to filter rows out of your data flow"
            Me.IconPictureBox.Image = My.Resources.filter_rows
         Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
         End Try
      End Sub
   End Class
End Namespace
