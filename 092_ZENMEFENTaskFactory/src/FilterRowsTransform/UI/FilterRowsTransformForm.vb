' Designer dialog for the Filter Rows transform. The constructor stores the connections,
' variables, component metadata and service provider, and creates a design-time wrapper from the
' metadata. It then hands all of them to AdvancedExpressionControl1 in expression mode. The
' control's OK and Cancel events set the dialog result and close the form. The Load handler fills
' in the header text and icon.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline

Namespace FilterRowsTransform.UI
Public Class FilterRowsTransformForm
    Inherits BaseForm

#Region "Declarations"
    Private mConnections As Connections = Nothing
    Private mVariables As Variables = Nothing
    Private mMetaData As IDTSComponentMetaData100 = Nothing
    Private mDesignTimeComponent As CManagedComponentWrapper = Nothing
    Private mServiceProvider As System.IServiceProvider
#End Region


#Region "Constructors"
    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider)
        ' The loading indicator covers control creation and setup, and HideLoading sits after the
        ' Try block, so it is hidden whether setup succeeds or fails.
        ShowLoading("DevExpress.XtraGrid", "")
        InitializeComponent()

        Try
            Me.IsProTask = True
            mConnections = connections
            mVariables = variables
            mMetaData = metaData
            mServiceProvider = serviceProvider
            ' The wrapper must exist before LoadUI, which passes it to the expression control.
            mDesignTimeComponent = mMetaData.Instantiate
            LoadUI()

        Catch ex As Exception
            ' Setup errors are shown rather than rethrown, so the form still opens, possibly only
            ' half loaded.
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
        HideLoading()
    End Sub
#End Region

#Region "Basic Data Source Property Comboboxes and Grids"
    Public Sub LoadUI()
        AdvancedExpressionControl1.LoadUI(mConnections, mVariables, Nothing, mMetaData, mServiceProvider, mDesignTimeComponent, ExpressionMode.Expression)
    End Sub
#End Region

#Region "Task Properties Save/Load/Validation/OKFinish"
    ''' <summary>
    ''' The getter always returns True and the setter discards its value, so the assignment in the
    ''' constructor changes nothing.
    ''' </summary>
    Protected Overrides Property IsProTask() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property


    Private Sub AdvancedExpressionControl1_OnCancelClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdvancedExpressionControl1.OnCancelClicked
        Try
            ' DialogResult is set before Close so the caller sees Cancel. Any exception is
            ' swallowed.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AdvancedExpressionControl1_OnOKClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdvancedExpressionControl1.OnOKClicked
        Try
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Help"
    ''' <summary>
    ''' Fixed help key. Assignments are ignored.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-filterrowstransform"
        End Get
        Set(ByVal value As String)
        End Set
    End Property
#End Region

#Region "On Load Events"
    Private Sub FilterRowsTransformForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "Filter Rows Transform"
            TaskDescriptionLabel.Text = "Configure the properties below to filter rows out of your data flow"
            ' ResourceManager.GetObject returns Nothing for an unknown name, which leaves the
            ' picture box empty rather than raising an error.
            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("filter_rows"), System.Drawing.Image)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub
#End Region

End Class
End Namespace
