Imports sqlObj = Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports pipeline = Microsoft.SqlServer.Dts.Pipeline

Public Class DataflowManager

    ''' <summary>
    ''' Entry point that wraps the target package and data flow task in a DynamicFlowInserter and
    ''' returns the package it produces.
    ''' </summary>
    Public Function InsertDynamicFlow(
        packagePath As String, package As Package, dataflowTask As TaskHost,
        dynamicFlowPackage As Package, dynamicFlow As TaskHost,
        source As IDTSOutput100, sink As IDTSInput100,
        sourceMapping As Dictionary(Of String, String), sinkMapping As Dictionary(Of String, String),
        connectionMapping As Dictionary(Of String, String), variableMapping As Dictionary(Of String, String),
        dynamicDataFlowMainPipe As MainPipe, afterNuggetComponent As IDTSComponentMetaData100, nugget As IDTSComponentMetaData100,
        outputRenameMappings As Dictionary(Of String, String)) As Package
        Dim inserter As New DynamicFlowInserter(package, dataflowTask)
        ' The arguments are bundled in the order InsertionArguments expects, and
        ' dynamicDataFlowMainPipe is not among them.
        Return inserter.InsertDynamicFlow(New DynamicFlowInserter.InsertionArguments(
            packagePath, dynamicFlowPackage, dynamicFlow, source, sink, sourceMapping, sinkMapping,
            connectionMapping, variableMapping, afterNuggetComponent, nugget, outputRenameMappings))
    End Function

End Class
''' <summary>
''' Operations on dataflows within a placeholder based DynamicFlow.
''' </summary>
Public Class DynamicFlowHelper

    ''' <summary>
    ''' Find components in a dynamic flow that match a ClassId. Optionally perform
    ''' further filtering on the UserComponentTypeName
    ''' The order of matching for UserComponentTypeName is (1) full match (ignore case), and (2) partial (ignore case)
    ''' </summary>
    ''' <param name="dynamicFlow">The dynamic flow.</param>
    ''' <param name="componentClassId">The component class identifier.</param>
    ''' <param name="userComponentTypeName">Name of the user component type.</param>
    ''' <param name="partialMatch">Whether to allow partial match</param>
    Public Shared Function FindMatchingComponents(
            dynamicFlow As MainPipe, componentClassId As String,
            Optional userComponentTypeName As String = "",
            Optional partialMatch As Boolean = True) As IEnumerable(Of IDTSComponentMetaData100)

        ' An empty list is returned when nothing matches. Callers rely on Count to enforce exactly
        ' one marker.
        Dim matchingComponents As New List(Of IDTSComponentMetaData100)
        For i As Integer = 0 To dynamicFlow.ComponentMetaDataCollection.Count - 1
            Dim comp As IDTSComponentMetaData100 = dynamicFlow.ComponentMetaDataCollection(i)
            ' This is a plain string comparison, so the id must match exactly, including braces
            ' and letter case.
            If comp.ComponentClassID <> componentClassId Then
                Continue For
            End If
            If String.IsNullOrEmpty(userComponentTypeName) Then
                matchingComponents.Add(comp)
                Continue For
            End If
            ' This is read only when a name filter is given. Every component with the class id
            ' must then carry this custom property, or the lookup fails.
            Dim CompUserUtn As String = comp.CustomPropertyCollection("UserComponentTypeName").Value.ToString()
            If userComponentTypeName.Equals(CompUserUtn, StringComparison.OrdinalIgnoreCase) Then
                'full match (ignore case)
                matchingComponents.Add(comp)
            Else
                ' The partial match is a case-insensitive prefix test, not a substring test.
                ' Matches are added in collection order, so a full match is not placed ahead of a
                ' partial one.
                If partialMatch AndAlso CompUserUtn.StartsWith(userComponentTypeName, StringComparison.OrdinalIgnoreCase) Then
                    'partial match
                    matchingComponents.Add(comp)
                End If
            End If
        Next
        Return matchingComponents
    End Function

    ''' <summary>
    ''' Find the input to the dynamic flow, that is, the start of the dynamic flow.
    ''' </summary>
    ''' <param name="dynamicFlow">The dynamic flow.</param>
    ''' <returns>Input to the dynamic flow.</returns>
    Public Shared Function FindStartInput(dynamicFlow As MainPipe) As IDTSInput100
        Dim dynamicFlowInput As IDTSInput100 = Nothing
        ' The placeholder source and terminator destination share this class id and are told apart
        ' only by UserComponentTypeName. Because partial matching is on by default, any component
        ' whose type name starts with this one also counts and triggers the "only one" error.
        Dim matchingComponentPlaceholders = FindMatchingComponents(dynamicFlow, "{8DC69D45-2AD5-40C6-AAEC-25722F92D6FC}",
                                                                  "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource")
        If matchingComponentPlaceholders.Count = 0 Then
            Throw New ArgumentException("The dynamicFlow does not contain a Placeholder Source component.", "dynamicFlow")
        ElseIf matchingComponentPlaceholders.Count <> 1 Then
            Throw New ArgumentException("The dynamicFlow can have one and only one Placeholder Source component.", "dynamicFlow")
        End If

        For Each placeholderComponent In matchingComponentPlaceholders
            Dim placeholderComponentOutput = placeholderComponent.OutputCollection(0)

            ' The last path leaving the placeholder's first output wins. If no path leaves it,
            ' Nothing is returned rather than an exception.
            For Each path As IDTSPath100 In dynamicFlow.PathCollection
                If path.StartPoint.ID = placeholderComponentOutput.ID Then
                    dynamicFlowInput = path.EndPoint
                    Dim breakHere As Integer = path.ID
                End If
            Next
        Next
        Return dynamicFlowInput
    End Function

    ''' <summary>
    ''' Get the dynamic flow output (the component in the dynamic flow that will be connected to the
    ''' user flow). Actually, this retrieves the output feeding the dynamic flow component
    ''' given as input.
    ''' </summary>
    ''' <param name="dynamicFlow">Dynamic flow.</param>
    ''' <param name="dynamicFlowComponent">The component in the dynamic flow being inserted into the user flow.</param>
    ''' <returns>Output to the dynamic flow component.</returns>
    Public Shared Function FindDynamicFlowUpstreamOutput(dynamicFlow As MainPipe,
                                                         dynamicFlowComponent As IDTSComponentMetaData100) As IDTSOutput100
        Dim dynamicFlowInputColumn = dynamicFlowComponent.InputCollection(0)
        ' This stays Nothing when no path reaches the given component's first input.
        Dim upstreamDynamicFlowOutput As IDTSOutput100 = Nothing
        For i As Integer = 0 To dynamicFlow.ComponentMetaDataCollection.Count - 1
            Dim component = dynamicFlow.ComponentMetaDataCollection(i)
            If component.OutputCollection.Count <= 0 Then
                Continue For
            End If
            For j As Integer = 0 To component.OutputCollection.Count - 1
                Dim dynamicFlowOutput = component.OutputCollection(j)
                ' Only the given component's first input is checked, against every output of every
                ' component.
                If dynamicFlow.PathCollection.Cast(Of IDTSPath100)().Any(
                        Function(path) path.EndPoint.ID = dynamicFlowInputColumn.ID And
                                           path.StartPoint.ID = dynamicFlowOutput.ID) Then
                    upstreamDynamicFlowOutput = dynamicFlowOutput
                End If
                If upstreamDynamicFlowOutput IsNot Nothing Then
                    ' This leaves only the output loop. The component loop keeps running, and a
                    ' later matching path would replace the result.
                    Exit For
                End If
            Next
        Next

        Return upstreamDynamicFlowOutput
    End Function

    ''' <summary>
    ''' Find the component input that is fed by the output of the component passed in.
    ''' </summary>
    ''' <param name="dynamicFlow">Dynamic flow.</param>
    ''' <param name="dynamicFlowComponent">The component that will be inserted into the user flow.</param>
    ''' <returns>The input of a component in the dynamic flow that is downstream from the placeholder source in the
    ''' dynamic flow.</returns>
    Public Shared Function FindDynamicFlowDownflowInput(dynamicFlow As MainPipe,
                                                        dynamicFlowComponent As IDTSComponentMetaData100) As IDTSInput100
        Dim dynamicFlowDownflowInput As IDTSInput100 = Nothing
        ' Only the component's first output, and only the first input of each other component, are
        ' considered. The first component found connected to it is returned.
        Dim dynamicFlowPlaceholderSourceOutput = dynamicFlowComponent.OutputCollection(0)
        For i As Integer = 0 To dynamicFlow.ComponentMetaDataCollection.Count - 1
            Dim component = dynamicFlow.ComponentMetaDataCollection(i)
            If component.InputCollection.Count <= 0 Then
                Continue For
            End If
            ' Components with no inputs, such as sources, are skipped above because index 0 would
            ' fail.
            Dim dynamicFlowInput = component.InputCollection(0)
            For Each path As IDTSPath100 In dynamicFlow.PathCollection
                If path.StartPoint.ID = dynamicFlowPlaceholderSourceOutput.ID And
                          path.EndPoint.ID = dynamicFlowInput.ID Then
                    dynamicFlowDownflowInput = dynamicFlowInput
                    Exit For
                End If
            Next
            If dynamicFlowDownflowInput IsNot Nothing Then
                Exit For
            End If
        Next

        Return dynamicFlowDownflowInput
    End Function

    ''' <summary>
    ''' Gets the starting output of the dynamic flow. Note that if there are multiple
    ''' placeholder flows for the same dynamic flow, this may not be the correct
    ''' dynamic flow output. In that case, find the dynamic flow output for a 
    ''' specific placeholder source flow
    ''' </summary>
    ''' <param name="dynamicFlow">The dynamic flow.</param>
    Public Shared Function FindStartOutput(dynamicFlow As MainPipe) As IDTSOutput100
        Dim dynamicFlowOutput As IDTSOutput100 = Nothing
        ' The same class id and type name as FindStartInput, so the same one-and-only-one rule
        ' applies.
        Dim placeholderSources = FindMatchingComponents(dynamicFlow, "{8DC69D45-2AD5-40C6-AAEC-25722F92D6FC}",
                                                        "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource")
        If placeholderSources.Count = 0 Then
            Throw New ArgumentException("The dynamicFlow does not contain a Placeholder Source component.", "dynamicFlow")
        ElseIf placeholderSources.Count <> 1 Then
            Throw New ArgumentException("The dynamicFlow can have one and only one Placeholder Source component.", "dynamicFlow")
        End If

        For Each placeholderSource As IDTSComponentMetaData100 In placeholderSources
            ' The checks above guarantee exactly one item, so this runs once.
            dynamicFlowOutput = placeholderSource.OutputCollection(0)
        Next
        Return dynamicFlowOutput
    End Function

    ''' <summary>
    ''' Find Terminator Destination input
    ''' </summary>
    ''' <param name="dynamicFlow">The dynamic flow.</param>
    Public Shared Function FindEnd(dynamicFlow As MainPipe) As IDTSInput100
        ' This finds the terminator by the same shared class id, distinguished by its type name.
        Dim matchingComponents = FindMatchingComponents(dynamicFlow, "{8DC69D45-2AD5-40C6-AAEC-25722F92D6FC}",
                                                        "ZENMEFEN.TaskFactory.TerminatorDestination.TerminatorDestination")
        If matchingComponents.Count = 0 Then
            Throw New ArgumentException("The dynamicFlow does not contain a Terminator Destination component.",
                                        "dynamicFlow")
        ElseIf matchingComponents.Count <> 1 Then
            Throw New ArgumentException(
                "The dynamicFlow can have one and only one Terminator Destination component.", "dynamicFlow")
        End If

        For Each component In matchingComponents
            ' The count checks guarantee exactly one item here, so this returns its first input.
            Return component.InputCollection(0)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Find Terminator Destination output. This is really the last component of the dynamic subflow placed within
    ''' the placeholder/terminator, but from data flow perspective, it is the component sending data to the terminator,
    ''' so we are calling the Terminator Destination output.
    ''' </summary>
    ''' <param name="dynamicFlow">The dynamic flow.</param>
    Public Shared Function FindEndOutput(dynamicFlow As MainPipe) As IDTSOutput100
        Dim dynamicFlowOutput As IDTSOutput100 = Nothing
        ' This uses the same lookup and checks as FindEnd, but returns the output feeding the
        ' terminator instead of its input.
        Dim matchingComponents = FindMatchingComponents(dynamicFlow, "{8DC69D45-2AD5-40C6-AAEC-25722F92D6FC}",
                                                        "ZENMEFEN.TaskFactory.TerminatorDestination.TerminatorDestination")
        If matchingComponents.Count = 0 Then
            Throw New ArgumentException("The dynamicFlow does not contain a Terminator Destination component.",
                                        "dynamicFlow")
        ElseIf matchingComponents.Count <> 1 Then
            Throw New ArgumentException(
                "The dynamicFlow can have one and only one Terminator Destination component.", "dynamicFlow")
        End If

        For Each terminatorDest In matchingComponents
            ' A terminator without inputs is skipped, and the method then returns Nothing.
            If terminatorDest.InputCollection.Count <= 0 Then
                Continue For
            End If
            Dim terminatorDestInput = terminatorDest.InputCollection(0)
            For Each path As IDTSPath100 In dynamicFlow.PathCollection
                If path.EndPoint.ID = terminatorDestInput.ID Then
                    'get the output from the start point
                    'could get multiple matches, so exit after
                    'first found.
                    dynamicFlowOutput = path.StartPoint
                    Exit For
                End If
            Next
        Next
        Return dynamicFlowOutput
    End Function

    Private Shared Function GetFieldFromRefId(refIdToken As String) As String
        ' For "Columns[Col1]" the brackets are at 7 and 12, so Substring(8, 4) gives "Col1". Only
        ' the first "[" and first "]" are used. A token with no "]" gives a negative length and
        ' throws.
        Dim startBracket As Integer = refIdToken.IndexOf("[", StringComparison.Ordinal)
        Dim endBracket As Integer = refIdToken.IndexOf("]", StringComparison.Ordinal)
        ' The length excludes both brackets: end minus start minus one.
        Return refIdToken.Substring(startBracket + 1, endBracket - startBracket - 1)
    End Function

    ''' <summary>
    ''' Get column name from refId of type Package\Data Flow Name\component[name]...]
    ''' </summary>
    Public Shared Function GetColumnNameFromRefID(refId As String) As String
        ' The column part must be the third dot-separated token. A dot inside any earlier name
        ' shifts the tokens and yields the wrong field or an exception.
        Dim tokens = refId.Split(New String() {"."}, StringSplitOptions.None)
        Return GetFieldFromRefId(tokens(2))
    End Function


    ''' <summary>
    ''' Find a column by name.
    ''' </summary>
    ''' <param name="columnCollection">The column collection.</param>
    ''' <param name="columnId">The column name.</param>
    Public Shared Function FindColumnByName(columnCollection As IDTSVirtualInputColumnCollection100, columnId As String) As IDTSVirtualInputColumn100

        ' Returns Nothing when no column has the name. With duplicate names, the first in
        ' collection order is returned.
        Return columnCollection.OfType(Of IDTSVirtualInputColumn100)().FirstOrDefault(Function(col) col.Name = columnId)

    End Function

    ''' <summary>
    ''' Find a column by name.
    ''' </summary>
    ''' <param name="columnCollection">The column collection.</param>
    ''' <param name="columnId">The column name.</param>
    Public Shared Function FindColumnByName(columnCollection As IDTSInputColumnCollection100, columnId As String) As IDTSInputColumn100

        ' Returns Nothing when no column has the name. With duplicate names, the first in
        ' collection order is returned.
        Return columnCollection.OfType(Of IDTSInputColumn100)().FirstOrDefault(Function(col) col.Name = columnId)

    End Function

    ''' <summary>
    ''' Find a column by name.
    ''' </summary>
    ''' <param name="columnCollection">The column collection.</param>
    ''' <param name="columnId">The column name.</param>
    Public Shared Function FindColumnByName(columnCollection As IDTSOutputColumnCollection100, columnId As String) As IDTSOutputColumn100

        ' Returns Nothing when no column has the name. With duplicate names, the first in
        ' collection order is returned.
        Return columnCollection.OfType(Of IDTSOutputColumn100)().FirstOrDefault(Function(col) col.Name = columnId)

    End Function


End Class
