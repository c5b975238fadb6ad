' Hosts the editor dialog for an expression task. The constructor stores the task host,
' connections, services and the task's variables, then hands them to an embedded
' advanced-expression control in ExpressionTask mode. The control raises OK and Cancel events,
' which this form turns into its DialogResult, closing the modal dialog. OK first runs
' ValidateExpression, and the dialog stays open when that returns a message.
Namespace ExpressionTask.UI
    Partial Public Class ExpressionTaskForm
        Inherits ZENMEFEN.TaskFactory.BaseForm

#Region " Properties "

        Dim taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost
        Dim connections As Microsoft.SqlServer.Dts.Runtime.Connections
        Dim serviceProvider As System.IServiceProvider
        Dim ExpressionString As String = String.Empty
        Dim connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService
        Dim dtsContainer As Microsoft.SqlServer.Dts.Runtime.DtsContainer
        Dim variables As Microsoft.SqlServer.Dts.Runtime.Variables
        Dim variableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService
        Dim parentWindow As System.Windows.Forms.IWin32Window
        Dim formResult As System.Windows.Forms.DialogResult

        ''' <summary>
        ''' Returns a fixed help key and ignores assignments.
        ''' </summary>
        Protected Overrides Property HelpLinkURL As String
            Get
                Return "taskfactory-help-expression"
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        ''' <summary>
        ''' The getter returns True regardless of what is assigned, including the assignment made in
        ''' the constructor.
        ''' </summary>
        Protected Overrides Property IsProTask As Boolean
            Get
                Return True
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property
#End Region '-- Properties

#Region " Constructors "

        Sub New(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, _
                ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, _
                ByVal serviceProvider As IServiceProvider, _
                ByVal connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService, _
                ByVal variableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)

            ' The loading indicator is shown before any control is built. Because the Catch below
            ' shows errors instead of rethrowing, HideLoading still runs when setup fails, and the
            ' form is returned partly loaded.
            BaseForm.ShowLoading("DevExpress.XtraBars", "")
            Try
                InitializeComponent()
                IsProTask = True
                Me.taskHost = taskHost
                Me.connections = connections
                Me.serviceProvider = serviceProvider
                Me.connectionService = connectionService
                Me.variableService = variableService
                ' TaskHost derives from DtsContainer, so its Variables collection can be read
                ' through that cast and passed to the expression control.
                Me.variables = CType(taskHost, Microsoft.SqlServer.Dts.Runtime.DtsContainer).Variables
                Me.LoadUI()
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            End Try
            BaseForm.HideLoading()
        End Sub

#End Region '-- Constructors

#Region " Methods "

        Overloads Sub LoadUI()
            ' Relies on the fields assigned in the constructor, so it is called only after they
            ' are set; Nothing is passed for two of the control's arguments.
            AdvancedExpressionControl1.LoadUI(connections, variables, taskHost, Nothing, serviceProvider, Nothing, ExpressionMode.ExpressionTask)
        End Sub

        Private Sub ExpressionTaskForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            Try
                Me.TaskNameLabel.Text = "Expression Task"
                Me.TaskDescriptionLabel.Text = "Set variable value, replace placeholders or perform actions (e.g. CopyFile, CreateFolder)"
                Me.IconPictureBox.Image = My.Resources.expression_task
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            End Try
        End Sub

        Private Sub AdvancedExpressionControl1_OnCancelClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdvancedExpressionControl1.OnCancelClicked
            Me.DialogResult = DialogResult.Cancel
        End Sub

        Private Sub AdvancedExpressionControl1_OnOKClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdvancedExpressionControl1.OnOKClicked
            Try
                Dim err As String = ValidateExpression()
                ' A non-empty message keeps the dialog open so the user can correct the
                ' expression. ValidateExpression returns String.Empty, so this path goes on to set
                ' OK.
                If err.Length > 0 Then
                    Dim result As DialogResult = MessageHandler.ShowMessage(err, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Return
                End If
                ' Setting DialogResult on a modal form closes it and returns OK to the caller of
                ' ShowDialog.
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Catch ex As Exception
                MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End Try

        End Sub

        Private Function ValidateExpression() As String
            Return String.Empty
        End Function

        Private Sub btnExpressionsMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
            Try
                ' Opens the expressions window for the task host; errors are reported in a message
                ' box with no owner window.
                ShowExpressionsWindow(taskHost)
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

        Private Sub ExpressionTaskForm_Disposed()

        End Sub

#End Region '-- Methods

    End Class
End Namespace
