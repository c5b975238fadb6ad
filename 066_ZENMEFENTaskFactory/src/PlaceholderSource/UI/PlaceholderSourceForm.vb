' Provides the modal editor for the placeholder source component's settings: the row count in the
' TotalRows custom property and the columns of its first output. The constructor loads the current
' output columns into ColumnsEditor1 and the stored TotalRows into NumericUpDown1. Pressing OK
' validates the editor's columns, writes TotalRows, makes the output columns match the editor, and
' reinitializes the metadata through the instantiated design-time component. Columns are matched
' between editor and metadata by ID, which InitializeLayout copies in and PopulateOutputMetadata
' reads back.
Imports System.ComponentModel
Imports System.Data
Imports System.Windows.Forms
Imports DevExpress.LookAndFeel
Imports DevExpress.Skins
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory.PlaceholderSource

Namespace PlaceholderSource.UI
Public Class PlaceholderSourceForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    Private m_Connections As Connections = Nothing
    Private m_Variables As Variables = Nothing
    ''' <summary>
    ''' Metadata of the component being edited. Every read and write of columns and TotalRows goes
    ''' through it, so it must be set before InitializeLayout runs.
    ''' </summary>
    Private m_ComponentMetaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Set on each OK press by Instantiate, then used to call ReinitializeMetaData after the
    ''' columns are written.
    ''' </summary>
    Private m_ManagedComponent As CManagedComponentWrapper = Nothing
    Private m_dt As DataTable = Nothing
    Private m_serviceProvider As IServiceProvider
    Private m_connectionString As String = String.Empty
    Private m_metadatastring As String = String.Empty
    Private _stopInitializeLayout As Boolean = False


    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)

        ' Errors from skin setup are swallowed so that a styling failure never stops the editor
        ' from opening.
        Try
            UserLookAndFeel.Default.SkinName = "Black"
            SkinManager.EnableFormSkins()
            LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try

        InitializeComponent()

        Try
            m_Connections = connections
            m_Variables = variables
            m_ComponentMetaData = metaData
            m_serviceProvider = serviceProvider

            ' Runs after InitializeLayout, so the existing columns are in the editor even when a
            ' stored TotalRows outside the control's range throws and the error message is shown.
            InitializeLayout()
            LoadExistingTotalRowsSetting()

        Catch ex As Exception
            ' Load failures are reported but construction still finishes, so the dialog opens with
            ' whatever had been loaded before the error.
            MessageHandler.ShowErrorMessage(SharedMethods.GetDataflowException(ex, m_ComponentMetaData), "Error", Me, False)
        End Try

    End Sub

    Protected Overrides Property IsFreeTask As Boolean
        Get
            ' Fixed at True; the setter discards any assigned value.
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Protected Overrides Property HelpLinkURL As String
        Get
            ' Fixed help key; assignments are ignored.
            Return "taskfactory-help-placeholdersource"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ''' <summary>
    ''' Loads TotalRows into NumericUpDown1 only when the property exists and its value is not
    ''' Nothing; otherwise the control gets 10000. The stored value is converted to Decimal before
    ''' assignment, so an unconvertible value throws to the caller.
    ''' </summary>
    Private Sub LoadExistingTotalRowsSetting()
        'Get the existing TotalRows value
        Dim cProperty As IDTSCustomProperty100 = m_ComponentMetaData.CustomPropertyCollection("TotalRows")

        If cProperty IsNot Nothing Then
            If cProperty.Value IsNot Nothing Then
                'If the existing TotalRows value is available then load it
                NumericUpDown1.Value = CType(cProperty.Value, Decimal)
                Exit Sub
            End If

        End If

        'Set as the default value
        NumericUpDown1.Value = 10000

    End Sub

    Private Sub PlaceholderSourceForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "Placeholder Source"
            TaskDescriptionLabel.Text = ""
            IconPictureBox.Image = My.Resources.PlaceholderSource

        Catch ex As Exception

            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when the editor's columns are valid, otherwise one CRLF-terminated
    ''' line per problem: a column whose data type is the enum value 0, or a repeated name. Names
    ''' are compared with List.Contains, so case matters. For three columns all named A, the second
    ''' and third each add a duplicate line.
    ''' </summary>
    Private Function ValidateInputForGui() As String
        Dim message As String = String.Empty

        Dim outCols = Me.ColumnsEditor1.GetColumns()

        For Each col As OutputColumnForPlaceholder In outCols
            Select Case col.ExpressionDataType
                Case CType(0, Enums.DataTypeEnum)
                    message &= String.Format("{0} cannot be set to data type of DT_EMPTY.", col.Name) & vbCrLf
                Case Else
                    'Do nothing
            End Select
        Next

        Dim names As New List(Of String)
        For Each col As OutputColumnForPlaceholder In outCols
            If names.Contains(col.Name) Then
                message &= String.Format("There are two or more columns named '{0}'. Column names must be unique.", col.Name) & vbCrLf
                Continue For
            End If
            names.Add(col.Name)
        Next

        Return message
    End Function

    ''' <summary>
    ''' TotalRows and the columns are written before ReinitializeMetaData so the component
    ''' recomputes from the new settings. DialogResult is set last so the dialog closes only when
    ''' every step succeeded; on a validation message or an exception the form stays open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Try
            Dim msg As String

            ' Validate input from GUI.
            msg = Me.ValidateInputForGui
            If (msg.Length > 0) Then
                MessageHandler.ShowMessage(msg, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If

            ' Instantiate a managed component.
            m_ManagedComponent = m_ComponentMetaData.Instantiate()

            SharedMethods.SetCustomPropertySafe("TotalRows", NumericUpDown1.Value, m_ComponentMetaData.CustomPropertyCollection, False)

            'Populate Output Columns
            Call PopulateOutputMetadata()

            ' Recalculate the metadata.
            CType(m_ManagedComponent, IDTSDesigntimeComponent100).ReinitializeMetaData()

            Me.DialogResult = DialogResult.OK

        Catch ex As Exception
            MessageHandler.ShowMessage(SharedMethods.GetDataflowException(ex, m_ComponentMetaData), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Makes output 0 hold exactly the editor's columns in two passes: first remove columns whose
    ''' ID matches no editor column, then rename and retype matching ones and create the rest.
    ''' </summary>
    Private Sub PopulateOutputMetadata()

        ' Setup output.
        Dim outputCol As IDTSOutputColumnCollection100 = m_ComponentMetaData.OutputCollection(0).OutputColumnCollection

        Dim columns = ColumnsEditor1.GetColumns()

        ' Output columns missing from the editor are removed first so it holds exactly the editor's columns. Columns deleted in
        ' the editor are not kept.
        For i As Integer = outputCol.Count - 1 To 0 Step -1
            ' The loop runs from the last index down, so RemoveObjectByIndex shifting later items
            ' does not disturb the indices still to be visited.
            Dim keep As Boolean = False
            For Each editorCol As OutputColumnForPlaceholder In columns
                If editorCol.ID = outputCol(i).ID Then keep = True
            Next
            If Not keep Then outputCol.RemoveObjectByIndex(i)
        Next

        For Each col In columns
            ' Search the output columns to see if the column is already there
            Dim column As IDTSOutputColumn100 = Nothing
            Try
                ' Any exception from the lookup is treated as not found, which leaves column as
                ' Nothing so a new column is created.
                column = m_ComponentMetaData.OutputCollection(0).OutputColumnCollection().FindObjectByID(col.ID)

            Catch ex As Exception
                'Do nothing
            End Try

            If column Is Nothing Then
                ' Create a new column using the package's generated ID
                Try
                    Dim column1 As IDTSOutputColumn100 = m_ComponentMetaData.OutputCollection(0).OutputColumnCollection.New
                    column1.Name = col.Name
                    column1.SetDataTypeProperties(col.ExpressionDataType, col.Length, col.Precision, col.Scale, col.CodePage)
                Catch ex As Exception
                    ' Wraps the failure with the column name. The exception escapes to
                    ' btnOK_Click, which reports it and leaves the dialog open, possibly after
                    ' earlier columns were already changed.
                    Throw New Exception(String.Format("Could not add column '{0}'. Error was '{1}'", col.Name, SharedMethods.GetDataflowException(ex, m_ComponentMetaData)))
                End Try
            Else
                ' Map the column name as above.
                column.Name = col.Name
                column.SetDataTypeProperties(col.ExpressionDataType, col.Length, col.Precision, col.Scale, col.CodePage)
            End If

        Next

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Try
            ' Setting DialogResult on the modal form closes it without writing any settings.
            Me.DialogResult = DialogResult.Cancel
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies each column of output 0 into an editor item. ExpressionDataType starts equal to
    ''' DataType, and ID is kept so PopulateOutputMetadata can match the item back to its metadata
    ''' column.
    ''' </summary>
    Private Sub InitializeLayout()

        Dim outputCols As New List(Of OutputColumnForPlaceholder)


        For Each col As IDTSOutputColumn100 In Me.m_ComponentMetaData.OutputCollection(0).OutputColumnCollection
            Dim tempCol As New OutputColumnForPlaceholder
            With tempCol
                .Name = col.Name
                .DataType = col.DataType
                .ExpressionDataType = col.DataType
                .CodePage = col.CodePage
                .Length = col.Length
                .Precision = col.Precision
                .Scale = col.Scale
                .ID = col.ID
            End With
            outputCols.Add(tempCol)
        Next

        Me.ColumnsEditor1.SetColumns(outputCols)

    End Sub

End Class
End Namespace
