' Loads the expression editor for one of several expression modes. LoadUI stores the connections,
' variables, component metadata, service provider, design-time wrapper and task host in fields,
' and sets up the shared UI parts. It then hands off by ExpressionMode to a mode-specific loader.
' Each loader decides which grid columns, toolbar buttons, tabs and checkboxes show, and copies
' the component's custom properties into controls. Several loaders chain LoadUIElements,
' SetupToolbarStateForER and LoadErrorOptions. Later calls overwrite the visibility set by earlier
' ones, so the order of calls in each loader decides the final layout.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Exception
Imports DevExpress.XtraTreeList.Nodes
Imports System.Math
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline
Imports ZENMEFEN.TaskFactory.CommonMethods
Imports System.Linq
Imports ZENMEFEN.TaskFactory.Enums

Partial Public Class AdvancedExpressionControl
    Inherits System.Windows.Forms.UserControl

#Region "Events"
#End Region

    Public Sub LoadUI(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal th As TaskHost, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider, ByVal designTimeComponent As CManagedComponentWrapper, ByVal expressionUIMode As ExpressionMode)
        ' These fields are assigned before the Try because the branches below and the loaders read
        ' them; for example, LoadErrorOptions reads custom properties from cMetaData.
        ExpressionMode = expressionUIMode
        cConnections = connections
        cVariables = variables
        cMetaData = metaData
        cServiceProvider = serviceProvider
        cDesignTimeComponent = designTimeComponent
        cTH = th
        Try
            'configue the UI components
            SetupUIComponents()

            RepositoryItemLookUpEditAction.ShowHeader = False
            RepositoryItemLookUpEditAction.ShowFooter = False
            RepositoryItemLookUpEditDataTypeOrNames.ShowHeader = False
            RepositoryItemLookUpEditDataTypeOrNames.ShowFooter = False


            ' The function and column browsers load only when the simple view is off. For
            ' Aggregate, allowRowCount and allowFunctions are both True. For VariableDefinition,
            ' both are False. For any other mode, only allowFunctions is True.
            If EnableSimpleView = False Then
                'Load the function browser
                Dim allowRowCount As Boolean = ExpressionMode = Enums.ExpressionMode.Aggregate
                Dim allowFunctions As Boolean = Not (ExpressionMode = Enums.ExpressionMode.VariableDefinition)


                FunctionBrowser1.LoadUI(allowRowCount, allowFunctions)

                'load the column browser
                ColumnBrowser1.LoadUI(allowDevExpClick, cVariables, cConnections)
            End If

            ' Any mode not matched here falls through to the generic LoadUIElements layout.
            If Me.ExpressionMode = Enums.ExpressionMode.SearchCriteria Then
                LoadLookupUI()
            ElseIf Me.ExpressionMode = Enums.ExpressionMode.VariableDefinition Then
                LoadDerivedColumnUI()
            ElseIf Me.ExpressionMode = Enums.ExpressionMode.AggregateDefinition Then
                LoadAggergateUI()
            ElseIf Me.ExpressionMode = Enums.ExpressionMode.ColumnMapping Then
                LoadMappingExpressionUI()
            ElseIf Me.ExpressionMode = Enums.ExpressionMode.Aggregate Then
                LoadGroupByUI()
            Else
                LoadUIElements()
            End If
        Finally
            ' FinishLoadUI runs even if a loader throws. The exception still propagates, though,
            ' so the used-columns refresh, RefreshUI and the dirty reset below are skipped in that
            ' case.
            FinishLoadUI()
        End Try

        'Load column data into the used columns grid
        RefreshUsedColumns(True)

        'Most of our UI is setup, lets refresh it
        RefreshUI()
        ' Cleared after all the loading and refreshing, so the values written during setup leave
        ' the control unmodified.
        dirty = False
    End Sub

    ''' <summary>
    ''' Starts from an empty toolbar and shows only the new, clipboard, delete, reorder and
    ''' font-size buttons. Loaders that call this after another toolbar setup replace that earlier
    ''' button set.
    ''' </summary>
    Private Sub SetupToolbarStateForER()

        CommonToolbar1.HideAllButtons()

        'setup the toolbar clicks and show specific butons
        CommonToolbar1.ButtonNew.Visible = True
        CommonToolbar1.ButtonCopy.Visible = True
        CommonToolbar1.ButtonCut.Visible = True
        CommonToolbar1.ButtonPaste.Visible = True
        CommonToolbar1.ButtonDelete.Visible = True
        CommonToolbar1.ButtonMoveUp.Visible = True
        CommonToolbar1.ButtonMoveDown.Visible = True
        CommonToolbar1.ButtonFontPlus.Visible = True
        CommonToolbar1.ButtonFontMinus.Visible = True


    End Sub
    ''' <summary>
    ''' Generic layout, also reused by the mapping and group-by loaders. The advanced tab becomes
    ''' visible only in Aggregate or ColumnMapping mode. Those two modes reach this method through
    ''' LoadGroupByUI and LoadMappingExpressionUI, so when it is called directly from LoadUI the tab
    ''' is hidden.
    ''' </summary>
    Private Sub LoadUIElements()

        DisableAddNew = False

        'we want to show the advanced tab
        xtraTabPageAdvanced.PageVisible = (Me.ExpressionMode = Enums.ExpressionMode.Aggregate OrElse Me.ExpressionMode = Enums.ExpressionMode.ColumnMapping)

        ' The mapping and group-by loaders call SetupToolbarStateForER after this method returns,
        ' which replaces the toolbar configured here.
        SetupToolbarState()

        'load advanced tab elements
        LoadAdvancedTabElements()

        ' Runs after the advanced tab elements are loaded and hides the default-output controls
        ' and the send-rows checkbox again.
        AddAdvancedTabFunctionality()

        'hide the groupby column
        GroupByColumn.Visible = False

        'hide the delete button
        DeleteButton.Visible = False

        SetupUsedColumnsGrid()
    End Sub
    ''' <summary>
    ''' Aggregate-definition layout: only the name and expression columns show, names are read-only,
    ''' adding rows is disabled and the toolbar keeps only the font-size buttons.
    ''' </summary>
    Private Sub LoadAggergateUI()
        DisableAddNew = True

        HideAllColumns()

        'Define which columns to show
        NameColumn.Visible = True
        ExpressionColumn.Visible = True

        'Make the name columns read only
        NameColumn.OptionsColumn.AllowEdit = False

        'Configue which buttons the toolbar should have
        CommonToolbar1.HideAllButtons()


        CommonToolbar1.ButtonFontPlus.Visible = True
        CommonToolbar1.ButtonFontMinus.Visible = True

        'disable the advanced tab
        xtraTabPageAdvanced.PageVisible = False


        LoadAggregate()
        LoadErrorOptions()
    End Sub
    ''' <summary>
    ''' Variable-definition layout: a three-column grid of action, variable and value or expression,
    ''' with undo and redo hidden and no advanced tab.
    ''' </summary>
    Private Sub LoadDerivedColumnUI()

        'configure the toolbar
        SetupToolbarStateForER()

        DisableAddNew = False

        LoadExpressionTaskElements()
        LoadDerivedColumn()

        'Define which columns to show
        HideAllColumns()
        ActionColumn.Visible = True
        NameColumn.Visible = True
        ExpressionColumn.Visible = True

        ' Widths are in pixels. VisibleIndex 0, 1 and 2 fix the left-to-right order as action,
        ' variable, expression.
        ActionColumn.Width = 170
        NameColumn.Width = 150
        ActionColumn.VisibleIndex = 0
        NameColumn.VisibleIndex = 1
        ExpressionColumn.VisibleIndex = 2

        ActionColumn.Caption = "Action"
        NameColumn.Caption = "Variable"
        ExpressionColumn.Caption = "Value/Expression"

        'Disable redo and undo
        CommonToolbar1.ShowRedo = False
        CommonToolbar1.ShowUndo = False

        'disable the tab that is not needed
        xtraTabPageAdvanced.PageVisible = False

        LoadExpressionTaskColumns()
    End Sub
    ''' <summary>
    ''' LoadUIElements has already made the advanced tab visible for ColumnMapping. This then swaps
    ''' in the editing toolbar and loads the error options.
    ''' </summary>
    Private Sub LoadMappingExpressionUI()
        LoadUIElements()
        SetupToolbarStateForER()
        LoadErrorOptions()

        'hide the checkbox
        chkSortedInput.Visible = False

    End Sub
    ''' <summary>
    ''' GroupByColumn must be shown after LoadUIElements, because that call hides it.
    ''' </summary>
    Private Sub LoadGroupByUI()
        LoadUIElements()
        SetupToolbarStateForER()
        LoadErrorOptions()

        'show the groupby column and the sorted input checkbox
        GroupByColumn.Visible = True
        chkSortedInput.Visible = True

        ' If the IsSortedInput property is absent, the checkbox keeps whatever state it already
        ' had.
        Dim sortedInputProperty As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(cMetaData.CustomPropertyCollection, "IsSortedInput")
        If sortedInputProperty IsNot Nothing Then
            chkSortedInput.Checked = System.Convert.ToBoolean(sortedInputProperty.Value)
        End If
    End Sub
    Private Sub LoadErrorOptions()
        ' Both combos list the same enum. The error combo excludes Output_Truncated_Data, which is
        ' offered only as a truncation choice.
        CommonMethods.LoadComboBoxWithEnum(cmbDataTruncateOptions, GetType(Enums.ErrorAndTruncationOption), "Truncation Option")

        Dim excludedOptions As New System.Collections.Hashtable
        excludedOptions.Add(Enums.ErrorAndTruncationOption.Output_Truncated_Data, Nothing)
        CommonMethods.LoadComboBoxWithEnum(cmbErrorOptions, GetType(Enums.ErrorAndTruncationOption), "Error Option", excludedOptions)

        Dim prop As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100
        prop = SharedMethods.GetCustomPropertyInCollection(cMetaData.CustomPropertyCollection, "IsSortedInput")

        ' The property name is spelled "TurncationOption" in the lookup. If it is missing, the
        ' combo defaults to Fail_Component, as does the error option below.
        prop = SharedMethods.GetCustomPropertyInCollection(cMetaData.CustomPropertyCollection, "TurncationOption")
        If prop IsNot Nothing Then
            cmbDataTruncateOptions.EditValue = CType(prop.Value, Enums.ErrorAndTruncationOption)
        Else
            cmbDataTruncateOptions.EditValue = Enums.ErrorAndTruncationOption.Fail_Component
        End If

        prop = SharedMethods.GetCustomPropertyInCollection(cMetaData.CustomPropertyCollection, "ErrorOption")
        If prop IsNot Nothing Then
            cmbErrorOptions.EditValue = CType(prop.Value, Enums.ErrorAndTruncationOption)
        Else
            cmbErrorOptions.EditValue = Enums.ErrorAndTruncationOption.Fail_Component
        End If

        ' When the properties are absent, the defaults are 10 for maximum warnings and 0 for
        ' errors to skip.
        prop = SharedMethods.GetCustomPropertyInCollection(cMetaData.CustomPropertyCollection, "MaxWarnings")
        If prop IsNot Nothing Then
            upDownMaxWarnings.Value = System.Convert.ToDecimal(prop.Value)
        Else
            upDownMaxWarnings.Value = 10
        End If

        prop = SharedMethods.GetCustomPropertyInCollection(cMetaData.CustomPropertyCollection, "ErrorsToSkip")
        If prop IsNot Nothing Then
            upDownMaxErrorsToSkip.Value = System.Convert.ToDecimal(prop.Value)
        Else
            upDownMaxErrorsToSkip.Value = 0
        End If
    End Sub
    ''' <summary>
    ''' Search-criteria layout: name and expression columns only, with the
    ''' send-rows-to-all-matching-outputs checkbox shown. This path does not call
    ''' AddAdvancedTabFunctionality, which would hide that checkbox.
    ''' </summary>
    Private Sub LoadLookupUI()
        SetupToolbarStateForER()
        LoadErrorOptions()

        DisableAddNew = False

        LoadSearchCriteriaElements()

        'Define which columns to show
        HideAllColumns()
        NameColumn.Visible = True
        ExpressionColumn.Visible = True

        'show the checkbox
        SendRowsMatchingOutputCheckbox.Visible = True

        'disable the tab that is not needed
        xtraTabPageAdvanced.PageVisible = False

        LoadLookUpData()

        Dim theCheckBox As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(cMetaData.CustomPropertyCollection, "SendRowsToAllMatchingOutputs")
        ' The checkbox state comes from the SendRowsToAllMatchingOutputs custom property,
        ' converted to Boolean.
        SendRowsMatchingOutputCheckbox.Checked = System.Convert.ToBoolean(theCheckBox.Value)
    End Sub

    ''' <summary>
    ''' Hides the default-output controls and makes the split container 30 pixels taller. It moves
    ''' the validate and quick-test buttons to the OK button's top, and hides the send-rows checkbox
    ''' for the layouts that use the advanced tab.
    ''' </summary>
    Private Sub AddAdvancedTabFunctionality()
        DefaultOutputNameLabel.Visible = False
        DefaultOutputNameTextbox.Visible = False

        SplitContainerControl1.Height = SplitContainerControl1.Height + 30
        cmdValidate.Top = OKButton.Top
        cmdQuickTest.Top = OKButton.Top

        'hide the checkbox
        SendRowsMatchingOutputCheckbox.Visible = False

    End Sub
End Class
