' Splices a data flow held in a clone package into the main pipeline between an existing
' component's output and input, then repoints a downstream component's lineage references at the
' spliced columns. BuildProtoPackage runs a fixed order: read column correspondences off the
' clone's placeholder source and terminator destination, push variables into the main task, copy
' the other clone components upstream-first, detach the old main-pipe paths, copy the clone paths
' and attach both ends. Every copy registers old ID to new ID in one shared dictionary that later
' copies and attachments look up. A nested context class carries the clone package and the name
' maps.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime

''' <summary>
''' The ID maps and the removed-path set are filled during BuildProtoPackage and nothing here clears
''' them, so a second call on the same instance starts from the first call's entries.
''' _flowOutputsToPlaceholderOutputsMap starts with the pair {0, 0}. Copying a zero reference, such
''' as a SynchronousInputID, ExternalMetadataColumnID or MappedColumnID of 0, therefore looks up 0
''' instead of raising KeyNotFoundException. Every other entry is added with Dictionary.Add, so
''' registering the same old ID twice throws ArgumentException.
''' </summary>
Class DynamicFlowProtoPackageBuilder

    ''' <summary>
    ''' The name of the custom property containing the component type name.
    ''' </summary>
    Private Const USER_COMPONENT_TYPE_NAME_PROPERTY As String = "UserComponentTypeName"

#Region "DF Hack"

    ''' <summary>
    ''' Maps the IDs of copied objects to the IDs of their copies in the main pipeline.
    ''' </summary>
    ''' <remarks>
    ''' Key: Original object ID.
    ''' Value: Copied object ID.
    ''' </remarks>
    Private ReadOnly _flowOutputsToPlaceholderOutputsMap As New Dictionary(Of Integer, Integer)() From {{0, 0}}

    ''' <summary>
    ''' Maps copied output column IDs to the IDs of the new output columns.
    ''' </summary>
    ''' <remarks>
    ''' Key: Original output column ID.
    ''' Value: New output column ID.
    ''' </remarks>
    Private ReadOnly _componentOutputsToFlowInputsMap As New Dictionary(Of Integer, Integer)() From {{0, 0}}

    ''' <summary>
    ''' Maps clone flow column IDs to the component's output column IDs.
    ''' </summary>
    Private ReadOnly _flowOutputsMap As New Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Maps flow output column names to lineage IDs.
    ''' </summary>
    Private ReadOnly _flowOutputsMapOut As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Maps input column identification strings to cloned column IDs.
    ''' </summary>
    Private ReadOnly _flowInputsMap As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' A list of removed paths.
    ''' </summary>
    Private ReadOnly _removedPaths As HashSet(Of Integer) = New HashSet(Of Integer)

    ''' <summary>
    ''' Names of the custom properties that hold lineage IDs.
    ''' </summary>
    Private ReadOnly _specialColumnCustomPropertyNames As HashSet(Of String)

    ''' <summary>
    ''' Maps the dynamic flow component's output lineage IDs to cloned flow column names.
    ''' </summary>
    Private _flowOutputColumnIndexToComponentOutputColumnNameMap As Dictionary(Of Integer, String)
#End Region


#Region "Member Variables and Constructor"

    ''' <summary>
    ''' The root package that contains our clone flow.
    ''' </summary>
    Private ReadOnly _package As Package

    ''' <summary>
    ''' The task that hosts the main pipeline.
    ''' </summary>
    Private ReadOnly _task As TaskHost

    ''' <summary>
    ''' The main pipeline that the component resides in.
    ''' </summary>
    Private ReadOnly _mainPipe As MainPipe

    ''' <summary>
    ''' The last component of the cloned flow.
    ''' </summary>
    Private _clonedFlowOutput As IDTSComponentMetaData100

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DynamicFlowProtoPackageBuilder"/> class.
    ''' </summary>
    ''' <param name="package">
    ''' The package.
    ''' </param>
    ''' <param name="task">
    ''' The parent task.
    ''' </param>
    Friend Sub New(ByVal package As Package, ByVal task As TaskHost)
        _package = package
        _task = task
        ' _mainPipe is Nothing when the task host does not wrap a data flow pipeline, and every
        ' later step dereferences it.
        _mainPipe = TryCast(_task.InnerObject, MainPipe)
        ' The names are stored upper-case because lookups call ToUpperInvariant on a property's
        ' name before testing membership, so a property named OutputLineageId matches.
        _specialColumnCustomPropertyNames = New HashSet(Of String)(New String() {"OUTPUTLINEAGEID", "OUTPUTCOLUMNLINEAGEID"})
    End Sub

    ''' <summary>
    ''' This class ID identifies both the placeholder source and the terminator destination; the two
    ''' are told apart only by their UserComponentTypeName custom property.
    ''' </summary>
    Public Shared ReadOnly Property PlaceholderSourceId() As String
        Get
            Return "{8DC69D45-2AD5-40C6-AAEC-25722F92D6FC}"
        End Get
    End Property

    ''' <summary>
    ''' Matched against UserComponentTypeName by case-insensitive equality or containment in
    ''' IsDynamicFlowComponent.
    ''' </summary>
    Public Shared ReadOnly Property PlaceholderSourceTypeName() As String
        Get
            Return "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource"
        End Get
    End Property

    ''' <summary>
    ''' Returns the same text as PlaceholderSourceTypeName.
    ''' </summary>
    Public Shared ReadOnly Property PlaceholderSourceUserComponentTypeName() As String
        Get
            Return "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Links the clone's placeholder source columns to the main component's output columns and
    ''' finds where the placeholder feeds the clone flow. For each placeholder output column named
    ''' by a key of flowInputs, the map records the placeholder column ID against the matching
    ''' column ID on sourceOutput. When sourceOutput lacks the column, it records a lineage ID from
    ''' the virtual input downstream of the main component instead. Returns the input at the end of
    ''' the placeholder's path and writes that path's ID to outputsToPlaceholderOutputsMapKey, or 0
    ''' if there is none.
    ''' </summary>
    Private Function GetFlowInputMetadata(pipeline As MainPipe, sourceOutput As IDTSOutput100, flowInputs As IDictionary(Of String, String),
                              ByRef outputsToPlaceholderOutputsMapKey As Integer) As IDTSInput100
        Dim outputColumnName As String
        Dim flowInput As IDTSInput100 = Nothing

        ' An empty result throws below; with several placeholders, each is processed in collection
        ' order.
        Dim inlineQueryAdjacentSources As List(Of IDTSComponentMetaData100) =
            LookupDynamicFlowComponents(pipeline, PlaceholderSourceId, PlaceholderSourceTypeName).ToList()

        If inlineQueryAdjacentSources.Count = 0 Then
            Throw New ArgumentException("Could not find Placeholder source", "dynamicFlow")
        End If

        For Each inlineQueryAdjacentSource In inlineQueryAdjacentSources
            ' Only the first output of each placeholder is read.
            Dim inlineQueryAdjacentSourceOutput As IDTSOutput100 = inlineQueryAdjacentSource.OutputCollection.Item(0)
            For Each outputColumn As IDTSOutputColumn100 In inlineQueryAdjacentSourceOutput.OutputColumnCollection
                outputColumnName = Nothing
                ' flowInputs is keyed by placeholder column identification strings; its values are
                ' identification strings of columns on the main component's output.
                If flowInputs.TryGetValue(outputColumn.IdentificationString, outputColumnName) Then
                    Dim column As IDTSObject100 = FindColumnByName(sourceOutput.OutputColumnCollection, outputColumnName)
                    If column Is Nothing Then
                        'Could not find the column on the source output; look at the input it feeds.
                        Dim pathConnectedtoPlaceholderSrcOutput As IDTSPath100 =
                                              DirectCast(_mainPipe.PathCollection, IEnumerable).OfType(Of IDTSPath100)().
                                                  FirstOrDefault(Function(p) p.StartPoint.Component.IdentificationString = sourceOutput.Component.IdentificationString)
                        Dim PlaceHolderflowInput As IDTSInput100 = If(pathConnectedtoPlaceholderSrcOutput IsNot Nothing,
                                                         pathConnectedtoPlaceholderSrcOutput.EndPoint, Nothing)
                        If PlaceHolderflowInput IsNot Nothing Then
                            Dim placeholderVirtualInput = PlaceHolderflowInput.GetVirtualInput()
                            ' This lookup matches identification string or plain name, ignoring
                            ' case, so a column name alone can resolve it.
                            Dim placeholderCol As IDTSVirtualInputColumn100 = FindColumnByName(placeholderVirtualInput.VirtualInputColumnCollection, outputColumnName)
                            If placeholderCol IsNot Nothing Then
                                ' The value stored here is a lineage ID, while the branch below
                                ' stores an object ID.
                                _flowOutputsToPlaceholderOutputsMap.Add(outputColumn.ID, placeholderCol.LineageID)
                            End If
                        End If
                    Else
                        _flowOutputsToPlaceholderOutputsMap.Add(outputColumn.ID, column.ID)
                    End If
                End If
            Next

            ' The path ID is reset for each placeholder, so it reflects only the last one, while
            ' the returned input keeps the last path found across all of them.
            outputsToPlaceholderOutputsMapKey = 0
            ' If several paths start at the placeholder output, the last one in PathCollection
            ' order wins.
            For Each path As IDTSPath100 In pipeline.PathCollection
                If path.StartPoint.ID = inlineQueryAdjacentSourceOutput.ID Then
                    flowInput = path.EndPoint
                    outputsToPlaceholderOutputsMapKey = path.ID
                End If
            Next
        Next

        Return flowInput
    End Function

    ''' <summary>
    ''' Links the clone's terminator destination columns to the main component's input columns, then
    ''' detaches and deletes each terminator from the clone pipeline. Unused virtual columns are
    ''' matched through flowOutputs after their lineage number is normalised. Used input columns are
    ''' matched by identification string and must exist on inlineQueryFlowInput, as used or virtual
    ''' columns, or an exception is thrown. Returns the clone output that fed the terminator, the
    ''' last output of the clone flow; with several terminators, the last path found wins.
    ''' </summary>
    Private Function GetFlowOutputMetadata(pipeline As MainPipe, inlineQueryFlowInput As IDTSInput100,
                                 flowOutputs As IDictionary(Of String, String)) As IDTSOutput100
        Dim flowOutput As IDTSOutput100 = Nothing
        ' Terminators share the placeholder's class ID and are picked out by their type name.
        Dim terminatorDestinations As List(Of IDTSComponentMetaData100) =
            LookupDynamicFlowComponents(pipeline, PlaceholderSourceId, "ZENMEFEN.TaskFactory.TerminatorDestination.TerminatorDestination").ToList()

        If terminatorDestinations.Count = 0 Then
            Throw New ArgumentException("Could not find Terminator Destination", "dynamicFlow")
        End If

        For Each terminatorDestination As IDTSComponentMetaData100 In terminatorDestinations
            ' Only the first input of each terminator is read.
            Dim flowInput As IDTSInput100 = terminatorDestination.InputCollection(0)
            For Each flowInputColumn As IDTSVirtualInputColumn100 In
                flowInput.GetVirtualInput().VirtualInputColumnCollection

                Dim inputColumn As IDTSInputColumn100 = Nothing
                Try
                    ' GetInputColumnByLineageID throws when the lineage is not among the used
                    ' columns; the empty Catch turns that into Nothing, so only unused virtual
                    ' columns continue to the lookup below.
                    inputColumn = flowInput.InputColumnCollection.GetInputColumnByLineageID(flowInputColumn.LineageID)
                Catch
                End Try

                If inputColumn Is Nothing Then
                    ' We don't have inputColumn - check if it is on the output collection
                    Dim placeHolderColumnName As String = Nothing
                    ' The regex replaces every parenthesised integer in the identification string
                    ' with the column's actual lineage ID before the lookup; a string ending
                    ' "(-1)" on a column with lineage 57 is looked up ending "(57)". flowOutputs
                    ' keys must use that form.
                    If flowOutputs.TryGetValue(Regex.Replace(flowInputColumn.IdentificationString, "\(\-?[0-9]+\)",
                                                              "(" & flowInputColumn.LineageID & ")"), placeHolderColumnName) Then

                        Dim col = FindColumnByName(inlineQueryFlowInput.InputColumnCollection, placeHolderColumnName)
                        If col IsNot Nothing Then
                            ' The key is the main input column's ID and the value the clone's
                            ' lineage ID; the name map records the same lineage under the main
                            ' column's identification string.
                            _flowOutputsToPlaceholderOutputsMap.Add(col.ID, flowInputColumn.LineageID)
                            _flowOutputsMapOut.Add(placeHolderColumnName, flowInputColumn.LineageID)
                        End If
                    End If
                End If
            Next

            For Each flowInputOutputColumn As IDTSInputColumn100 In flowInput.InputColumnCollection
                Dim flowOutputColumnName As String = Nothing
                ' Used columns are looked up by their identification string unchanged.
                If flowOutputs.TryGetValue(flowInputOutputColumn.IdentificationString, flowOutputColumnName) Then
                    Dim col = FindColumnByName(inlineQueryFlowInput.InputColumnCollection, flowOutputColumnName)
                    Dim virtualColumn As IDTSVirtualInputColumn100 = Nothing
                    If col Is Nothing Then
                        virtualColumn = FindColumnByName(inlineQueryFlowInput.GetVirtualInput().VirtualInputColumnCollection, flowOutputColumnName)
                    End If

                    ' Reaching here means the key mapped to a name that neither the used nor the
                    ' virtual input columns of the main component carry.
                    If col Is Nothing AndAlso virtualColumn Is Nothing Then
                        Throw New Exception("Could not locate column " & flowOutputColumnName & _
                            " on the virtual or used inputs on " & inlineQueryFlowInput.Name)
                    End If

                    ' A used column's object ID is preferred; otherwise the virtual column's ID is
                    ' stored.
                    Dim columnId As Integer = If(col IsNot Nothing, col.ID, virtualColumn.ID)
                    _flowOutputsToPlaceholderOutputsMap.Add(flowInputOutputColumn.ID, columnId)
                    _flowOutputsMapOut.Add(flowOutputColumnName, flowInputOutputColumn.LineageID)
                End If
            Next

            ' Find terminator destination's "feed" path, so we can disconnect it.
            Dim pathId As Integer = 0
            ' The last matching path wins; flowOutput keeps its value from an earlier terminator
            ' when no path feeds this one.
            For Each path As IDTSPath100 In pipeline.PathCollection
                If path.EndPoint.ID = flowInput.ID Then
                    flowOutput = path.StartPoint
                    pathId = path.ID
                End If
            Next

            ' pathId stays 0 when no path feeds the terminator, and then nothing is removed. A
            ' removed ID is recorded in _removedPaths, which CopyPaths consults.
            If pathId > 0 Then
                pipeline.PathCollection.RemoveObjectByID(pathId)
                _removedPaths.Add(pathId)
            End If

            ' Remove the terminator destination from the pipeline.
            pipeline.ComponentMetaDataCollection.RemoveObjectByID(terminatorDestination.ID)
        Next

        Return flowOutput
    End Function

    ''' <summary>
    ''' Builds a proto package (without connections to other components).
    ''' </summary>
    ''' <returns>
    ''' The package.
    ''' </returns>
    Friend Function BuildProtoPackage(ByVal context As ProtoPackageContext) As Package
        ' Before any copying, component events on the main pipe are routed to a sink that discards
        ' them, so messages raised while objects are added, attached and validated produce no
        ' output.
        Dim events = New PipelineComponentEvents()
        _mainPipe.Events = DtsConvert.GetExtendedInterface(events)

        Dim placeHolderId As Integer
        Dim flowInput As IDTSInput100
        Dim flowOutput As IDTSOutput100
        Dim flowInputComponent As IDTSComponentMetaData100
        Dim flowInputComponentId As Integer
        Dim flowSrc As IDTSComponentMetaData100
        Dim flowSrcID As Integer
        Dim flowDestId As Integer
        Dim flowOutputId As Integer
        Dim componentInput As IDTSInput100
        Dim componentOutput As IDTSOutput100
        Dim outputColumnName As String

        ' The order below matters. Column correspondences are read and the terminator is removed
        ' before any component is copied. Components are copied before their paths, and paths are
        ' attached only once every endpoint has a copy registered in the ID map. The downstream
        ' rewrite comes last because it reads the finished connections.
        Try
            ' Builds _flowOutputsMap first: for each main output column, the flowInputs key whose
            ' value names that column, compared case-insensitively, is resolved to a clone column
            ' ID. ReplaceWithCopiedID later uses this pairing for #n tokens.
            For Each column As IDTSOutputColumn100 In context.ComponentOutput.OutputColumnCollection
                outputColumnName =
                    context.FlowInputs.
                        Where(Function(kvP) String.Compare(kvP.Value, column.IdentificationString, StringComparison.InvariantCultureIgnoreCase) = 0).
                        Select(Function(kvP) kvP.Key).
                        FirstOrDefault()
                If Not String.IsNullOrWhiteSpace(outputColumnName) Then
                    ' Keys must be distinct; an unresolved path yields -1 and takes that key.
                    _flowOutputsMap.Add(GetCustomOutputPropertyColumnID(context.ClonePipeline, outputColumnName, False), column.ID)
                End If
            Next

            ' placeHolderId receives the clone path from the placeholder into the flow;
            ' ClearDesignerComponents removes that path only when the ID is above 0.
            placeHolderId = 0
            flowInput = GetFlowInputMetadata(context.ClonePipeline, context.ComponentOutput, context.FlowInputs, placeHolderId)
            ' This step removes the terminator from the clone pipeline, which must happen before
            ' the components are copied below.
            flowOutput = GetFlowOutputMetadata(context.ClonePipeline, context.ComponentInput, context.FlowOutputs)
            ' The main component's input and output IDs are captured now. After their paths are
            ' detached, they are looked up again by these IDs, falling back to the first
            ' unattached one.
            flowInputComponent = If(context.ComponentInput IsNot Nothing, context.ComponentInput.Component, Nothing)
            flowInputComponentId = If(context.ComponentInput IsNot Nothing, context.ComponentInput.ID, 0)
            flowSrc = If(context.ComponentOutput IsNot Nothing, context.ComponentOutput.Component, Nothing)
            flowSrcID = If(context.ComponentOutput IsNot Nothing, context.ComponentOutput.ID, 0)
            ' flowDestId and flowOutputId are clone IDs, with 0 standing for none found;
            ' AttachComponent later translates them through the ID map to the copies in the main
            ' pipe.
            flowDestId = If(flowInput IsNot Nothing, flowInput.ID, 0)
            flowOutputId = If(flowOutput IsNot Nothing, flowOutput.ID, 0)

            'Push the clone flow's variables into the primary package
            AssignReEngineeredPackageVariables(context)

            'Move the physical flow into the designer area on the current package
            For Each relatedSrc As IDTSComponentMetaData100 In
                    RecursePipeline(context.ClonePipeline.ComponentMetaDataCollection, context.ClonePipeline.PathCollection)
                ' Every component is copied except those with the placeholder class ID whose type
                ' name contains the placeholder or terminator type name. A placeholder-class
                ' component lacking the type property is still copied.
                If String.Compare(relatedSrc.ComponentClassID, PlaceholderSourceId, StringComparison.InvariantCultureIgnoreCase) <> 0 OrElse
                   relatedSrc.CustomPropertyCollection Is Nothing OrElse
                   relatedSrc.CustomPropertyCollection(USER_COMPONENT_TYPE_NAME_PROPERTY) Is Nothing OrElse
                   relatedSrc.CustomPropertyCollection(USER_COMPONENT_TYPE_NAME_PROPERTY).Value Is Nothing OrElse
                   (Not relatedSrc.CustomPropertyCollection(USER_COMPONENT_TYPE_NAME_PROPERTY).Value.ToString().ToUpperInvariant().Contains(PlaceholderSourceTypeName.ToUpperInvariant()) AndAlso
                    Not relatedSrc.CustomPropertyCollection(USER_COMPONENT_TYPE_NAME_PROPERTY).Value.ToString().ToUpperInvariant().Contains("ZENMEFEN.TaskFactory.TerminatorDestination.TerminatorDestination".ToUpperInvariant())) Then
                    ' Components arrive upstream first, so each input column's lineage lookup
                    ' finds the copied upstream output column already registered.
                    AttachDynamicFlowComponent(context, _mainPipe, relatedSrc)
                End If
            Next

            ' Remove the placeholder source and detach the component's paths from the main pipe.
            ClearDesignerComponents(context, placeHolderId)

            ' Re-resolved after ClearDesignerComponents detached their paths, by captured ID first
            ' and then by the first unattached one.
            componentInput = FindComponentInput(flowInputComponent, flowInputComponentId)
            componentOutput = FindComponentOutput(flowSrc, flowSrcID)

            ' Connects the main component's output to the copy of the clone input that the
            ' placeholder fed; the ID map holds that input only because the component copies ran
            ' first.
            AttachComponent(componentOutput, flowDestId)
            ' Internal clone paths are copied between the two end attachments; removed ones are
            ' skipped.
            CopyPaths(context)
            ' Connects the copy of the clone output that fed the terminator to the main
            ' component's input.
            AttachComponent(componentInput, flowOutputId)

            ' Runs once the whole spliced chain is connected, since it reads the path into the
            ' downstream component's first input.
            UpdateDownstreamComponents(context)
            Return _package
        Catch ex As Exception
            ' The exception is rethrown as it is; nothing is rolled back, so the main pipe keeps
            ' whatever components and paths were already added.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Removes the clone placeholder and its outgoing path, then detaches the main component from
    ''' whatever its output fed and whatever fed its input, recording every removed path ID. Only
    ''' the first placeholder found is removed. Expects context.ComponentOutput and
    ''' context.ComponentInput to be set.
    ''' </summary>
    Private Sub ClearDesignerComponents(context As ProtoPackageContext, ByVal placeHolderId As Integer)
        If placeHolderId > 0 Then
            context.ClonePipeline.PathCollection.RemoveObjectByID(placeHolderId)
            _removedPaths.Add(placeHolderId)
            Dim placeholderSources As List(Of IDTSComponentMetaData100) =
                LookupDynamicFlowComponents(context.ClonePipeline, PlaceholderSourceId, PlaceholderSourceTypeName).ToList()
            context.ClonePipeline.ComponentMetaDataCollection.RemoveObjectByID(placeholderSources(0).ID)
        End If
        If context.ComponentOutput.IsAttached Then
            ' Only the first path leaving the output is removed.
            Dim holdPath As IDTSPath100 = DirectCast(_mainPipe.PathCollection, IEnumerable).Cast(Of IDTSPath100)().
                FirstOrDefault(Function(p) p.StartPoint.ID = context.ComponentOutput.ID)
            If holdPath IsNot Nothing Then
                _mainPipe.PathCollection.RemoveObjectByID(holdPath.ID)
                _removedPaths.Add(holdPath.ID)
            End If
        End If
        If context.ComponentInput.IsAttached Then
            Dim outPath As IDTSPath100 = DirectCast(_mainPipe.PathCollection, IEnumerable).Cast(Of IDTSPath100)().
                FirstOrDefault(Function(p) p.EndPoint.ID = context.ComponentInput.ID)
            If outPath IsNot Nothing Then
                _mainPipe.PathCollection.RemoveObjectByID(outPath.ID)
                _removedPaths.Add(outPath.ID)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the input with the captured ID, else the component's first unattached input, else
    ''' Nothing, which is also returned for a null component. Columns whose identification string is
    ''' a key of _flowInputsMap get their LineageID replaced by the copy ID mapped from the cloned
    ''' column ID; an unregistered cloned ID raises KeyNotFoundException.
    ''' </summary>
    Private Function FindComponentInput(component As IDTSComponentMetaData100, inputId As Integer) As IDTSInput100
        Dim input As IDTSInput100 = Nothing
        If component IsNot Nothing Then
            input = component.InputCollection.OfType(Of IDTSInput100)().FirstOrDefault(Function(i) i.ID = inputId)
            If input Is Nothing Then
                input = component.InputCollection.OfType(Of IDTSInput100)().FirstOrDefault(Function(i) Not i.IsAttached)
            End If
        End If

        If input IsNot Nothing Then
            If input.InputColumnCollection.Count > 0 Then
                For Each column As IDTSInputColumn100 In input.InputColumnCollection
                    Dim clonedColumnId As Integer
                    If _flowInputsMap.TryGetValue(column.IdentificationString, clonedColumnId) Then
                        column.LineageID = _flowOutputsToPlaceholderOutputsMap(clonedColumnId)
                    End If
                Next
            End If
        End If
        Return input
    End Function

    ''' <summary>
    ''' Paths are copied in the clone's PathCollection order; each CopyPath needs both of its
    ''' endpoints already copied into the main pipe.
    ''' </summary>
    Private Sub CopyPaths(context As ProtoPackageContext)
        For Each path As IDTSPath100 In context.ClonePipeline.PathCollection
            If Not _removedPaths.Contains(path.ID) Then
                CopyPath(_mainPipe, path)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Attaches the main-pipe copy of a clone output, found by translating flowOutputId through the
    ''' ID map, to the given main input. An ID that is not in the map raises KeyNotFoundException.
    ''' </summary>
    Private Sub AttachComponent(flowInputComponent As IDTSInput100, flowOutputId As Integer)
        Dim path As IDTSPath100 = _mainPipe.PathCollection.[New]()
        Dim placeHolder As IDTSOutput100 = TryCast(_mainPipe.GetObjectByID(_flowOutputsToPlaceholderOutputsMap(flowOutputId)), IDTSOutput100)
        path.AttachPathAndPropagateNotifications(placeHolder, flowInputComponent)
    End Sub

    ''' <summary>
    ''' Mirror of FindComponentInput for outputs: captured ID first, then the first unattached
    ''' output, with the same _flowInputsMap lineage rewrite on the output columns.
    ''' </summary>
    Private Function FindComponentOutput(component As IDTSComponentMetaData100, outputId As Integer) As IDTSOutput100
        Dim output As IDTSOutput100 = Nothing
        If component IsNot Nothing Then
            output = component.OutputCollection.OfType(Of IDTSOutput100)().FirstOrDefault(Function(o) o.ID = outputId)
            If output Is Nothing Then
                output = component.OutputCollection.OfType(Of IDTSOutput100)().FirstOrDefault(Function(o) Not o.IsAttached)
            End If
        End If

        If output IsNot Nothing Then
            If output.OutputColumnCollection.Count > 0 Then
                For Each column As IDTSOutputColumn100 In output.OutputColumnCollection
                    Dim clonedColumnId As Integer
                    If _flowInputsMap.TryGetValue(column.IdentificationString, clonedColumnId) Then
                        column.LineageID = _flowOutputsToPlaceholderOutputsMap(clonedColumnId)
                    End If
                Next
            End If
        End If
        Return output
    End Function

    ''' <summary>
    ''' Attaches the main component's output to the copy of the clone input with ID flowInputId. The
    ''' target component's input count is taken first because the attach can add inputs to it. When
    ''' the count grows, every dangling input except the first is deleted afterwards. Deletion runs
    ''' from a separate list so the collection is not changed while it is enumerated.
    ''' </summary>
    Private Sub AttachComponent(newHolderOutput As IDTSOutput100, ByVal flowInputId As Integer)

        Dim path As IDTSPath100 = _mainPipe.PathCollection.[New]()
        Dim flowInputComponent As IDTSInput100 = _
            TryCast(_mainPipe.GetObjectByID(_flowOutputsToPlaceholderOutputsMap(flowInputId)), IDTSInput100)

        Dim flowInputComponentId2 As Integer = flowInputComponent.Component.InputCollection.Count

        path.AttachPathAndPropagateNotifications(newHolderOutput, flowInputComponent)
        ' For example, a target that ends with three dangling inputs keeps only the first of them,
        ' plus any attached ones.
        If flowInputComponent.Component.InputCollection.Count > flowInputComponentId2 Then
            Dim comp As IDTSComponentMetaData100 = flowInputComponent.Component
            Dim RemoveInArray As New List(Of IDTSInput100)()
            ' compare then add only for after so the Index is same as the One being Iterated over in the For next 
            Dim first As Boolean = False
            For Each inputCol As IDTSInput100 In comp.InputCollection
                'remove the first input because this is from the originating DF
                If inputCol.Dangling Then
                    If Not first Then
                        first = True
                    Else
                        RemoveInArray.Add(inputCol)
                    End If
                End If
            Next

            For Each removeInput As IDTSInput100 In RemoveInArray
                comp.InputCollection.RemoveObjectByID(removeInput.ID)
            Next

        End If

    End Sub

#Region "Custom Property Logic"

    ''' <summary>
    ''' Reassigns the latest cloned component IDs to all custom property collections.
    ''' </summary>
    ''' <param name="propertyCollection">Collection of custom properties to update.</param>
    ''' <remarks>
    ''' Will work as long as custom property values are represented as strings delimited with hashes.
    ''' Also handles property values represented as type Int32.
    ''' </remarks>
    Private Sub UpdateCustomPropertyCollection(ByVal propertyCollection As IDTSCustomPropertyCollection100)

        ' Only properties flagged ContainsID are changed. Integer values are treated as lineage
        ' IDs of the dynamic flow component's output and redirected to the matching column on
        ' _clonedFlowOutput; text values have each #n token redirected the same way. Requires
        ' MapDynamicFlowOutputColumns to have run.
        For Each property1 As IDTSCustomProperty100 In propertyCollection
            Dim inputColumnAlias As String = String.Empty

            If property1.ContainsID Then
                If TypeOf property1.Value Is Int32 Then
                    Dim customPropertyOutputId As Int32 = DirectCast(property1.Value, Integer)

                    ' The mapped alias is an identification string. If it carries a number in
                    ' parentheses, that number becomes the value directly, so alias "X(57)" yields
                    ' 57. Otherwise the alias is looked up as an output column and then as a
                    ' virtual input column.
                    If _flowOutputColumnIndexToComponentOutputColumnNameMap.TryGetValue(customPropertyOutputId, inputColumnAlias) Then
                        Dim lineageID As Integer = GetLineageIdFromName(inputColumnAlias)
                        ' -1 means the alias holds no parenthesised number.
                        If lineageID = -1 Then
                            Dim outputColumn = FindColumnByName(_clonedFlowOutput.OutputCollection(0).OutputColumnCollection, inputColumnAlias)
                            If outputColumn IsNot Nothing Then
                                lineageID = outputColumn.LineageID
                            Else
                                'Second Try
                                Dim out = FindVirtualColumn(_clonedFlowOutput.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection, inputColumnAlias, True)
                                If out IsNot Nothing Then
                                    lineageID = out.LineageID
                                End If
                            End If
                        End If
                        ' When the alias is found but no column resolves it, -1 is written;
                        ' properties whose value is not a key of the map keep their value.
                        property1.Value = lineageID
                    End If
                Else
                    property1.Value = ReplaceHashtaggedValuesWithNewComponentIDs(property1.Value.ToString())
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the component at the end of the first main-pipe path leaving output, or Nothing when
    ''' none leaves it; further paths from the same output are ignored.
    ''' </summary>
    Private Function GetClonedFlowOutputDataflowComponent(ByVal output As IDTSOutput100) As IDTSComponentMetaData100
        Dim clonedFlowOutputDataflowComponent As IDTSComponentMetaData100

        For Each currentPath As IDTSPath100 In _mainPipe.PathCollection
            If currentPath.StartPoint.ID = output.ID Then
                clonedFlowOutputDataflowComponent = currentPath.EndPoint.Component
                Return clonedFlowOutputDataflowComponent
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Rewrites lineage references in the component's own, input and output properties and in its
    ''' input column lineage IDs, then recurses into the component fed by each output. The chain
    ''' below the downstream component is thus processed depth first. A component reached along more
    ''' than one route is processed once per arrival.
    ''' </summary>
    Private Sub CopyComponentProperties(ByVal component As IDTSComponentMetaData100)
        UpdateCustomPropertyCollection(component.CustomPropertyCollection)
        'update custom properties for input and output(s)
        CopyInputsInternal(component)

        For Each output As IDTSOutput100 In component.OutputCollection

            UpdateCustomPropertyCollection(output.CustomPropertyCollection)

            For Each column As IDTSOutputColumn100 In output.OutputColumnCollection
                UpdateCustomPropertyCollection(column.CustomPropertyCollection)
            Next

            Dim comp As IDTSComponentMetaData100 = GetClonedFlowOutputDataflowComponent(output)
            If comp IsNot Nothing Then CopyComponentProperties(comp)
        Next
    End Sub

    ''' <summary>
    ''' For each input column whose lineage is a key of the map, the column is moved onto the
    ''' matching column of _clonedFlowOutput. The first candidate is an output column of its first
    ''' output with that identification string, the second a virtual column of its first input
    ''' matched by lineage. Columns with no match keep their lineage, and column properties are
    ''' updated after the change.
    ''' </summary>
    Private Sub CopyInputsInternal(ByVal component As IDTSComponentMetaData100)
        If component.InputCollection.Count > 0 Then
            For Each input As IDTSInput100 In component.InputCollection

                UpdateCustomPropertyCollection(input.CustomPropertyCollection)

                For Each column As IDTSInputColumn100 In input.InputColumnCollection

                    ' Find the matching column on the cloned flow output.
                    Dim columnName As String = String.Empty

                    If _flowOutputColumnIndexToComponentOutputColumnNameMap.TryGetValue(column.LineageID, columnName) Then
                        Dim flowSourceCol As IDTSOutputColumn100 = FindColumnByName(_clonedFlowOutput.OutputCollection(0).OutputColumnCollection, columnName)
                        If flowSourceCol IsNot Nothing Then
                            column.LineageID = flowSourceCol.LineageID
                        Else
                            Dim flowCol As IDTSVirtualInputColumn100 = FindVirtualColumn(_clonedFlowOutput.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection, columnName, True)
                            If flowCol IsNot Nothing Then
                                column.LineageID = flowCol.LineageID
                            End If
                        End If
                    End If
                    UpdateCustomPropertyCollection(column.CustomPropertyCollection)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Maps each output column of the dynamic flow component to a column of _clonedFlowOutput with
    ''' the same name, or with the name in the column's OutputColumnName property. Per output,
    ''' candidates are tried as output column, then virtual input column, then both again by
    ''' OutputColumnName. The first hit adds the entry and ends the search, so each lineage ID is
    ''' added at most once. Unmatched columns get no entry, and references to them are left as they
    ''' are.
    ''' </summary>
    Private Sub MapDynamicFlowOutputColumns(ByVal context As ProtoPackageContext)
        Dim columnMap As New Dictionary(Of Integer, String)()

        For Each column As IDTSOutputColumn100 In context.DynamicFlowComponent.OutputCollection(0).OutputColumnCollection
            For Each output As IDTSOutput100 In _clonedFlowOutput.OutputCollection
                Dim outputColumn As IDTSOutputColumn100 = DynamicFlowHelper.FindColumnByName(output.OutputColumnCollection, column.Name)
                If outputColumn IsNot Nothing Then
                    columnMap.Add(column.LineageID, outputColumn.IdentificationString)
                    Exit For
                End If

                ' The virtual input lookup does not depend on output, so with several outputs it
                ' is repeated for each.
                Dim virtualColumn As IDTSVirtualInputColumn100 = DynamicFlowHelper.FindColumnByName(_clonedFlowOutput.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection, column.Name)
                If virtualColumn IsNot Nothing Then
                    ' Any parenthesised integer in the virtual column's identification string is
                    ' replaced with its lineage ID, so "(-1)" becomes "(57)" for lineage 57, and
                    ' GetLineageIdFromName can later read that lineage back from the stored
                    ' string.
                    columnMap.Add(column.LineageID, Regex.Replace(virtualColumn.IdentificationString, "\(\-?[0-9]+\)", "(" & virtualColumn.LineageID & ")"))
                    Exit For
                End If

                Dim outputColumnNameProperty As IDTSCustomProperty100
                Dim columnProperties As IDTSCustomPropertyCollection100 = column.CustomPropertyCollection
                outputColumnNameProperty = SharedMethods.GetCustomPropertyInCollection(columnProperties, "OutputColumnName")
                If outputColumnNameProperty IsNot Nothing Then
                    ' An empty OutputColumnName is ignored.
                    If outputColumnNameProperty.Value.ToString().Length > 0 Then
                        outputColumn = DynamicFlowHelper.FindColumnByName(output.OutputColumnCollection, outputColumnNameProperty.Value.ToString())
                        If outputColumn IsNot Nothing Then
                            columnMap.Add(column.LineageID, outputColumn.IdentificationString)
                            Exit For
                        End If

                        virtualColumn = DynamicFlowHelper.FindColumnByName(_clonedFlowOutput.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection, outputColumnNameProperty.Value.ToString())
                        If virtualColumn IsNot Nothing Then
                            columnMap.Add(column.LineageID, Regex.Replace(virtualColumn.IdentificationString, "\(\-?[0-9]+\)", "(" & virtualColumn.LineageID & ")"))
                            Exit For
                        End If
                    End If
                End If
            Next
        Next

        ' The field is replaced as a whole, so entries from an earlier call do not survive.
        _flowOutputColumnIndexToComponentOutputColumnNameMap = columnMap
    End Sub

    ''' <summary>
    ''' Finds the component now feeding the downstream component's first input in the main pipe and
    ''' stores it as _clonedFlowOutput, then builds the column map and rewrites the downstream
    ''' references. If no such path exists, _clonedFlowOutput keeps its previous value, which is
    ''' Nothing on a first build.
    ''' </summary>
    Private Sub UpdateDownstreamComponents(ByVal context As ProtoPackageContext)
        For Each component As IDTSComponentMetaData100 In _mainPipe.ComponentMetaDataCollection
            If component.ID = context.DownstreamComponent.ID Then
                For Each path As IDTSPath100 In _mainPipe.PathCollection
                    ' Only the first input of the downstream component is examined.
                    If path.EndPoint.ID = component.InputCollection(0).ID Then
                        _clonedFlowOutput = path.StartPoint.Component
                    End If
                Next
            End If
        Next

        MapDynamicFlowOutputColumns(context)
        CopyComponentProperties(context.DownstreamComponent)
    End Sub

    ''' <summary>
    ''' Each # followed by digits goes through ReplaceWithClonedLineageID; all other text is kept,
    ''' so "#12 + #40" keeps its spacing and operator.
    ''' </summary>
    Private Function ReplaceHashtaggedValuesWithNewComponentIDs(ByVal propertyValue As String) As String
        Dim hashtagPattern As New Regex("\#[0-9]+")
        Return hashtagPattern.Replace(propertyValue, New MatchEvaluator(AddressOf ReplaceWithClonedLineageID))
    End Function

    ''' <summary>
    ''' Resolves #n through the dynamic-flow map to a column on _clonedFlowOutput and returns that
    ''' column's lineage as #m. Unmapped or unresolved IDs come back unchanged: with 12 mapped to an
    ''' output column of lineage 85, "#12" becomes "#85" and an unmapped "#40" stays "#40". A digit
    ''' run beyond Int32 range makes Convert.ToInt32 throw OverflowException.
    ''' </summary>
    Public Function ReplaceWithClonedLineageID(ByVal match As Match) As String
        Dim oldId As Integer = Convert.ToInt32(match.Value.Replace("#", String.Empty))
        Dim columnName As String = Nothing
        Dim lineageID As Integer = oldId

        If _flowOutputColumnIndexToComponentOutputColumnNameMap.TryGetValue(oldId, columnName) Then
            Dim outputColumn As IDTSOutputColumn100 = FindColumnByName(_clonedFlowOutput.OutputCollection(0).OutputColumnCollection, columnName)
            If outputColumn IsNot Nothing Then
                lineageID = outputColumn.LineageID
            Else
                Dim virtualColumn As IDTSVirtualInputColumn100 = FindVirtualColumn(_clonedFlowOutput.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection, columnName, True)
                If virtualColumn IsNot Nothing Then
                    lineageID = virtualColumn.LineageID
                End If
            End If
        End If

        Return String.Format("#{0}", lineageID)
    End Function

    ''' <summary>
    ''' Resolves a dotted path to a column ID in the given pipeline. The first part is the component
    ''' name, and the bracketed names in the second and third parts are the input or output name and
    ''' the column name. "Src.Outputs[Main].Columns[Id]" finds component Src, its output Main and
    ''' column Id. Names compare case-insensitively, and any miss returns -1. A path with fewer than
    ''' three parts raises IndexOutOfRangeException.
    ''' </summary>
    Private Function GetCustomOutputPropertyColumnID(ByVal pipeline As MainPipe, ByVal columnPath As String, ByVal isInput As Boolean) As Integer
        Dim columnId As Integer
        Dim pathParts As String() = columnPath.Split(New String() {"."}, StringSplitOptions.None)
        Dim componentName As String = pathParts(0)
        Dim collectionName As String = GetBracketedName(pathParts(1))
        Dim columnName As String = GetBracketedName(pathParts(2))

        Dim component As IDTSComponentMetaData100 = pipeline.ComponentMetaDataCollection.
            OfType(Of IDTSComponentMetaData100)().
            FirstOrDefault(Function(c) String.Compare(c.Name, componentName, StringComparison.InvariantCultureIgnoreCase) = 0)

        If component Is Nothing Then
            columnId = -1
        ElseIf isInput Then
            Dim input As IDTSInput100 = component.InputCollection.OfType(Of IDTSInput100)().
                FirstOrDefault(Function(i) String.Compare(i.Name, collectionName, StringComparison.InvariantCultureIgnoreCase) = 0)
            If input Is Nothing Then
                columnId = -1
            Else
                Dim inputColumn As IDTSInputColumn100 = input.InputColumnCollection.OfType(Of IDTSInputColumn100)().
                    FirstOrDefault(Function(c) String.Compare(c.Name, columnName, StringComparison.InvariantCultureIgnoreCase) = 0)
                columnId = If(inputColumn Is Nothing, -1, inputColumn.ID)
            End If
        Else
            Dim output As IDTSOutput100 = component.OutputCollection.OfType(Of IDTSOutput100)().
                FirstOrDefault(Function(o) String.Compare(o.Name, collectionName, StringComparison.InvariantCultureIgnoreCase) = 0)
            If output Is Nothing Then
                columnId = -1
            Else
                Dim outputColumn As IDTSOutputColumn100 = output.OutputColumnCollection.OfType(Of IDTSOutputColumn100)().
                    FirstOrDefault(Function(c) String.Compare(c.Name, columnName, StringComparison.InvariantCultureIgnoreCase) = 0)
                columnId = If(outputColumn Is Nothing, -1, outputColumn.ID)
            End If
        End If

        Return columnId
    End Function

    ''' <summary>
    ''' Returns the text between the first "[" and the first "]", so "Columns[Id]" gives "Id".
    ''' Without a "]" the computed length is negative and Substring throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Function GetBracketedName(ByVal value As String) As String
        Dim startIndex As Integer = value.IndexOf("[", StringComparison.Ordinal)
        Dim endIndex As Integer = value.IndexOf("]", StringComparison.Ordinal)
        Return value.Substring(startIndex + 1, endIndex - startIndex - 1)
    End Function

#End Region

#Region "Copy Components"

    ''' <summary>
    ''' Pushes the clone task's variables into the main task. A variable named in VariableNameMap is
    ''' not copied: the whole clone task is serialised, its references to that variable are renamed
    ''' to the mapped main variable, and the result is reloaded into a new pipeline task. That new
    ''' task replaces CloneTaskHost and ClonePipeline. Other user variables outside $Project go to
    ''' PackageCopyHelper.CopyPackageVariablesToPackage with the main task's variables. System
    ''' variables are skipped.
    ''' </summary>
    Private Sub AssignReEngineeredPackageVariables(ByVal context As ProtoPackageContext)
        Dim failedPasses = 0
        ' At most two passes run. A DtsRuntimeException or COMException reloads the clone package
        ' from its file and restarts the loop; if the second pass fails too, the exception is
        ' rethrown.
        While failedPasses < 2
            Try
                ' For Each reads the variables of the task host current at loop start; after
                ' CloneTaskHost is replaced below, later mapped variables reserialise the newest
                ' clone task, so renames accumulate.
                For Each variable As Variable In context.CloneTaskHost.Variables.OfType(Of Variable)()
                    If Not variable.SystemVariable Then
                        If variable.Namespace <> "$Project" Then
                            Dim rootPackageVarName As String = Nothing

                            If context.VariableNameMap.TryGetValue(String.Format("{0}::{1}", variable.Namespace, variable.Name), rootPackageVarName) Then
                                ' The mapped name indexes the main task's variables directly, so
                                ' it must exist there.
                                Dim rootVariable As Variable = _task.Variables(rootPackageVarName)
                                Dim NewOldPackage As XmlDocument
                                Dim nsmgr As XmlNamespaceManager
                                NewOldPackage = New XmlDocument()
                                nsmgr = New XmlNamespaceManager(NewOldPackage.NameTable)
                                nsmgr.AddNamespace("DTS", "www.microsoft.com/SqlServer/Dts")
                                context.CloneTaskHost.SaveToXML(NewOldPackage, Nothing, Nothing)
                                ' The old task is removed from the clone package before the
                                ' replacement is added and rebuilt from the saved XML.
                                context.ClonePackage.Executables.Remove(context.CloneTaskHost.ID)
                                Dim newTask As TaskHost = DirectCast(context.ClonePackage.Executables.Add("SSIS.Pipeline"), TaskHost)

                                Dim packageString As String = NewOldPackage.InnerXml

                                'update the Variable Names when embedded within package
                                Dim quotedNamePattern As Regex = New Regex("\""([a-zA-Z0-9-_]+::)?(" & variable.Name & ")\""")
                                ' Rewrites quoted occurrences and keeps any namespace prefix
                                ' captured as $1: with Count mapped to a main variable named
                                ' RootCount, a quoted User::Count becomes User::RootCount.
                                Dim newPackageString As String = quotedNamePattern.Replace(packageString, """$1" & rootVariable.Name & """")
                                Dim elementTextPattern As Regex = New Regex(">([a-zA-Z0-9-_]+::)?(" & variable.Name & ")<")
                                ' Rewrites the same name where it is the whole text of an element,
                                ' so >Count< becomes >RootCount<.
                                newPackageString = elementTextPattern.Replace(newPackageString, ">$1" & rootVariable.Name & "<")

                                NewOldPackage.InnerXml = newPackageString
                                newTask.LoadFromXML(NewOldPackage, Nothing)
                                ' Later steps read CloneTaskHost and ClonePipeline, so they see
                                ' the renamed copy.
                                context.CloneTaskHost = newTask
                                context.ClonePipeline = DirectCast(newTask.InnerObject, MainPipe)
                            Else
                                Dim NewVar As Variable = PackageCopyHelper.CopyPackageVariablesToPackage(_task.Variables, variable.Name, variable.Namespace, variable.DataType, variable.Value, variable.Description, variable.Expression, Nothing)
                            End If
                        End If
                    End If
                Next
            Catch ex As DtsRuntimeException
                ' On the first failure the clone package is reloaded from its file and the pass
                ' restarts from the first variable; a second failure is rethrown.
                failedPasses = failedPasses + 1
                If failedPasses >= 2 Then Throw
                context.ReloadPackage()
                Continue While
            Catch ex As COMException
                failedPasses = failedPasses + 1
                If failedPasses >= 2 Then Throw
                context.ReloadPackage()
                Continue While
            End Try
            ' A pass without exceptions leaves the loop after one run.
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Returns the clone components so that each one follows every component that feeds it.
    ''' Components with no incoming path start a breadth-first walk, and a component is enqueued
    ''' only after every path into it has been traversed.
    ''' </summary>
    Private Function RecursePipeline(ByVal components As IDTSComponentMetaDataCollection100,
                                     ByVal paths As IDTSPathCollection100) As IEnumerable(Of IDTSComponentMetaData100)
        Dim queue = New Queue(Of IDTSComponentMetaData100)()
        Dim visitedComponents = New List(Of IDTSComponentMetaData100)()
        Dim containingPaths As New List(Of IDTSPath100)
        'checks the data if null and sets to a new list so that we dont crash if a transform if comes to the end of a pipeline.
        Dim allPaths = If(paths Is Nothing, New List(Of IDTSPath100), paths.OfType(Of IDTSPath100)().ToList)
        ' With nothing traversed yet, AllComponentsVisited is False exactly for components at
        ' which no path ends, so those alone start the walk.
        For Each node In components.OfType(Of IDTSComponentMetaData100)().Where(Function(c) Not AllComponentsVisited(c, allPaths, containingPaths))
            ' Add each starting component to the queue.
            queue.Enqueue(node)
        Next

        While queue.Count > 0
            Dim source As IDTSComponentMetaData100 = queue.Dequeue()
            visitedComponents.Add(source)

            For Each path In allPaths
                ' Paths are matched by component identification string, so every path leaving any
                ' output of the dequeued component is traversed.
                If path.StartPoint.Component.IdentificationString = source.IdentificationString Then
                    Dim destination = path.EndPoint.Component
                    containingPaths.Add(path)

                    ' If the end point has not been visited, enqueue it.
                    Dim endPointComponent = destination
                    ' For example, a merge fed by A and B is enqueued only after the paths from
                    ' both A and B are in containingPaths.
                    If Not AllComponentsVisited(endPointComponent, allPaths, containingPaths) Then
                        queue.Enqueue(endPointComponent)
                    End If
                End If
            Next
        End While

        Return visitedComponents
    End Function

    ''' <summary>
    ''' Returns True while the component still has an untraversed incoming path, and False when it
    ''' has no incoming path at all or all of them have been traversed. Components with more than
    ''' one input are judged on all their input paths, others on whether any open path ends at them;
    ''' both tests give the same answer.
    ''' </summary>
    Private Shared Function AllComponentsVisited(ByVal component As IDTSComponentMetaData100,
                                                 ByVal paths As IEnumerable(Of IDTSPath100),
                                                 ByVal containingPaths As ICollection(Of IDTSPath100)) As Boolean
        Dim hasMultipleInputs As Boolean = (component.InputCollection.Count > 1)
        Dim openPaths As List(Of IDTSPath100) = paths.Where(Function(p) Not containingPaths.Contains(p)).ToList()
        Dim cInputPaths As List(Of IDTSPath100) = paths.Where(Function(p) p.EndPoint IsNot Nothing AndAlso
                                                                          p.EndPoint.Component IsNot Nothing AndAlso
                                                                          p.EndPoint.Component.IdentificationString = component.IdentificationString).ToList()

        If cInputPaths.Count < 1 Then
            Return False
        End If

        If hasMultipleInputs Then
            Return Not cInputPaths.All(AddressOf containingPaths.Contains)
        Else
            Return openPaths.Any(Function(p) p.EndPoint.Component.IdentificationString = component.IdentificationString)
        End If
    End Function

#End Region

#Region "Add Components"

    ''' <summary>
    ''' Returns the first virtual column whose identification string or name equals name, ignoring
    ''' case, or whose name equals the first double-quoted run of words in name. For a name of the
    ''' form [Src]."Order Total", the quoted part Order Total is compared with column names.
    ''' </summary>
    Private Function FindColumnByName(ByVal placeholderSrcCollection As IDTSVirtualInputColumnCollection100,
                                      ByVal name As String) As IDTSVirtualInputColumn100
        Dim quotedMatch As Match = Regex.Match(name, "(?:\"")(\w+\s*)+(?:\"")", RegexOptions.IgnoreCase)
        Dim quotedName As String
        If quotedMatch Is Nothing Then
            quotedName = String.Empty
        Else
            quotedName = quotedMatch.Value.Trim(""""c)
        End If
        Return placeholderSrcCollection.OfType(Of IDTSVirtualInputColumn100)().
            FirstOrDefault(Function(column) String.Compare(column.IdentificationString, name, StringComparison.InvariantCultureIgnoreCase) = 0 OrElse
                                            String.Compare(column.Name, name, StringComparison.InvariantCultureIgnoreCase) = 0 OrElse
                                            String.Compare(column.Name, quotedName, StringComparison.InvariantCultureIgnoreCase) = 0)
    End Function

    ''' <summary>
    ''' With byLineage, the parenthesised number in name is read, and a column matches if its
    ''' lineage equals that number translated through the ID map or the number itself; a
    ''' KeyNotFoundException from the map is swallowed. For "Col(57)" with 57 mapped to 91, the
    ''' first column with lineage 91 or 57 is returned. Without byLineage, the identification string
    ''' must equal name.
    ''' </summary>
    Private Function FindVirtualColumn(ByVal placeholderSrcCollection As IDTSVirtualInputColumnCollection100,
                                       ByVal name As String,
                                       Optional ByVal byLineage As Boolean = False) As IDTSVirtualInputColumn100
        For Each column As IDTSVirtualInputColumn100 In placeholderSrcCollection
            If byLineage Then
                Try
                    If column.LineageID = _flowOutputsToPlaceholderOutputsMap(GetLineageIdFromName(name)) Then
                        Return column
                    End If
                Catch
                End Try
                If column.LineageID = GetLineageIdFromName(name) Then
                    Return column
                End If
            ElseIf column.IdentificationString = name Then
                Return column
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first output column whose identification string equals name by VB's = operator,
    ''' or Nothing.
    ''' </summary>
    Private Function FindColumnByName(ByVal placeholderSrcCollection As IDTSOutputColumnCollection100,
                                      ByVal name As String) As IDTSOutputColumn100
        For Each column As IDTSOutputColumn100 In placeholderSrcCollection
            If column.IdentificationString = name Then
                Return column
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first input column whose identification string equals name by VB's = operator,
    ''' or Nothing.
    ''' </summary>
    Private Function FindColumnByName(ByVal placeholderSrcCollection As IDTSInputColumnCollection100,
                                      ByVal name As String) As IDTSInputColumn100
        For Each column As IDTSInputColumn100 In placeholderSrcCollection
            If column.IdentificationString = name Then
                Return column
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects, in collection order, every component of the pipeline that IsDynamicFlowComponent
    ''' accepts; the list is empty when none match, which callers turn into an exception.
    ''' </summary>
    Private Function LookupDynamicFlowComponents(ByVal pipeline As MainPipe, ByVal componentClassId As String,
                                                 Optional ByVal userComponentTypeName As String = "") As IEnumerable(Of IDTSComponentMetaData100)
        Dim components As New List(Of IDTSComponentMetaData100)()
        For i As Integer = 0 To pipeline.ComponentMetaDataCollection.Count - 1
            Dim component As IDTSComponentMetaData100 = pipeline.ComponentMetaDataCollection(i)
            If IsDynamicFlowComponent(component, componentClassId, userComponentTypeName) Then
                components.Add(component)
            End If
        Next
        Return components
    End Function

    ''' <summary>
    ''' Class IDs compare case-insensitively. An empty type name accepts any component of that
    ''' class; otherwise UserComponentTypeName must equal the given name or contain it, ignoring
    ''' case, and a component without that property is rejected. A given name of PlaceholderSource
    ''' would accept the full placeholder type name by containment.
    ''' </summary>
    Friend Shared Function IsDynamicFlowComponent(ByVal component As IDTSComponentMetaData100, ByVal componentClassId As String,
                                                  ByVal userComponentTypeName As String) As Boolean
        If String.Compare(component.ComponentClassID, componentClassId, StringComparison.InvariantCultureIgnoreCase) = 0 Then
            If String.IsNullOrEmpty(userComponentTypeName) Then
                Return True
            End If

            Dim typeName As String
            If component.CustomPropertyCollection IsNot Nothing AndAlso
               component.CustomPropertyCollection(USER_COMPONENT_TYPE_NAME_PROPERTY) IsNot Nothing AndAlso
               component.CustomPropertyCollection(USER_COMPONENT_TYPE_NAME_PROPERTY).Value IsNot Nothing Then
                typeName = component.CustomPropertyCollection(USER_COMPONENT_TYPE_NAME_PROPERTY).Value.ToString()
            Else
                typeName = Nothing
            End If

            If Not String.IsNullOrEmpty(userComponentTypeName) AndAlso
               userComponentTypeName.Equals(typeName, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If

            If typeName IsNot Nothing AndAlso typeName.ToUpperInvariant().Contains(userComponentTypeName.ToUpperInvariant()) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the first run of digits enclosed in parentheses, so "Col(57)" gives 57, and -1 when
    ''' there is none. A negative number such as "(-3)" is not matched, and a digit run too long for
    ''' Int32 throws OverflowException.
    ''' </summary>
    Private Function GetLineageIdFromName(ByVal name As String) As Integer
        Dim matches As MatchCollection = Regex.Matches(name, "(?:\()([0-9]+)(?:\))", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If matches IsNot Nothing AndAlso matches.Count > 0 Then
            Return Convert.ToInt32(matches(0).Value.Trim("("c, ")"c))
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Copies one clone path into pipeline and registers its ID. The start output and end input are
    ''' translated through the ID map, so both end components must have been copied first; an
    ''' unmapped endpoint raises KeyNotFoundException. After attaching, extra dangling inputs are
    ''' pruned as in AttachComponent.
    ''' </summary>
    Private Sub CopyPath(ByVal pipeline As MainPipe, ByVal path As IDTSPath100)
        Dim newPath As IDTSPath100 = pipeline.PathCollection.[New]()
        _flowOutputsToPlaceholderOutputsMap.Add(path.ID, newPath.ID)
        newPath.Description = path.Description
        newPath.Name = path.Name

        Dim startPoint As Object = pipeline.GetObjectByID(_flowOutputsToPlaceholderOutputsMap(path.StartPoint.ID))
        Dim endPoint As IDTSObject100 = pipeline.GetObjectByID(_flowOutputsToPlaceholderOutputsMap(path.EndPoint.ID))
        Dim output As IDTSOutput100 = TryCast(startPoint, IDTSOutput100)
        Dim input As IDTSInput100 = TryCast(endPoint, IDTSInput100)
        ' Counted before attaching so any growth of the input collection can be detected.
        Dim inputCount As Integer = input.Component.InputCollection.Count

        newPath.AttachPathAndPropagateNotifications(output, input)
        If input.Component.InputCollection.Count > inputCount Then
            Dim comp As IDTSComponentMetaData100 = input.Component
            Dim RemoveInArray As New List(Of IDTSInput100)()
            Dim first As Boolean = False
            For Each inputCol As IDTSInput100 In comp.InputCollection
                'remove the first input because this is from the originating DF
                If inputCol.Dangling Then
                    If Not first Then
                        first = True
                    Else
                        RemoveInArray.Add(inputCol)
                    End If
                End If
            Next

            For Each removeInput As IDTSInput100 In RemoveInArray
                comp.InputCollection.RemoveObjectByID(removeInput.ID)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Always appends a number starting at 1, even when the trimmed name is free. The first number
    ''' whose result matches no existing name, trimmed and compared case-insensitively, is used:
    ''' "Sort" with existing "Sort" and "Sort 1" gives "Sort 2".
    ''' </summary>
    Private Function GetUniqueComponentName(ByVal existingComponentName As String,
                                            ByVal existingComponents As IEnumerable(Of IDTSComponentMetaData100)) As String
        If String.IsNullOrEmpty(existingComponentName) Then
            Throw New ArgumentException("The existingComponentName must not be null or empty.", "existingComponentName")
        End If
        If existingComponents Is Nothing Then
            Throw New ArgumentNullException("existingComponents")
        End If

        Dim newName As String = existingComponentName.Trim()
        Dim components As List(Of IDTSComponentMetaData100) = existingComponents.ToList()
        Dim index As Integer = 1
        Do
            newName = existingComponentName.Trim() & " " & index.ToString(CultureInfo.InvariantCulture)
            If Not components.Any(Function(c) Not String.IsNullOrEmpty(c.Name) AndAlso
                                              String.Compare(c.Name.Trim(), newName, StringComparison.InvariantCultureIgnoreCase) = 0) Then
                Exit Do
            End If
            newName = existingComponentName.Trim() & " " & index.ToString(CultureInfo.InvariantCulture)
            index = index + 1
        Loop
        Return newName
    End Function

    ''' <summary>
    ''' Copies a clone component into pipeline under a unique name, registering its old-to-new ID
    ''' first. Inputs are copied before outputs so a synchronous output can translate its
    ''' SynchronousInputID, and runtime connections come last. Input-side ID properties that could
    ''' not be translated at copy time, such as ones pointing at this component's own outputs, are
    ''' recorded in lineageIds and retried once the outputs exist. The result of Validate is not
    ''' checked.
    ''' </summary>
    Private Sub AttachDynamicFlowComponent(ByVal context As ProtoPackageContext, ByVal pipeline As MainPipe,
                                           ByVal component As IDTSComponentMetaData100)
        Dim componentName As String = GetUniqueComponentName(component.Name, pipeline.ComponentMetaDataCollection.OfType(Of IDTSComponentMetaData100)())
        Dim newComponent As IDTSComponentMetaData100 = pipeline.ComponentMetaDataCollection.[New]()
        _flowOutputsToPlaceholderOutputsMap.Add(component.ID, newComponent.ID)

        newComponent.ComponentClassID = component.ComponentClassID
        newComponent.Name = componentName
        newComponent.ContactInfo = component.ContactInfo
        newComponent.Description = component.Description
        newComponent.PipelineVersion = component.PipelineVersion
        newComponent.UsesDispositions = component.UsesDispositions
        newComponent.ValidateExternalMetadata = component.ValidateExternalMetadata
        newComponent.Version = component.Version
        ' LocaleID is set only when the source does not use the default locale.
        If Not component.IsDefaultLocale Then
            newComponent.LocaleID = component.LocaleID
        End If

        Dim lineageIds As New HashSet(Of Integer)()
        CopyComponentCustomProperties(component.CustomPropertyCollection, newComponent.CustomPropertyCollection, False, Nothing)
        CopyInputs(component.InputCollection, newComponent.InputCollection, lineageIds)
        CopyOutputs(component.OutputCollection, newComponent.OutputCollection, context)
        CopyRuntimeConnections(context, component.RuntimeConnectionCollection, newComponent.RuntimeConnectionCollection)
        If lineageIds.Count > 0 Then
            FixInputLineageIdProperties(lineageIds, newComponent)
        End If
        newComponent.Validate()
    End Sub

    ''' <summary>
    ''' A second pass over the integer properties with the special names on every input and input
    ''' column of the new component, translating any value that is now a key of the ID map.
    ''' lineageIds only decides whether the pass runs; every matching property is checked, not just
    ''' the recorded ones.
    ''' </summary>
    Private Sub FixInputLineageIdProperties(ByVal lineageIds As HashSet(Of Integer), ByVal component As IDTSComponentMetaData100)
        If lineageIds IsNot Nothing Then
            If lineageIds.Count >= 1 AndAlso component IsNot Nothing Then
                For Each input As IDTSInput100 In component.InputCollection
                    For Each column As IDTSInputColumn100 In input.InputColumnCollection
                        Dim columnProperties As IEnumerable(Of IDTSCustomProperty100) =
                            column.CustomPropertyCollection.OfType(Of IDTSCustomProperty100)().
                                Where(Function(p) _specialColumnCustomPropertyNames.Contains(p.Name.ToUpperInvariant()) AndAlso TypeOf p.Value Is Integer)
                        RemapLineageIdProperties(columnProperties)
                    Next

                    Dim inputProperties As IEnumerable(Of IDTSCustomProperty100) =
                        input.CustomPropertyCollection.OfType(Of IDTSCustomProperty100)().
                            Where(Function(p) _specialColumnCustomPropertyNames.Contains(p.Name.ToUpperInvariant()) AndAlso TypeOf p.Value Is Integer)
                    RemapLineageIdProperties(inputProperties)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Values that are not keys of the map are left as they are.
    ''' </summary>
    Private Sub RemapLineageIdProperties(ByVal properties As IEnumerable(Of IDTSCustomProperty100))
        For Each customProperty As IDTSCustomProperty100 In properties
            Dim newId As Integer
            Dim oldId As Integer = DirectCast(customProperty.Value, Integer)
            If _flowOutputsToPlaceholderOutputsMap.TryGetValue(oldId, newId) Then
                customProperty.Value = newId
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each runtime connection, the clone connection manager's name is looked up in
    ''' ConnectionMap. A hit reuses the main package's connection manager under the mapped name; a
    ''' miss uses the manager returned by PackageCopyHelper.CopyConnectionManager for the clone's
    ''' manager. Each runtime connection ID is registered in the ID map.
    ''' </summary>
    Private Sub CopyRuntimeConnections(ByVal context As ProtoPackageContext,
                                       ByVal sourceCollection As IDTSRuntimeConnectionCollection100,
                                       ByVal targetCollection As IDTSRuntimeConnectionCollection100)
        Dim copyHelper As New PackageCopyHelper(_package)
        For Each connection As IDTSRuntimeConnection100 In sourceCollection
            Dim newConnection As IDTSRuntimeConnection100 = targetCollection.[New]()
            _flowOutputsToPlaceholderOutputsMap.Add(connection.ID, newConnection.ID)

            Dim rootConnectionName As String = String.Empty
            Dim connectionName As String = String.Empty
            If context.ClonePackage IsNot Nothing Then
                connectionName = context.ClonePackage.Connections(connection.ConnectionManagerID).Name
            End If

            Dim connectionManager As ConnectionManager
            If context.ConnectionMap.TryGetValue(connectionName, rootConnectionName) Then
                connectionManager = _package.Connections(rootConnectionName)
            Else
                Dim cloneConnection As ConnectionManager = context.ClonePackage.Connections(connection.ConnectionManagerID)
                connectionManager = copyHelper.CopyConnectionManager(cloneConnection)
            End If

            newConnection.ConnectionManager = DtsConvert.GetExtendedInterface(connectionManager)
            newConnection.ConnectionManagerID = connectionManager.ID
            newConnection.Description = connection.Description
            newConnection.Name = connection.Name
        Next
    End Sub

    ''' <summary>
    ''' Each output's ID is registered before its columns are copied. External metadata columns are
    ''' copied before output columns because the output columns translate ExternalMetadataColumnID
    ''' through the map.
    ''' </summary>
    Private Sub CopyOutputs(ByVal sourceCollection As IDTSOutputCollection100, ByVal targetCollection As IDTSOutputCollection100,
                            ByVal context As ProtoPackageContext)
        For Each output As IDTSOutput100 In sourceCollection
            Dim newOutput As IDTSOutput100 = targetCollection.[New]()
            _flowOutputsToPlaceholderOutputsMap.Add(output.ID, newOutput.ID)
            ' Needs the synchronous input already registered, which CopyInputs did; an
            ' asynchronous output has 0, which maps to 0 through the seed entry.
            newOutput.SynchronousInputID = _flowOutputsToPlaceholderOutputsMap(output.SynchronousInputID)
            newOutput.Dangling = output.Dangling
            newOutput.DeleteOutputOnPathDetached = output.DeleteOutputOnPathDetached
            newOutput.Description = output.Description
            newOutput.ErrorOrTruncationOperation = output.ErrorOrTruncationOperation
            newOutput.ErrorRowDisposition = output.ErrorRowDisposition
            newOutput.ExclusionGroup = output.ExclusionGroup
            newOutput.HasSideEffects = output.HasSideEffects
            newOutput.IsErrorOut = output.IsErrorOut
            newOutput.Name = output.Name
            newOutput.TruncationRowDisposition = output.TruncationRowDisposition
            ' IsSorted is copied only for asynchronous outputs, those whose translated
            ' SynchronousInputID is 0.
            If newOutput.SynchronousInputID = 0 Then
                newOutput.IsSorted = output.IsSorted
            End If
            CopyExternalMetadataColumns(output.ExternalMetadataColumnCollection, newOutput.ExternalMetadataColumnCollection)
            CopyOutputColumns(output.OutputColumnCollection, newOutput.OutputColumnCollection, newOutput.IsSorted, context)
            CopyComponentCustomProperties(output.CustomPropertyCollection, newOutput.CustomPropertyCollection, False, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Registers each input, copies external metadata columns before input columns for the same
    ''' reason as outputs, and collects untranslated lineage properties into lineageIds.
    ''' </summary>
    Private Sub CopyInputs(ByVal sourceCollection As IDTSInputCollection100, ByVal targetCollection As IDTSInputCollection100,
                           ByVal lineageIds As HashSet(Of Integer))
        For Each input As IDTSInput100 In sourceCollection
            Dim newInput As IDTSInput100 = targetCollection.[New]()
            newInput.Name = input.Name
            _flowOutputsToPlaceholderOutputsMap.Add(input.ID, newInput.ID)
            newInput.Dangling = input.Dangling
            newInput.Description = input.Description
            newInput.ErrorOrTruncationOperation = input.ErrorOrTruncationOperation
            newInput.ErrorRowDisposition = input.ErrorRowDisposition
            newInput.HasSideEffects = input.HasSideEffects
            newInput.TruncationRowDisposition = input.TruncationRowDisposition
            CopyExternalMetadataColumns(input.ExternalMetadataColumnCollection, newInput.ExternalMetadataColumnCollection)
            CopyInputColumns(input.InputColumnCollection, newInput.InputColumnCollection, lineageIds)
            CopyComponentCustomProperties(input.CustomPropertyCollection, newInput.CustomPropertyCollection, True, lineageIds)
        Next
    End Sub

    ''' <summary>
    ''' Columns with SpecialFlags set are not created: the target output's existing column with the
    ''' same flags is reused, and its absence throws. Each column's ID is registered before its
    ''' LineageID is translated, so a column whose LineageID equals its own ID gets the new column's
    ''' ID. ExternalMetadataColumnID and MappedColumnID must be keys of the map, 0 included through
    ''' the seed entry, or KeyNotFoundException is raised.
    ''' </summary>
    Private Sub CopyOutputColumns(ByVal sourceCollection As IDTSOutputColumnCollection100, ByVal targetCollection As IDTSOutputColumnCollection100,
                                  ByVal isSorted As Boolean, ByVal context As ProtoPackageContext)
        For Each column As IDTSOutputColumn100 In sourceCollection
            Dim newColumn As IDTSOutputColumn100 = Nothing
            Dim columnName As String

            If column.SpecialFlags > 0 Then
                For Each targetColumn As IDTSOutputColumn100 In targetCollection
                    If targetColumn.SpecialFlags = column.SpecialFlags Then
                        newColumn = targetColumn
                        Exit For
                    End If
                Next
            Else
                newColumn = targetCollection.[New]()
            End If

            If newColumn Is Nothing Then
                Throw New ArgumentException("Could not find the dynamicFlow output column collection.", "targetCollection")
            End If

            _flowOutputsToPlaceholderOutputsMap.Add(column.ID, newColumn.ID)
            _componentOutputsToFlowInputsMap.Add(column.ID, newColumn.ID)
            newColumn.Description = column.Description
            newColumn.ErrorOrTruncationOperation = column.ErrorOrTruncationOperation
            newColumn.ErrorRowDisposition = column.ErrorRowDisposition
            newColumn.ExternalMetadataColumnID = _flowOutputsToPlaceholderOutputsMap(column.ExternalMetadataColumnID)
            newColumn.LineageID = _flowOutputsToPlaceholderOutputsMap(column.LineageID)
            newColumn.MappedColumnID = _flowOutputsToPlaceholderOutputsMap(column.MappedColumnID)

            columnName = column.Name
            ' OutputColumnNames can rename a column: keyed by the clone column's identification
            ' string, its value replaces the name; otherwise the clone name is kept.
            If context.OutputColumnNames.Count > 0 Then
                Dim newName As String = String.Empty
                If context.OutputColumnNames.TryGetValue(column.IdentificationString, newName) Then
                    columnName = newName
                End If
            End If
            newColumn.Name = columnName
            newColumn.TruncationRowDisposition = column.TruncationRowDisposition
            ' Sort properties are copied only when the new output is sorted.
            If isSorted Then
                newColumn.ComparisonFlags = column.ComparisonFlags
                newColumn.SortKeyPosition = column.SortKeyPosition
            End If
            newColumn.SetDataTypeProperties(column.DataType, column.Length, column.Precision, column.Scale, column.CodePage)
            CopyComponentCustomProperties(column.CustomPropertyCollection, newColumn.CustomPropertyCollection, False, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Here MappedColumnID falls back to 0 when not yet in the ID map, whereas the input and output
    ''' column copies require a mapping.
    ''' </summary>
    Private Sub CopyExternalMetadataColumns(ByVal sourceCollection As IDTSExternalMetadataColumnCollection100,
                                            ByVal targetCollection As IDTSExternalMetadataColumnCollection100)
        targetCollection.IsUsed = sourceCollection.IsUsed
        For Each column As IDTSExternalMetadataColumn100 In sourceCollection
            Dim newColumn As IDTSExternalMetadataColumn100 = targetCollection.[New]()
            _flowOutputsToPlaceholderOutputsMap.Add(column.ID, newColumn.ID)
            newColumn.CodePage = column.CodePage
            newColumn.DataType = column.DataType
            newColumn.Description = column.Description
            newColumn.Length = column.Length
            newColumn.MappedColumnID = If(_flowOutputsToPlaceholderOutputsMap.ContainsKey(column.MappedColumnID),
                                          _flowOutputsToPlaceholderOutputsMap(column.MappedColumnID), 0)
            newColumn.Name = column.Name
            newColumn.Precision = column.Precision
            newColumn.Scale = column.Scale
            CopyComponentCustomProperties(column.CustomPropertyCollection, newColumn.CustomPropertyCollection, False, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' An input column's ID is registered only if absent, so a repeated ID does not throw. Its
    ''' LineageID must already be a key of the map, which relies on the upstream-first order from
    ''' RecursePipeline; otherwise KeyNotFoundException is raised. Properties are copied with
    ''' isInput True so untranslated lineage properties are collected.
    ''' </summary>
    Private Sub CopyInputColumns(ByVal sourceCollection As IDTSInputColumnCollection100, ByVal targetCollection As IDTSInputColumnCollection100,
                                 ByVal lineageIds As HashSet(Of Integer))
        For Each column As IDTSInputColumn100 In sourceCollection
            Dim newColumn As IDTSInputColumn100 = targetCollection.[New]()
            If Not _flowOutputsToPlaceholderOutputsMap.ContainsKey(column.ID) Then
                _flowOutputsToPlaceholderOutputsMap.Add(column.ID, newColumn.ID)
            End If
            newColumn.Description = column.Description
            newColumn.ErrorOrTruncationOperation = column.ErrorOrTruncationOperation
            newColumn.ErrorRowDisposition = column.ErrorRowDisposition
            newColumn.ExternalMetadataColumnID = _flowOutputsToPlaceholderOutputsMap(column.ExternalMetadataColumnID)
            newColumn.LineageID = _flowOutputsToPlaceholderOutputsMap(column.LineageID)
            newColumn.MappedColumnID = _flowOutputsToPlaceholderOutputsMap(column.MappedColumnID)
            newColumn.TruncationRowDisposition = column.TruncationRowDisposition
            newColumn.UsageType = column.UsageType
            CopyComponentCustomProperties(column.CustomPropertyCollection, newColumn.CustomPropertyCollection, True, lineageIds)
        Next
    End Sub

    ''' <summary>
    ''' Copies each property and registers its ID. An integer ContainsID value is translated through
    ''' the ID map or kept when unmapped; an unmapped input-side value under one of the special
    ''' names is also recorded in lineageIds. Text ContainsID values have each #n token translated
    ''' by ReplaceWithCopiedID, and other values are copied unchanged.
    ''' </summary>
    Private Sub CopyComponentCustomProperties(ByVal sourceCollection As IDTSCustomPropertyCollection100,
                                              ByVal targetCollection As IDTSCustomPropertyCollection100,
                                              ByVal isInput As Boolean,
                                              ByVal lineageIds As HashSet(Of Integer))
        For Each customProperty As IDTSCustomProperty100 In sourceCollection
            Dim newProperty As IDTSCustomProperty100 = targetCollection.[New]()
            _flowOutputsToPlaceholderOutputsMap.Add(customProperty.ID, newProperty.ID)
            newProperty.Name = customProperty.Name
            newProperty.ContainsID = customProperty.ContainsID
            newProperty.Description = customProperty.Description
            newProperty.EncryptionRequired = customProperty.EncryptionRequired
            newProperty.ExpressionType = customProperty.ExpressionType
            newProperty.State = customProperty.State
            newProperty.TypeConverter = customProperty.TypeConverter
            newProperty.UITypeEditor = customProperty.UITypeEditor

            If customProperty.ContainsID Then
                If TypeOf customProperty.Value Is Integer Then
                    Dim newId As Integer
                    Dim oldId As Integer = DirectCast(customProperty.Value, Integer)
                    If _flowOutputsToPlaceholderOutputsMap.TryGetValue(oldId, newId) Then
                        newProperty.Value = newId
                    Else
                        If isInput AndAlso lineageIds IsNot Nothing Then
                            If _specialColumnCustomPropertyNames.Contains(customProperty.Name.ToUpperInvariant()) Then
                                lineageIds.Add(oldId)
                            End If
                        End If
                        newProperty.Value = oldId
                    End If
                Else
                    newProperty.Value = ReplaceHashtaggedValuesWithCopiedIDs(customProperty.Value.ToString())
                End If
            Else
                newProperty.Value = customProperty.Value
            End If
        Next
    End Sub

    ''' <summary>
    ''' For example, "#5 &gt; 0" becomes "#18 &gt; 0" when 5 translates to 18.
    ''' </summary>
    Private Function ReplaceHashtaggedValuesWithCopiedIDs(ByVal propertyValue As String) As String
        Dim hashtagPattern As New Regex("\#[0-9]+")
        Return hashtagPattern.Replace(propertyValue, New MatchEvaluator(AddressOf ReplaceWithCopiedID))
    End Function

    ''' <summary>
    ''' Tries the shared ID map first, then _flowOutputsMap, which pairs clone column IDs with the
    ''' main component's output column IDs; an ID in neither is returned unchanged. With 7 absent
    ''' from the ID map but paired with 120 in _flowOutputsMap, "#7" becomes "#120".
    ''' </summary>
    Public Function ReplaceWithCopiedID(ByVal match As Match) As String
        Dim oldId As Integer = Convert.ToInt32(match.Value.Replace("#", String.Empty))
        Dim newId As Integer
        If Not _flowOutputsToPlaceholderOutputsMap.TryGetValue(oldId, newId) Then
            If Not _flowOutputsMap.TryGetValue(oldId, newId) Then
                newId = oldId
            End If
        End If
        Return String.Format("#{0}", newId)
    End Function

#End Region

#Region "Component Customizations"

    ''' <summary>
    ''' Component events sink that suppresses all events raised while building the package.
    ''' </summary>
    Private Class PipelineComponentEvents
        Implements IDTSComponentEvents

        Public Sub FireWarning(ByVal warningCode As Integer, ByVal subComponent As String, ByVal description As String,
                               ByVal helpFile As String, ByVal helpContext As Integer) Implements IDTSComponentEvents.FireWarning
        End Sub

        Public Sub FireInformation(ByVal informationCode As Integer, ByVal subComponent As String, ByVal description As String,
                                   ByVal helpFile As String, ByVal helpContext As Integer, ByRef fireAgain As Boolean) Implements IDTSComponentEvents.FireInformation
            ' Setting fireAgain to False asks the sender not to raise further information events.
            fireAgain = False
        End Sub

        Public Function FireError(ByVal errorCode As Integer, ByVal subComponent As String, ByVal description As String,
                                  ByVal helpFile As String, ByVal helpContext As Integer) As Boolean Implements IDTSComponentEvents.FireError
            Return True
        End Function

        Public Function FireQueryCancel() As Boolean Implements IDTSComponentEvents.FireQueryCancel
            ' Returning False never requests cancellation.
            Return False
        End Function

        Public Sub FireBreakpointHit(ByVal breakpointTarget As BreakpointTarget) Implements IDTSComponentEvents.FireBreakpointHit
        End Sub

        Public Sub FireProgress(ByVal progressDescription As String, ByVal percentComplete As Integer, ByVal progressCountLow As Integer,
                                ByVal progressCountHigh As Integer, ByVal subComponent As String, ByRef fireAgain As Boolean) Implements IDTSComponentEvents.FireProgress
        End Sub

        Public Sub FireCustomEvent(ByVal eventName As String, ByVal eventText As String, ByRef arguments As Object(),
                                   ByVal subComponent As String, ByRef fireAgain As Boolean) Implements IDTSComponentEvents.FireCustomEvent
        End Sub
    End Class

    ''' <summary>
    ''' Holds the clone package and the column, connection and variable maps used to build the proto package.
    ''' </summary>
    Public Class ProtoPackageContext
        ''' <summary>
        ''' Keyed by connection manager names in the clone package; values are connection manager
        ''' names in the main package.
        ''' </summary>
        Private ReadOnly _connectionMap As IDictionary(Of String, String)
        ''' <summary>
        ''' The file ReloadPackage reads the clone package from.
        ''' </summary>
        Private ReadOnly _packagePath As String
        Private ReadOnly _componentInput As IDTSInput100
        ''' <summary>
        ''' Keys are terminator input identification strings with the normalised lineage number;
        ''' values are identification strings of main input columns.
        ''' </summary>
        Private ReadOnly _flowOutputs As IDictionary(Of String, String)
        Private ReadOnly _componentOutput As IDTSOutput100
        ''' <summary>
        ''' Keys are placeholder column identification strings; values are identification strings of
        ''' main output columns.
        ''' </summary>
        Private ReadOnly _flowInputs As IDictionary(Of String, String)
        ''' <summary>
        ''' Keys have the form Namespace::Name of clone variables; values name variables of the main
        ''' task.
        ''' </summary>
        Private ReadOnly _variableNameMap As IDictionary(Of String, String)
        Private ReadOnly _downstreamComponent As IDTSComponentMetaData100
        Private ReadOnly _dynamicFlowComponent As IDTSComponentMetaData100
        ''' <summary>
        ''' Keys are clone output column identification strings; values are the names their copies
        ''' take.
        ''' </summary>
        Private ReadOnly _outputColumnNames As IDictionary(Of String, String)
        ''' <summary>
        ''' The task host, pipeline and package are mutable because variable rewriting and
        ''' ReloadPackage replace them.
        ''' </summary>
        Private _taskHost As TaskHost
        Private _pipeline As MainPipe
        Private _package As Package

        Public Sub New(ByVal packagePath As String, ByVal package As Package, ByVal taskHost As TaskHost,
                       ByVal componentOutput As IDTSOutput100, ByVal componentInput As IDTSInput100,
                       ByVal flowInputs As IDictionary(Of String, String), ByVal flowOutputs As IDictionary(Of String, String),
                       ByVal connectionMap As IDictionary(Of String, String), ByVal variableNameMap As IDictionary(Of String, String),
                       ByVal downstreamComponent As IDTSComponentMetaData100, ByVal dynamicFlowComponent As IDTSComponentMetaData100,
                       ByVal outputColumnNames As IDictionary(Of String, String))
            _connectionMap = connectionMap
            _taskHost = taskHost
            ' Nothing when the task host does not wrap a pipeline.
            _pipeline = TryCast(taskHost.InnerObject, MainPipe)
            _package = package
            _packagePath = packagePath
            _componentInput = componentInput
            _flowOutputs = flowOutputs
            _outputColumnNames = outputColumnNames
            _componentOutput = componentOutput
            _flowInputs = flowInputs
            _variableNameMap = variableNameMap
            _downstreamComponent = downstreamComponent
            _dynamicFlowComponent = dynamicFlowComponent
        End Sub

        Public ReadOnly Property ClonePackage() As Package
            Get
                Return _package
            End Get
        End Property

        ''' <summary>
        ''' Settable because AssignReEngineeredPackageVariables swaps in a rebuilt pipeline.
        ''' </summary>
        Public Property ClonePipeline() As MainPipe
            Get
                Return _pipeline
            End Get
            Set(ByVal value As MainPipe)
                _pipeline = value
            End Set
        End Property

        Public ReadOnly Property ComponentOutput() As IDTSOutput100
            Get
                Return _componentOutput
            End Get
        End Property

        Public ReadOnly Property DownstreamComponent() As IDTSComponentMetaData100
            Get
                Return _downstreamComponent
            End Get
        End Property

        Public ReadOnly Property DynamicFlowComponent() As IDTSComponentMetaData100
            Get
                Return _dynamicFlowComponent
            End Get
        End Property

        Public ReadOnly Property ComponentInput() As IDTSInput100
            Get
                Return _componentInput
            End Get
        End Property

        Public ReadOnly Property OutputColumnNames() As IDictionary(Of String, String)
            Get
                Return _outputColumnNames
            End Get
        End Property

        Public ReadOnly Property FlowInputs() As IDictionary(Of String, String)
            Get
                Return _flowInputs
            End Get
        End Property

        Public ReadOnly Property FlowOutputs() As IDictionary(Of String, String)
            Get
                Return _flowOutputs
            End Get
        End Property

        Public ReadOnly Property ConnectionMap() As IDictionary(Of String, String)
            Get
                Return _connectionMap
            End Get
        End Property

        Public ReadOnly Property VariableNameMap() As IDictionary(Of String, String)
            Get
                Return _variableNameMap
            End Get
        End Property

        ''' <summary>
        ''' Settable because AssignReEngineeredPackageVariables swaps in a rebuilt task host.
        ''' </summary>
        Public Property CloneTaskHost() As TaskHost
            Get
                Return _taskHost
            End Get
            Set(ByVal value As TaskHost)
                _taskHost = value
            End Set
        End Property

        ''' <summary>
        ''' Reloads the clone package from its file and looks up the task host again by name.
        ''' </summary>
        Public Sub ReloadPackage()
            Try
                If ClonePackage Is Nothing Then
                    Return
                End If
                If String.IsNullOrEmpty(_packagePath) Then
                    Return
                End If

                ' The task is found again by name because the reloaded package holds new objects.
                ' Every exception is swallowed; if loading fails or no executable carries the old
                ' name, the context keeps the old package, task host and pipeline.
                Dim taskName As String = _taskHost.Name

                ' The whole file is read as package XML text.
                Dim packageXml As String = File.ReadAllText(_packagePath)
                Dim newPackage As New Package()
                newPackage.LoadFromXML(packageXml, Nothing)
                Dim newHost As TaskHost = Nothing
                For Each host As TaskHost In newPackage.Executables
                    ' Each executable is cast to TaskHost; an executable of another type throws,
                    ' and the Catch below then leaves the context as it was.
                    If host.Name = taskName Then
                        newHost = host
                        Exit For
                    End If
                Next
                If newHost Is Nothing Then
                    newPackage.Dispose()
                    Return
                End If
                ' The old objects are disposed only after the replacement host is found, then all
                ' three references are swapped.
                _pipeline = Nothing
                _taskHost.Dispose()
                _package.Dispose()
                _package = newPackage
                _taskHost = newHost
                _pipeline = TryCast(_taskHost.InnerObject, MainPipe)
            Catch ex As Exception
            End Try
        End Sub
    End Class
#End Region

End Class
