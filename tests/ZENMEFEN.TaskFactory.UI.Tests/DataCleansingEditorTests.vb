Imports Microsoft.SqlServer.Dts.Pipeline.Design
Imports ZENMEFEN.TaskFactory.Enums

''' <summary>
''' The Data Cleansing Transform's editor: what it saves back into the component's input columns, and the action
''' picker that its grid opens for a column.
''' </summary>
Public Class DataCleansingEditorTests

    ''' <summary>
    ''' The transform in a data flow, fed by an upstream output of string columns, each of them read by the transform,
    ''' as the designer leaves it once the columns are chosen.
    ''' </summary>
    Private Shared Function AddTransform(ParamArray columnNames As String()) As IDTSComponentMetaData100
        Dim pipe As New MainPipeClass()
        Dim upstream = pipe.ComponentMetaDataCollection.New().OutputCollection.New()
        For Each name In columnNames
            Dim column = upstream.OutputColumnCollection.New()
            column.Name = name
            column.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 100, 0, 0, 0)
        Next
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.ComponentClassID = GetType(ZENMEFEN.TaskFactory.DataCleansingTransform.DataCleansingTransform).AssemblyQualifiedName
        Dim wrapper = component.Instantiate()
        wrapper.ProvideComponentProperties()
        pipe.PathCollection.New().AttachPathAndPropagateNotifications(upstream, component.InputCollection(0))
        Dim input = component.InputCollection(0)
        Dim virtualInput = input.GetVirtualInput()
        For Each name In columnNames
            wrapper.SetUsageType(input.ID, virtualInput, virtualInput.VirtualInputColumnCollection(name).LineageID, DTSUsageType.UT_READWRITE)
        Next
        Return component
    End Function

    ''' <summary>Gives an input column a custom property, as an earlier save of the editor left it.</summary>
    Private Shared Sub SetProperty(ByVal column As IDTSInputColumn100, ByVal name As String, ByVal value As Object)
        Dim [property] = column.CustomPropertyCollection.New()
        [property].Name = name
        [property].Value = value
    End Sub

    <Fact>
    Public Sub EditorSavesNoParametersForAColumnWithoutThemThatFollowsAColumnWithParameters()
        Dim component = AddTransform("Name", "City")
        Dim name = component.InputCollection(0).InputColumnCollection("Name")
        SetProperty(name, "Action", CInt(DataCleansingActionEnum.TrimCharacters))
        SetProperty(name, "ActionParameters", "<ParameterList><Parameter><Name>TrimCharacters</Name><BindingType>Direct</BindingType><Value>*</Value></Parameter></ParameterList>")
        ' A column saved with an action that takes no parameters, and no ActionParameters property.
        Dim city = component.InputCollection(0).InputColumnCollection("City")
        SetProperty(city, "Action", CInt(DataCleansingActionEnum.TrimEx))
        Dim editor As IDtsComponentUI = New ZENMEFEN.TaskFactory.DataCleansingTransform.UI.DataCleansingTransformUI()
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = EditorTests.RunEditor(editor,
            Sub(form) DirectCast(form.Controls.Find("Save_Button", True).Single(), DevExpress.XtraEditors.SimpleButton).PerformClick(), messages)

        Assert.True(saved, messages)
        Assert.Equal(DataCleansingActionEnum.TrimEx, CType(city.CustomPropertyCollection("Action").Value, DataCleansingActionEnum))
        Assert.Equal("", CStr(city.CustomPropertyCollection("ActionParameters").Value))
        Assert.Contains("<Value>*</Value>", CStr(name.CustomPropertyCollection("ActionParameters").Value))
    End Sub

    <Fact>
    Public Sub PickerDropsThePreviousActionsParametersWhenNoActionIsChosen()
        Using host As New Form()
            Dim picker As New ZENMEFEN.TaskFactory.DataCleansingTransform.UI.DataCleansingActionPicker()
            host.Controls.Add(picker)
            host.Show()
            picker.InputColumn = New ZENMEFEN.TaskFactory.DataCleansingTransform.DataCleansingInputColumn() With {.Name = "City"}
            Dim actions = DirectCast(picker.Controls.Find("cmbAction", True).Single(), DevExpress.XtraEditors.LookUpEdit)

            actions.EditValue = DataCleansingActionEnum.ProperCase
            Assert.NotEmpty(picker.ActionParameters)
            ' "<No Action>" has no entry in the action list and takes no parameters.
            actions.EditValue = DataCleansingActionEnum.NoAction

            Assert.Null(picker.ActionParameters)
        End Using
    End Sub

    <Fact>
    Public Sub PickerListsTheInputColumnsForAColumnParameterThatHasNoValueYet()
        Dim component = AddTransform("Name", "City")
        Using host As New Form()
            Dim picker As New ZENMEFEN.TaskFactory.DataCleansingTransform.UI.DataCleansingActionPicker()
            host.Controls.Add(picker)
            host.Show()
            picker.InitializeMembers(component, Nothing)
            picker.InputColumn = New ZENMEFEN.TaskFactory.DataCleansingTransform.DataCleansingInputColumn() With {.Name = "City"}
            ' A column-bound parameter saved with no column selected.
            picker.CurrentParameter = New ZENMEFEN.TaskFactory.DataCleansingTransform.DataCleansingActionParameter(ParameterTypeEnum.Column, "Source", "System.String", Nothing, False)

            picker.OnPopupEditValue()

            Dim choices = DirectCast(picker.Controls.Find("lstVariablsOrColumns", True).Single(), DevExpress.XtraEditors.ImageComboBoxEdit)
            Assert.Equal({"Name", "City"}, choices.Properties.Items.Cast(Of DevExpress.XtraEditors.Controls.ImageComboBoxItem)().Select(Function(item) item.Description).ToArray())
        End Using
    End Sub

End Class
