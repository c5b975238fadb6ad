' Builds the wizard pages of the dynamic data form, which point the edited component at a data
' flow task in a separate package and map columns, variables and connection managers between the
' two. The selected data flow must hold exactly one Placeholder Source and one Terminator
' Destination, whose output and input become the start and end of the column mappings. The private
' fields carry state between steps: the two packages' variables and connections, the edited
' component's metadata and the located placeholder output and terminator input. They must be
' assigned before the matching Load methods run. Each Load method builds its list or grid only
' when it is empty or when reload is True, so going back to a step keeps the user's edits.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace DynamicData.UI
Partial Class DynamicDataForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    ''' <summary>
    ''' Package that holds the chosen data flow; LoadFlowletVariables reads its executables and
    ''' LoadConnectionManagerChoices reads its connections, so it must be set before either runs.
    ''' </summary>
    Private _flowletPackage As Package
    ''' <summary>
    ''' Connection managers of the host package; each one becomes a source row in
    ''' LoadConnectionManagerMappings.
    ''' </summary>
    Private _currentConnections As Connections
    ''' <summary>
    ''' Variables of the host package; each non-System one becomes a source row in
    ''' LoadVariableMappings.
    ''' </summary>
    Private _currentVariables As Variables
    ''' <summary>
    ''' Metadata of the component being edited; LoadOutputMappings reads its first output's
    ''' SynchronousInputID to decide whether pass-through columns are left out of the output grid.
    ''' </summary>
    Private _componentMetaData As IDTSComponentMetaData100
    ''' <summary>
    ''' First output of the Placeholder Source in the chosen data flow; it supplies the input column
    ''' choices and the names used for the pass-through check.
    ''' </summary>
    Private _placeholderOutput As IDTSOutput100
    ''' <summary>
    ''' First input of the Terminator Destination in the chosen data flow; its input columns are the
    ''' rows offered for renaming in the output step.
    ''' </summary>
    Private _terminatorInput As IDTSInput100

    ''' <summary>
    ''' Rebuilds the lookup on every call and lists only TaskHosts whose InnerObject is a MainPipe,
    ''' each keyed by its host ID. LoadFlowletVariables passes that ID back into Executables to
    ''' reach the chosen task. The first item is a prompt row with Value 0.
    ''' </summary>
    Private Sub LoadDataFlowTasks(executables As Executables, Optional selectedTaskId As String = "")
        ChooseDataFlowTaskLookupEdit.Properties.Columns.Clear()
        Dim items As New List(Of ListItem)
        items.Add(New ListItem With {.Value = 0, .Text = "<Choose Data Flow Task>"})
        For Each child As Executable In executables
            Dim host As TaskHost = TryCast(child, TaskHost)
            If host IsNot Nothing AndAlso TypeOf host.InnerObject Is MainPipe Then
                Dim item As New ListItem With {.Value = host.ID, .Text = host.Name}
                items.Add(item)
            End If
        Next
        With ChooseDataFlowTaskLookupEdit.Properties
            ' Hiding the Value column shows the user only task names, while EditValue still
            ' carries the task ID.
            .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            .Columns(0).Visible = False
            .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Input Columns"
            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = items
        End With
        ChooseDataFlowTaskLookupEdit.Enabled = True
        ' The selection is applied after DataSource is assigned, so it resolves against the new
        ' items; an empty ID leaves the current selection alone.
        If Not String.IsNullOrEmpty(selectedTaskId) Then
            ChooseDataFlowTaskLookupEdit.EditValue = selectedTaskId
        End If
    End Sub

    ''' <summary>
    ''' Returns every component whose ComponentClassID equals the given ID. With no type name, that
    ''' is the only filter. Otherwise the UserComponentTypeName custom property must equal the name,
    ''' ignoring case, or start with it when allowPrefixMatch is True. Example: searching for "A.B"
    ''' matches "a.b", and also "A.B.Extra" when prefix matching is on.
    ''' </summary>
    Private Function FindComponents(pipe As MainPipe, componentClassId As String, Optional userComponentTypeName As String = "", Optional allowPrefixMatch As Boolean = True) As IEnumerable(Of IDTSComponentMetaData100)
        Dim components As New List(Of IDTSComponentMetaData100)
        For index As Integer = 0 To pipe.ComponentMetaDataCollection.Count - 1
            Dim component As IDTSComponentMetaData100 = pipe.ComponentMetaDataCollection(index)
            If component.ComponentClassID = componentClassId Then
                If String.IsNullOrEmpty(userComponentTypeName) Then
                    components.Add(component)
                    Continue For
                End If
                ' Every component that passes the class ID check is expected to carry a
                ' UserComponentTypeName custom property.
                Dim typeName As String = component.CustomPropertyCollection("UserComponentTypeName").Value.ToString()
                If userComponentTypeName.Equals(typeName, StringComparison.OrdinalIgnoreCase) Then
                    components.Add(component)
                ElseIf allowPrefixMatch Then
                    If typeName.StartsWith(userComponentTypeName, StringComparison.OrdinalIgnoreCase) Then
                        components.Add(component)
                    End If
                End If
            End If
        Next
        Return components
    End Function

    ''' <summary>
    ''' Returns True as soon as a component has an output with SynchronousInputID 0, meaning the
    ''' output is not bound to an input. Components with no outputs are passed over. The Placeholder
    ''' Source is skipped because, as a source, its output has no synchronous input and would
    ''' otherwise count. Returns False when no such output exists.
    ''' </summary>
    Private Function HasAsynchronousComponent(pipe As MainPipe) As Boolean
        For Each component As IDTSComponentMetaData100 In pipe.ComponentMetaDataCollection
            Dim placeholderTypeName As String = "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource"
            If component.OutputCollection.Count > 0 Then
                ' The exact and prefix checks match the Placeholder Source the same way
                ' FindComponents does with prefix matching on.
                If component.ComponentClassID = "{8DC69D45-2AD5-40C6-AAEC-25722F92D6FC}" Then
                    Dim typeName As String = component.CustomPropertyCollection("UserComponentTypeName").Value.ToString()
                    If placeholderTypeName.Equals(typeName, StringComparison.OrdinalIgnoreCase) Then
                        Continue For
                    End If
                    If typeName.StartsWith(placeholderTypeName, StringComparison.OrdinalIgnoreCase) Then
                        Continue For
                    End If
                End If
                For Each output As IDTSOutput100 In component.OutputCollection
                    If output.SynchronousInputID = 0 Then
                        Return True
                    End If
                Next
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Requires exactly one Placeholder Source. Zero and more than one throw separate exceptions,
    ''' so the message says which rule failed. Returns that component's first output.
    ''' </summary>
    Private Function GetPlaceholderSourceOutput(pipe As MainPipe) As IDTSOutput100
        Dim components As IEnumerable(Of IDTSComponentMetaData100) = FindComponents(pipe, "{8DC69D45-2AD5-40C6-AAEC-25722F92D6FC}", "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource", True)
        If components.Count() = 0 Then
            Throw New Exception("The data flow nugget does not contain a Placeholder Source component.")
        End If
        If components.Count() <> 1 Then
            Throw New Exception("The data flow nugget can have one and only one Placeholder Source component.")
        End If
        ' The loop returns on its first pass; with the count already checked to be one, the
        ' trailing Return Nothing is not reached.
        For Each component As IDTSComponentMetaData100 In components
            Return component.OutputCollection(0)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A chosen data flow that contains another Data Flow Nugget component is rejected. Instead of
    ''' throwing, the user is told and EditValue is cleared, so later steps see no task selected.
    ''' </summary>
    Private Sub CheckForNestedNugget(pipe As MainPipe)
        If FindComponents(pipe, "{8DC69D45-2AD5-40C6-AAEC-25722F92D6FC}", "ZENMEFEN.TaskFactory.DynamicData.DataFlowNugget", True).Count() > 0 Then
            MessageHandler.ShowMessage("The Data Flow you have selected contains an additional Data Flow Nugget Transform. Please select a different Data Flow.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            ChooseDataFlowTaskLookupEdit.EditValue = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Applies the same exactly-one rule as GetPlaceholderSourceOutput to the Terminator
    ''' Destination and returns its first input.
    ''' </summary>
    Private Function GetTerminatorDestinationInput(pipe As MainPipe) As IDTSInput100
        Dim components As IEnumerable(Of IDTSComponentMetaData100) = FindComponents(pipe, "{8DC69D45-2AD5-40C6-AAEC-25722F92D6FC}", "ZENMEFEN.TaskFactory.TerminatorDestination.TerminatorDestination", True)
        If components.Count() = 0 Then
            Throw New Exception("The nugget package does not contain a Terminator Destination component.")
        End If
        If components.Count() <> 1 Then
            Throw New Exception("The nugget package can have one and only one Terminator Destination component.")
        End If
        For Each component As IDTSComponentMetaData100 In components
            Return component.InputCollection(0)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The wizard steps, in the order of the StepsListBox items.
    ''' </summary>
    Private Enum WizardStep
        ChooseDataFlow
        MapInputs
        MapOutputs
        MapVariables
        MapConnectionManagers
    End Enum

    ''' <summary>
    ''' Sends all five panels back and then brings the chosen one to the front, so only one panel
    ''' shows whatever step was visible before. The caller must pass one of the five enum values,
    ''' because any other value leaves panel as Nothing.
    ''' </summary>
    Private Sub ShowStep(currentStep As DynamicDataForm.WizardStep)
        Dim panel As DevExpress.XtraEditors.PanelControl = Nothing
        Dim description As String = String.Empty
        MapInputsPanel.SendToBack()
        FlowletPanel.SendToBack()
        MapOutletPanel.SendToBack()
        VariablesPanel.SendToBack()
        ConnectionManagersPanel.SendToBack()
        Select Case currentStep
            Case DynamicDataForm.WizardStep.ChooseDataFlow
                panel = FlowletPanel
                description = "Choose the package that contains the data flow task which has Placeholder Source and Terminator Destination that will be used as the starting and ending points for this Data Flow Nugget Transform. You must choose a Data Flow Task that contains both a Placeholder Source and Terminator Destination."
            Case DynamicDataForm.WizardStep.MapInputs
                panel = MapInputsPanel
                description = "In this step you must map all of the input columns from the Data Flow Nugget Transform package."
            Case DynamicDataForm.WizardStep.MapOutputs
                panel = MapOutletPanel
                description = "In this step you can rename output columns from the Data Flow Nugget Package."
            Case DynamicDataForm.WizardStep.MapVariables
                panel = VariablesPanel
                description = "In this step you can map variables from this package to variables in the Data Flow Nugget Transform package."
            Case DynamicDataForm.WizardStep.MapConnectionManagers
                panel = ConnectionManagersPanel
                description = "In this step you can map connection managers from this package to connection managers in the Data Flow Nugget Transform package."
        End Select
        DescriptionLabel.Text = description
        panel.BringToFront()
    End Sub

    ''' <summary>
    ''' Fills the variable target choices from the variables of the task host selected in the chosen
    ''' package. Only writable variables outside the System namespace are offered, as
    ''' Namespace::Name. The list is rebuilt only when empty or when reload clears it first. The
    ''' leading "&lt;ignore&gt;" entry matches the default target used in LoadVariableMappings.
    ''' </summary>
    Private Sub LoadFlowletVariables(Optional reload As Boolean = False)
        If reload Then
            FlowletsVariableCombobox.Items.Clear()
        End If
        If FlowletsVariableCombobox.Items.Count = 0 Then
            FlowletsVariableCombobox.Items.Clear()
            FlowletsVariableCombobox.Items.Add("<ignore>")
            If ChooseDataFlowTaskLookupEdit.EditValue IsNot Nothing Then
                If Not String.IsNullOrEmpty(ChooseDataFlowTaskLookupEdit.EditValue.ToString()) Then
                    ' EditValue is the host ID stored by LoadDataFlowTasks, so the lookup needs
                    ' _flowletPackage to be the package those tasks were listed from.
                    For Each packageVariable As Variable In CType(_flowletPackage.Executables(ChooseDataFlowTaskLookupEdit.EditValue.ToString()), TaskHost).Variables
                        If packageVariable.Namespace <> "System" Then
                            If Not packageVariable.ReadOnly Then
                                FlowletsVariableCombobox.Items.Add(packageVariable.Namespace & "::" & packageVariable.Name)
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Case-insensitive linear search that returns the first mapping whose TargetObject equals the
    ''' name, or Nothing if none does.
    ''' </summary>
    Private Function FindMappingByTarget(mappings As List(Of SimpleMapping), name As String) As SimpleMapping
        For Each mapping As SimpleMapping In mappings
            If String.Compare(mapping.TargetObject, name, True) = 0 Then
                Return mapping
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Case-insensitive search on SourceObject; the mapping loaders use it to carry a previous
    ''' target onto a rebuilt row.
    ''' </summary>
    Private Function FindMappingBySource(mappings As List(Of SimpleMapping), name As String) As SimpleMapping
        For Each mapping As SimpleMapping In mappings
            If String.Compare(mapping.SourceObject, name, True) = 0 Then
                Return mapping
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds one row per non-System host variable, named Namespace::Name. A previous mapping with
    ''' the same source keeps its target; any other row gets "&lt;ignore&gt;". Example: if
    ''' User::Count was mapped to User::Total, the rebuilt row keeps User::Total, while a new
    ''' User::Flag row gets "&lt;ignore&gt;". Previous mappings whose variable no longer exists are
    ''' dropped, because rows come only from _currentVariables.
    ''' </summary>
    Private Sub LoadVariableMappings(Optional existingMappings As List(Of SimpleMapping) = Nothing, Optional reload As Boolean = False)
        If reload Then
            VariablesGridControl.DataSource = Nothing
        End If
        If VariablesGridControl.DataSource Is Nothing Then
            Dim mappings As New List(Of SimpleMapping)
            For Each packageVariable As Variable In _currentVariables
                If packageVariable.Namespace <> "System" Then
                    Dim mapping As New SimpleMapping()
                    mapping.SourceObject = packageVariable.Namespace & "::" & packageVariable.Name
                    If existingMappings IsNot Nothing Then
                        Dim existing As SimpleMapping = FindMappingBySource(existingMappings, mapping.SourceObject)
                        If existing IsNot Nothing Then
                            mapping.TargetObject = existing.TargetObject
                        Else
                            mapping.TargetObject = "<ignore>"
                        End If
                    Else
                        mapping.TargetObject = "<ignore>"
                    End If
                    mappings.Add(mapping)
                End If
            Next
            ' A non-null DataSource marks the grid as loaded, so later calls without reload keep
            ' the user's edits.
            VariablesGridControl.DataSource = mappings
        End If
    End Sub

    ''' <summary>
    ''' Target choices are "&lt;ignore&gt;" followed by every connection manager name in the chosen
    ''' package, rebuilt only when the list is empty or reload clears it.
    ''' </summary>
    Private Sub LoadConnectionManagerChoices(Optional reload As Boolean = False)
        If reload Then
            ConnectionManagerRepositoryCombobox.Items.Clear()
        End If
        If ConnectionManagerRepositoryCombobox.Items.Count = 0 Then
            ConnectionManagerRepositoryCombobox.Items.Clear()
            ConnectionManagerRepositoryCombobox.Items.Add("<ignore>")
            For Each connection As ConnectionManager In _flowletPackage.Connections
                ConnectionManagerRepositoryCombobox.Items.Add(connection.Name)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Follows the LoadVariableMappings pattern, but covers every host connection manager by name
    ''' with no namespace filter; unmatched rows default to "&lt;ignore&gt;".
    ''' </summary>
    Private Sub LoadConnectionManagerMappings(Optional existingMappings As List(Of SimpleMapping) = Nothing, Optional reload As Boolean = False)
        If reload Then
            ConnectionManagersGridControl.DataSource = Nothing
        End If
        If ConnectionManagersGridControl.DataSource Is Nothing Then
            Dim mappings As New List(Of SimpleMapping)
            For Each connection As ConnectionManager In _currentConnections
                Dim mapping As New SimpleMapping()
                mapping.SourceObject = connection.Name
                If existingMappings IsNot Nothing Then
                    Dim existing As SimpleMapping = FindMappingBySource(existingMappings, mapping.SourceObject)
                    If existing IsNot Nothing Then
                        mapping.TargetObject = existing.TargetObject
                    Else
                        mapping.TargetObject = "<ignore>"
                    End If
                Else
                    mapping.TargetObject = "<ignore>"
                End If
                mappings.Add(mapping)
            Next
            ConnectionManagersGridControl.DataSource = mappings
        End If
    End Sub

    ''' <summary>
    ''' Lists "&lt;ignore&gt;" with an empty Value, then each Placeholder Source output column keyed
    ''' by its IdentificationString and labelled by GetColumnDisplayText. Rebuilt only when
    ''' DataSource is empty or reload clears it.
    ''' </summary>
    Private Sub LoadInputColumns(Optional reload As Boolean = False)
        If reload Then
            InputColumnsLookupEdit.DataSource = Nothing
        End If
        Dim items As List(Of ListItem)
        If InputColumnsLookupEdit.DataSource Is Nothing Then
            InputColumnsLookupEdit.Columns.Clear()
            items = New List(Of ListItem)
            items.Add(New ListItem With {.Value = "", .Text = "<ignore>"})
            For Each column As IDTSOutputColumn100 In _placeholderOutput.OutputColumnCollection
                items.Add(New ListItem With {.Value = column.IdentificationString, .Text = GetColumnDisplayText(column)})
            Next
            With InputColumnsLookupEdit
                .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
                .Columns(0).Visible = False
                .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
                .Columns(1).Caption = "Column Name | Data Type (Length)"
                .DisplayMember = "Text"
                .ValueMember = "Value"
                .DataSource = items
            End With
        End If
    End Sub

    ''' <summary>
    ''' The listed types are shown without a length; every other type adds the length in
    ''' parentheses. Example: a DT_WSTR column "Name" of length 50 gives "Name | DT_WSTR (50 )",
    ''' while a DT_I4 column "Id" gives "Id | DT_I4".
    ''' </summary>
    Private Function GetColumnDisplayText(column As IDTSOutputColumn100) As String
        Dim text As String
        Select Case column.DataType
            Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I2,
                 Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4,
                 Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE,
                 Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL,
                 Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I1,
                 Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI1,
                 Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI2,
                 Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI4,
                 Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8,
                 Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI8,
                 Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE,
                 Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME,
                 Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP,
                 Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME2,
                 CType(16521, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType),
                 CType(16522, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType)
                text = column.Name & " | " & column.DataType.ToString()
            Case Else
                text = column.Name & " | " & column.DataType.ToString() & " (" & CStr(column.Length) & " )"
        End Select
        Return text
    End Function

    ''' <summary>
    ''' Offers one row per Terminator Destination input column so the user can rename outputs. When
    ''' the edited component's first output is synchronous, columns whose names match a Placeholder
    ''' Source output column, ignoring case, are left out as pass-through. Example: with placeholder
    ''' column "Id" and terminator columns "Id" and "Score", a synchronous output yields only a
    ''' Score row, and an asynchronous one yields both. Each target defaults to the column's own
    ''' name unless a previous mapping supplies one.
    ''' </summary>
    Private Sub LoadOutputMappings(Optional existingMappings As List(Of SimpleMapping) = Nothing, Optional reload As Boolean = False)
        If reload Then
            OutputGridControl.DataSource = Nothing
        End If
        Dim mappings As List(Of SimpleMapping)
        Dim inputColumn As IDTSInputColumn100
        Dim isPassThrough As Boolean
        If OutputGridControl.DataSource Is Nothing Then
            mappings = New List(Of SimpleMapping)
            For Each inputColumn In _terminatorInput.InputColumnCollection
                isPassThrough = False
                ' A SynchronousInputID of zero means the output is asynchronous; then no column
                ' counts as pass-through.
                If _componentMetaData.OutputCollection(0).SynchronousInputID > 0 Then
                    For Each outputColumn As IDTSOutputColumn100 In _placeholderOutput.OutputColumnCollection
                        If String.Compare(inputColumn.Name, outputColumn.Name, True) = 0 Then
                            isPassThrough = True
                        End If
                    Next
                End If
                If Not isPassThrough Then
                    Dim mapping As New SimpleMapping()
                    If existingMappings IsNot Nothing Then
                        Dim existing As SimpleMapping = FindMappingBySource(existingMappings, inputColumn.Name)
                        If existing IsNot Nothing Then
                            mapping.SourceObject = inputColumn.Name
                            mapping.TargetObject = existing.TargetObject
                        Else
                            mapping.SourceObject = inputColumn.Name
                            mapping.TargetObject = inputColumn.Name
                        End If
                    Else
                        mapping.SourceObject = inputColumn.Name
                        mapping.TargetObject = inputColumn.Name
                    End If
                    mappings.Add(mapping)
                End If
            Next
            OutputGridControl.DataSource = mappings
        End If
    End Sub

    ''' <summary>
    ''' Returns the text between the first "[" and the first "]". Example: "Columns[Amount]" gives
    ''' "Amount". The input must contain both brackets, with "[" first.
    ''' </summary>
    Private Function GetBracketedText(value As String) As String
        Dim openIndex As Integer = value.IndexOf("[", StringComparison.Ordinal)
        Dim closeIndex As Integer = value.IndexOf("]", StringComparison.Ordinal)
        Return value.Substring(openIndex + 1, closeIndex - openIndex - 1)
    End Function

    ''' <summary>
    ''' Splits on "." and takes the third part. Example: "Placeholder
    ''' Source.Outputs[Output].Columns[Amount]" splits into three parts, and the third gives
    ''' "Amount". This assumes no dot appears in the component or output name, since a dot would
    ''' shift the parts.
    ''' </summary>
    Private Function GetColumnNameFromIdentificationString(identificationString As String) As String
        Dim parts As String() = identificationString.Split(New String() {"."}, StringSplitOptions.None)
        Return GetBracketedText(parts(2))
    End Function
End Class
End Namespace
