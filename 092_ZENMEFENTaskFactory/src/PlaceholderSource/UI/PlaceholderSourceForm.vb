' Provides the design-time editor for a data flow source's output columns and its TotalRows custom
' property. The constructor copies the columns of the component's first output into ColumnsEditor1
' and loads TotalRows into NumericUpDown1. The OK handler validates the grid, writes TotalRows,
' matches output columns to the grid by ID, and then reinitializes metadata through a design-time
' instance. The output column ID carried in each grid row links loading to saving, so an existing
' column is updated in place only while its row keeps that ID.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports Microsoft.DataTransformationServices.Controls
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory.PlaceholderSource
Imports ZENMEFEN.TaskFactory.UI.Enums

Namespace PlaceholderSource.UI
Public Class PlaceholderSourceForm

    Inherits BaseForm

    Private mConnections As Microsoft.SqlServer.Dts.Runtime.Connections = Nothing
    Private mVariables As Variables = Nothing
    Private mMetaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Created in the OK handler from mMetaData.Instantiate() so that ReinitializeMetaData can run
    ''' after the columns are saved.
    ''' </summary>
    Private mDesignTimeComponent As CManagedComponentWrapper = Nothing
    Private mDestinationMetaDataTable As DataTable = Nothing

    Private mServiceProvider As IServiceProvider
    Private mPreviousTypeSelection As String = String.Empty
    Private mPreviousText As String = String.Empty
    Private mCancelClicked As Boolean = False
    ''' <summary>
    ''' Both overrides return fixed values, and their setters discard any value assigned.
    ''' </summary>
    Protected Overrides Property IsFreeTask() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-placeholdersource"
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    ''' <summary>
    ''' Skin errors are swallowed, so the form still opens without the skin. Errors while loading
    ''' the columns or TotalRows are reported against the component metadata, and the form stays
    ''' open.
    ''' </summary>
    Public Sub New(ByVal connections As Connections, _
                  ByVal variables As Variables, _
                  ByVal metaData As IDTSComponentMetaData100, _
                  ByVal serviceProvider As IServiceProvider)
        MyBase.New()

        Try

            Dim theSkin As String = "Black"

            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = theSkin
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try




        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        Try

            mConnections = connections
            mVariables = variables
            mMetaData = metaData
            mServiceProvider = serviceProvider


            ' The grid loads before TotalRows, and both read mMetaData, so the field assignments
            ' above must come first.
            LoadGridWithColumns()

            LoadSavedProperties()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(SharedMethods.GetDataflowException(ex, mMetaData), "Error", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Falls back to 10000 when TotalRows has no value. A stored value is converted to Decimal for
    ''' NumericUpDown1, and the control rejects values outside its Minimum and Maximum.
    ''' </summary>
    Private Sub LoadSavedProperties()
        Dim customProperty As IDTSCustomProperty100 = mMetaData.CustomPropertyCollection("TotalRows")
        If Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing Then
            Me.NumericUpDown1.Value = CType(customProperty.Value, Decimal)
        Else
            Me.NumericUpDown1.Value = 10000
        End If

    End Sub
    Private Sub PlaceholderSourceForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            Me.TaskNameLabel.Text = "Placeholder Source"
            Me.TaskDescriptionLabel.Text = ""
            Me.IconPictureBox.Image = My.Resources.PlaceholderSource
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()
        End Try

    End Sub

#Region "Form Edit Methods"
    ''' <summary>
    ''' Collects every problem into one string separated by CrLf, and an empty result means the grid
    ''' may be saved. List.Contains compares case-sensitively, so 'Col' and 'col' both pass. Each
    ''' repeat after the first occurrence adds a message: names A, B, A, A give two duplicate
    ''' messages for A.
    ''' </summary>
    Private Function ValidateForm() As String
        Dim result As String = String.Empty

        'Validate
        Dim columns As List(Of OutputColumnForPlaceholder) = ColumnsEditor1.GetColumns()

        For Each col As OutputColumnForPlaceholder In columns
            If col.ExpressionDataType = Enums.DataTypeEnum.DT_EMPTY Then
                result &= String.Format("{0} cannot be set to data type of DT_EMPTY.", col.Name) & vbCrLf
            End If
        Next

        'Check for uniqueness
        Dim columnNames As New List(Of String)

        For Each col As OutputColumnForPlaceholder In columns
            If columnNames.Contains(col.Name) Then
                result &= String.Format("There are two or more columns named '{0}'. Column names must be unique.", col.Name) & vbCrLf
            Else
                columnNames.Add(col.Name)
            End If
        Next

        Return result

    End Function


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Try

            Dim str As String = ValidateForm()

            ' Any validation message stops before the component is touched, so the dialog stays
            ' open for correction.
            If str.Length > 0 Then
                MessageHandler.ShowMessage(str, "Information", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            ' The order is TotalRows, then columns, then ReinitializeMetaData, so the component
            ' rebuilds metadata from the saved columns. DialogResult is set last, so a failure
            ' anywhere leaves the dialog open and shows the error instead.
            mDesignTimeComponent = mMetaData.Instantiate()

            'Output
            SharedMethods.SetCustomPropertySafe("TotalRows", Me.NumericUpDown1.Value, mMetaData.CustomPropertyCollection, False)

            'Save Output
            SaveOutputColumns()

            'ReinitializeMetaData
            mDesignTimeComponent.ReinitializeMetaData()

            'Set result
            Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Catch ex As Exception
            MessageHandler.ShowMessage( _
              SharedMethods.GetDataflowException(ex, mMetaData), _
              "Information", _
              System.Windows.Forms.MessageBoxButtons.OK, _
              Windows.Forms.MessageBoxIcon.Information, _
              Nothing)

        End Try

    End Sub

    Private Sub SaveOutputColumns()
        ' Output columns no longer in the grid are removed first, so columns deleted in the grid do not
        ' survive the save.
        Dim columns As List(Of OutputColumnForPlaceholder) = ColumnsEditor1.GetColumns()
        Dim keptIDs As New List(Of Integer)
        For Each gridCol As OutputColumnForPlaceholder In columns
            keptIDs.Add(gridCol.ID)
        Next
        Dim outCols As IDTSOutputColumnCollection100 = mMetaData.OutputCollection(0).OutputColumnCollection
        ' Walks backwards so that removing an item does not shift the indexes still to be visited.
        For i As Integer = outCols.Count - 1 To 0 Step -1
            If Not keptIDs.Contains(outCols(i).ID) Then
                outCols.RemoveObjectByID(outCols(i).ID)
            End If
        Next
        For Each col As OutputColumnForPlaceholder In columns

            Dim dtsCol As IDTSOutputColumn100 = Nothing
            ' Any lookup failure is swallowed, which leaves dtsCol as Nothing so the grid row is
            ' added as a new column.
            Try
                dtsCol = mMetaData.OutputCollection(0).OutputColumnCollection.FindObjectByID(col.ID)
            Catch
            End Try

            If dtsCol Is Nothing Then
                Try
                    ' col.ID is not applied here, so the new column takes whatever ID the
                    ' collection assigns.
                    Dim newOutputCol As IDTSOutputColumn100 = mMetaData.OutputCollection(0).OutputColumnCollection.New()
                    newOutputCol.Name = col.Name
                    newOutputCol.SetDataTypeProperties(col.ExpressionDataType, col.Length, col.Precision, col.Scale, col.CodePage)
                Catch ex As Exception
                    ' Wraps the failure with the column name; the catch in btnOK_Click then shows
                    ' it and keeps the dialog open.
                    Throw New Exception(String.Format("Could not add column '{0}'. Error was '{1}'", col.Name, SharedMethods.GetDataflowException(ex, mMetaData)))
                End Try
            Else
                ' An existing column keeps its ID and is renamed and retyped in place.
                dtsCol.Name = col.Name
                dtsCol.SetDataTypeProperties(col.ExpressionDataType, col.Length, col.Precision, col.Scale, col.CodePage)
            End If
        Next
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            ' Setting DialogResult closes the modal form without writing anything to the metadata.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)

        End Try

    End Sub
    ''' <summary>
    ''' Reads only the first output, as SaveOutputColumns does. ExpressionDataType starts equal to
    ''' DataType because validation and saving use ExpressionDataType. ID lets the save match each
    ''' row back to its existing column.
    ''' </summary>
    Private Sub LoadGridWithColumns()
        Dim columns As New List(Of OutputColumnForPlaceholder)
        For Each outputCol As IDTSOutputColumn100 In mMetaData.OutputCollection(0).OutputColumnCollection
            Dim col As New OutputColumnForPlaceholder

            col.Name = outputCol.Name
            col.DataType = outputCol.DataType
            col.ExpressionDataType = outputCol.DataType
            col.CodePage = outputCol.CodePage
            col.Length = outputCol.Length
            col.Precision = outputCol.Precision
            col.Scale = outputCol.Scale
            col.ID = outputCol.ID

            columns.Add(col)
        Next

        ColumnsEditor1.SetColumns(columns)
    End Sub


#End Region 'Form Edit Methods

End Class
End Namespace
