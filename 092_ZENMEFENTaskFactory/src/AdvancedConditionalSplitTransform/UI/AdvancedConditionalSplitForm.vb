' Builds the designer dialog for an SSIS conditional split component. The constructor keeps the
' package connections, variables, metadata and service provider, creates the design-time wrapper,
' and passes everything to the embedded expression control in conditional split mode. The form
' sets its header when that control loads and maps the control's OK and Cancel events to its
' dialog result.
Namespace AdvancedConditionalSplitTransform.UI
Public Class AdvancedConditionalSplitForm
    Inherits BaseForm

#Region "Private Members"
    Private mConnections As Microsoft.SqlServer.Dts.Runtime.Connections = Nothing
    Private mVariables As Microsoft.SqlServer.Dts.Runtime.Variables = Nothing
    Private mMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 = Nothing
    Private mDesignTimeComponent As Microsoft.SqlServer.Dts.Pipeline.Wrapper.CManagedComponentWrapper = Nothing
    Private mServiceProvider As IServiceProvider
#End Region

    ''' <summary>
    ''' Both overrides return constants, and their setters discard any assigned value, so these
    ''' values stay fixed.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-advancedconditionalsplit"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Protected Overrides Property IsProTask() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

#Region "Constructor"

    Public Sub New(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, _
        ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, _
        ByVal metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, _
        ByVal serviceProvider As System.IServiceProvider)

        ' The indicator is shown before InitializeComponent so it covers the designer setup.
        ' HideLoading after the try ends it even when setup throws, because the catch absorbs the
        ' exception.
        BaseForm.ShowLoading("DevExpress.XtraGrid", "")
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Try
            Me.IsProTask = True

            ' Add any initialization after the InitializeComponent() call.
            mConnections = connections
            mVariables = variables
            mMetaData = metaData
            mServiceProvider = serviceProvider

            ' Instantiate gives the design-time interface of the component. It is created once per
            ' form and shared with the expression control through LoadUI.
            mDesignTimeComponent = mMetaData.Instantiate()

            LoadUI()


        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
        BaseForm.HideLoading()
    End Sub

#End Region

    Public Sub LoadUI()
        ' The third argument is passed as Nothing. ExpressionMode.ConditionalSplit is the only
        ' argument that separates this call from the matching calls in the other transforms'
        ' forms.
        AdvancedExpressionControl1.LoadUI(mConnections, mVariables, Nothing, mMetaData, mServiceProvider, mDesignTimeComponent, ExpressionMode.ConditionalSplit)
    End Sub

    Private Sub AdvancedExpressionControl1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvancedExpressionControl1.Load
        Try
            Me.TaskNameLabel.Text = "Advanced Conditional Split"
            Me.TaskDescriptionLabel.Text = "Perform conditional splits using our highly flexible expression engine."
            'update the logo
            Me.IconPictureBox.Image = My.Resources.ResourceManager.GetObject("conditional_split")
        Catch : End Try
    End Sub

    ''' <summary>
    ''' DialogResult is set before Close, so a ShowDialog caller sees Cancel. Any error while
    ''' closing is swallowed.
    ''' </summary>
    Private Sub AdvancedExpressionControl1_OnCancelClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvancedExpressionControl1.OnCancelClicked
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch : End Try
    End Sub

    Private Sub AdvancedExpressionControl1_OnOKClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvancedExpressionControl1.OnOKClicked
        Try
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch : End Try
    End Sub
End Class
End Namespace
