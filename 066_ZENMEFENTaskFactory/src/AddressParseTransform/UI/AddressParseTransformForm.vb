Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.AddressParseTransform

Namespace AddressParseTransform.UI
    ''' <summary>
    ''' Editor of the Address Parse transform's custom properties: whether the address comes in one column or in
    ''' several, the upstream columns that hold it, the quality filter, the case of the output, the null text and
    ''' what to do with addresses that can't be parsed. On save it also takes the upstream columns as input and
    ''' records the output column list that the transform's validation asks for.
    ''' </summary>
    Public Class AddressParseTransformForm
        Inherits BaseForm

        Private ReadOnly _metadata As IDTSComponentMetaData100
        Private ReadOnly _designTime As CManagedComponentWrapper

        Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
            BaseForm.ShowLoading("DevExpress.XtraGrid", "")
            InitializeComponent()
            Try
                _metadata = metaData
                _designTime = _metadata.Instantiate()
                ColumnsSourceComboBox.Properties.Items.AddRange({Constants.COLUMN_SOURCE_SINGLE, Constants.COLUMN_SOURCE_MULTIPLE})
                For Each column As IDTSVirtualInputColumn100 In _metadata.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection
                    For Each combo In SourceComboBoxes()
                        combo.Properties.Items.Add(column.Name)
                    Next
                Next
                NonParseableActionComboBox.Properties.Items.AddRange([Enum].GetNames(GetType(Enums.NonParsableBehaviorEnum)))
                OutputCaseComboBox.Properties.Items.AddRange([Enum].GetNames(GetType(Enums.AddressParseCaseOutput)))
                LoadUi()
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
            End Try
            BaseForm.HideLoading()
        End Sub

        Private Function SourceComboBoxes() As ComboBoxEdit()
            Return {Address1SourceComboBox, Address2SourceComboBox, CitySourceComboBox, StateSourceComboBox, PostalCodeSourceComboBox}
        End Function

        Private Function Value(ByVal name As String) As Object
            Return SharedMethods.GetComponentProperty(_metadata, name).Value
        End Function

        Private Sub LoadUi()
            ColumnsSourceComboBox.EditValue = Convert.ToString(Value(CustomProperties.PROPERTY_COLUMNS_SOURCE))
            Address1SourceComboBox.EditValue = Convert.ToString(Value(CustomProperties.PROPERTY_ADDRESS1_SOURCE))
            Address2SourceComboBox.EditValue = Convert.ToString(Value(CustomProperties.PROPERTY_ADDRESS2_SOURCE))
            CitySourceComboBox.EditValue = Convert.ToString(Value(CustomProperties.PROPERTY_CITY_SOURCE))
            StateSourceComboBox.EditValue = Convert.ToString(Value(CustomProperties.PROPERTY_STATE_SOURCE))
            PostalCodeSourceComboBox.EditValue = Convert.ToString(Value(CustomProperties.PROPERTY_POSTALCODE_SOURCE))
            IncludeHighQualityCheckbox.Checked = Convert.ToBoolean(Value(CustomProperties.PROPERTY_INCLUDE_HIGHQUALITY))
            ReplaceNullTextCheckbox.Checked = Convert.ToBoolean(Value(CustomProperties.PROPERTY_REPLACE_NULL_TEXT))
            NonParseableActionComboBox.EditValue = [Enum].GetName(GetType(Enums.NonParsableBehaviorEnum), Convert.ToInt32(Value(CustomProperties.PROPERTY_NON_PARSEABLE_ACTION)))
            OutputCaseComboBox.EditValue = [Enum].GetName(GetType(Enums.AddressParseCaseOutput), Convert.ToInt32(Value(CustomProperties.PROPERTY_OUTPUT_CASE)))
        End Sub

        Private Sub SaveUi()
            _designTime.SetComponentProperty(CustomProperties.PROPERTY_COLUMNS_SOURCE, Convert.ToString(ColumnsSourceComboBox.EditValue))
            _designTime.SetComponentProperty(CustomProperties.PROPERTY_ADDRESS1_SOURCE, Convert.ToString(Address1SourceComboBox.EditValue))
            _designTime.SetComponentProperty(CustomProperties.PROPERTY_ADDRESS2_SOURCE, Convert.ToString(Address2SourceComboBox.EditValue))
            _designTime.SetComponentProperty(CustomProperties.PROPERTY_CITY_SOURCE, Convert.ToString(CitySourceComboBox.EditValue))
            _designTime.SetComponentProperty(CustomProperties.PROPERTY_STATE_SOURCE, Convert.ToString(StateSourceComboBox.EditValue))
            _designTime.SetComponentProperty(CustomProperties.PROPERTY_POSTALCODE_SOURCE, Convert.ToString(PostalCodeSourceComboBox.EditValue))
            _designTime.SetComponentProperty(CustomProperties.PROPERTY_INCLUDE_HIGHQUALITY, IncludeHighQualityCheckbox.Checked)
            _designTime.SetComponentProperty(CustomProperties.PROPERTY_REPLACE_NULL_TEXT, ReplaceNullTextCheckbox.Checked)
            _designTime.SetComponentProperty(CustomProperties.PROPERTY_NON_PARSEABLE_ACTION, [Enum].Parse(GetType(Enums.NonParsableBehaviorEnum), Convert.ToString(NonParseableActionComboBox.EditValue)))
            _designTime.SetComponentProperty(CustomProperties.PROPERTY_OUTPUT_CASE, [Enum].Parse(GetType(Enums.AddressParseCaseOutput), Convert.ToString(OutputCaseComboBox.EditValue)))

            ' The transform reads its address from input columns and validates only when every upstream column is one.
            Dim input = _metadata.InputCollection(0)
            Dim virtualInput = input.GetVirtualInput()
            For Each column As IDTSVirtualInputColumn100 In virtualInput.VirtualInputColumnCollection
                If column.UsageType = DTSUsageType.UT_IGNORED Then _designTime.SetUsageType(input.ID, virtualInput, column.LineageID, DTSUsageType.UT_READONLY)
            Next

            ' The output columns, as the output tab records them: one entry for each parsed address column.
            Dim outputColumns As New List(Of OutputColumn)
            For Each column As IDTSOutputColumn100 In _metadata.OutputCollection(0).OutputColumnCollection
                outputColumns.Add(New OutputColumn(column.CustomPropertyCollection(CustomProperties.COLUMNPROPERTY_ADDRESSCOLUMNNAME).Value.ToString(),
                                                   Enums.AddressOutputColumnAction.Add_New_Column, column.Name, column.Length, column.CodePage, column.DataType, column.ID))
            Next
            _designTime.SetComponentProperty(CustomProperties.PROPERTY_OUTPUT_COLUMNS, SharedMethods.SerializeListObject(Of OutputColumn)(outputColumns))
        End Sub

        ''' <summary>
        ''' A single column holds the whole address in Address1Source; the other source columns count only with
        ''' multiple columns, as the transform's validation reads them.
        ''' </summary>
        Private Sub ColumnsSourceComboBox_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ColumnsSourceComboBox.EditValueChanged
            Dim multiple = Convert.ToString(ColumnsSourceComboBox.EditValue) = Constants.COLUMN_SOURCE_MULTIPLE
            For Each combo In SourceComboBoxes().Skip(1)
                combo.Enabled = multiple
            Next
        End Sub

        Private Sub AddressParseTransformForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            TaskNameLabel.Text = "Address Parse Transform"
            TaskDescriptionLabel.Text = "Choose the columns that hold the address and how the parsed address is written."
            IconPictureBox.Image = My.Resources.AddressParseTransform_small
        End Sub

        Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click
            Try
                SaveUi()
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
            End Try
        End Sub

        Protected Overrides Property HelpLinkURL() As String
            Get
                Return "taskfactory-help-addressparse"
            End Get
            Set(ByVal value As String)
            End Set
        End Property
    End Class
End Namespace
