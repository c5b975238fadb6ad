' Serves as the editor dialog for a derived-column data flow component. The constructor stores the
' package connections, variables, component metadata and service provider, and creates a
' design-time wrapper from the metadata. It then hands all of these to an embedded expression
' control in derived-column mode. The control raises OK and Cancel events, which the form turns
' into its DialogResult before closing. On load, the form declines to edit a component without
' inputs and fills in its header.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace AdvancedDerivedColumnTransform.UI
Public Class AdvancedDerivedColumnForm

    ''' <summary>
    ''' The getter returns True whatever is assigned, because the setter discards its value.
    ''' </summary>
    Protected Overrides Property IsProTask() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            'Intentionally left blank
        End Set
    End Property

    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-advancedderivedcolumn"
        End Get
        Set(ByVal value As String)
            'Intentionally left blank
        End Set
    End Property


    Dim _connections As Connections = Nothing
    Dim _variables As Variables = Nothing
    Dim _metaData As IDTSComponentMetaData100 = Nothing
    Dim _componentWrapper As CManagedComponentWrapper = Nothing
    Dim _serviceProvider As IServiceProvider


    Public Sub New(ByVal connections As Connections, _
                   ByVal variables As Variables, _
                   ByVal metaData As IDTSComponentMetaData100, _
                   ByVal serviceProvider As IServiceProvider)
        ' The loading indicator is hidden after the Try block, so it also goes away when setup
        ' throws and the Catch reports the error.
        BaseForm.ShowLoading("DevExpress.XtraGrid", "")
        InitializeComponent()

        Try

            IsProTask = True
            Me._connections = connections
            Me._variables = variables
            Me._metaData = metaData
            Me._serviceProvider = serviceProvider


            ' The wrapper must exist before LoadUI runs, because LoadUI passes it to the
            ' expression control.
            Me._componentWrapper = Me._metaData.Instantiate
            LoadUI()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

        BaseForm.HideLoading()
    End Sub

    Public Sub LoadUI()
        Me.AdvancedExpressionControl1.LoadUI(_connections, _variables, Nothing, _metaData, _serviceProvider,
                                             _componentWrapper, ZENMEFEN.TaskFactory.ExpressionMode.DerivedColumn)
    End Sub


    Private Sub AdvancedExpressionControl1_OnCancelClicked(ByVal sender As Object, ByVal e As EventArgs) Handles AdvancedExpressionControl1.OnCancelClicked

        Try
            ' DialogResult is set before Close so that code showing this form as a dialog can read
            ' OK or Cancel.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub AdvancedExpressionControl1_OnOKClicked(ByVal sender As Object, ByVal e As EventArgs) Handles AdvancedExpressionControl1.OnOKClicked

        Try
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub AdvancedDerivedColumnForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Try

            ' With zero inputs the form shows a notice and requests closing, but the header lines
            ' below still run first.
            If _metaData.InputCollection.Count = 0 Then
                MessageHandler.ShowMessage("You need to add an input to the transform before you can edit the properties.", "Add Input", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Me.Close()
            End If

            TaskNameLabel.Text = "Advanced Derived Column Transform"
            TaskDescriptionLabel.Text =
                "Create derived columns using advanced functions within the function library"
            Me.IconPictureBox.Image =
                My.Resources.Advanced_Derived_Column

        Catch ex As Exception

            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)

        End Try

    End Sub
End Class
End Namespace
