' Supplies the modal editor for the expression task. The constructor stores the task host,
' connections, service provider, and the connection and variable services. It then hands the
' connections, the host's variables, the host and the provider to the embedded expression control
' in ET mode. The Load handler fills in the header text and icon. The control's OK and Cancel
' events set DialogResult, which closes the dialog.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace ExpressionTask.UI
Public Class ExpressionTaskForm
    Inherits BaseForm
#Region "Private Members"
    Dim mTaskHost As TaskHost
    Dim mConnections As Connections
    Dim mServiceProvider As IServiceProvider
    Dim mConnectionString As String = String.Empty
    Dim mConnectionService As IDtsConnectionService
    Dim dtsContainer As DtsContainer
    Dim mVariables As Variables
    Dim mDtsVariableService As IDtsVariableService
    Dim parentWindow As IWin32Window
    Dim PopupDlgResult As DialogResult
#End Region

#Region "Constructors"
    Sub New(ByVal taskHost As TaskHost, ByVal connections As Connections, ByVal serviceProvider As IServiceProvider, ByVal connectionService As IDtsConnectionService, ByVal variableService As IDtsVariableService)
        ' The loading indicator wraps the whole setup, and HideLoading runs after the Try block
        ' whether or not setup failed.
        ShowLoading("DevExpress.XtraBars", "")
        Try
            InitializeComponent()
            ' The IsProTask setter is empty, so this assignment has no effect. The getter always
            ' returns True.
            IsProTask = True

            ' Save the connection manager and connection service
            ' for later use

            mTaskHost = taskHost
            mConnections = connections
            mServiceProvider = serviceProvider
            mConnectionService = connectionService
            mDtsVariableService = variableService

            ' Variables are read from the task host, not from a separately passed collection.
            mVariables = mTaskHost.Variables

            LoadUI()
        Catch objException As Exception
            ' A setup error is shown to the user, not thrown, so the form is still created,
            ' possibly with the control unloaded.
            MessageHandler.ShowErrorMessage(objException.Message, "Error", Me, False)
        End Try
        HideLoading()

    End Sub


    ''' <summary>
    ''' A fixed help key. Values assigned to this property are discarded.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-expression"
        End Get
        Set(ByVal Value As String)

        End Set
    End Property


    Protected Overrides Property IsProTask() As Boolean
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Load UI for the form
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadUI()
        ' The two Nothing arguments are left unset for this task. ExpressionMode.ET selects how
        ' the shared control behaves.
        AdvancedExpressionControl1.LoadUI(mConnections, mVariables, mTaskHost, Nothing, Me.mServiceProvider, Nothing, ExpressionMode.ET)
    End Sub
#End Region

#Region "Load Events"
    Private Sub ExpressionTaskForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "Expression Task"
            TaskDescriptionLabel.Text = "Set variable value, replace placeholders or perform actions (e.g. CopyFile, CreateFolder)"
            ' The icon is looked up by resource name and assigned as whatever object the resource
            ' manager returns.
            IconPictureBox.Image = My.Resources.Resources.ResourceManager.GetObject("expression_task")
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

#End Region

#Region "Save / Cancel"


    Private Sub AdvancedExpressionControl1_OnCancelClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdvancedExpressionControl1.OnCancelClicked
        ' Setting DialogResult on a modal form closes it and returns Cancel to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub AdvancedExpressionControl1_OnOKClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdvancedExpressionControl1.OnOKClicked
        Try
            Dim errorString As String
            ' validate fields
            errorString = ValidateForm()
            ' Any non-empty validation text keeps the dialog open after showing the message.
            ' ValidateForm currently always returns an empty string, so OK always closes the form.
            If errorString.Length > 0 Then
                MessageHandler.ShowMessage(errorString, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Return
            End If

            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            ' An exception while confirming leaves the dialog open.
            MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub

    Private Function ValidateForm() As String
        Dim errorString As String

        errorString = String.Empty

        Return errorString
    End Function

#End Region


#Region "Form Validation and Loading"
    Private Sub ExpressionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ShowExpressionsWindow(mTaskHost)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

#End Region


#Region "Help and fields"
    Private Sub SaveTaskValues()
    End Sub

#End Region

End Class
End Namespace
