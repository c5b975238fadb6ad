' Locates the boundary components and connection points of a dynamic data flow pipeline, and
' extracts column names from reference IDs. The placeholder-source and terminator-destination
' lookups all go through FindMatchingComponents with the same component class ID, narrowed by the
' UserComponentTypeName custom property. Each of them requires exactly one match before returning
' that component's first output or input, or the path endpoint joined to it. The other finders
' walk MainPipe.PathCollection, comparing endpoint IDs to link a given component with its
' neighbours. The column helpers resolve a name to a virtual, input or output column.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.Text.RegularExpressions
Imports System.Linq
''' <summary>
''' Collection of helper methods and extensions to work with the Dynamic Dataflow
''' </summary>
Public Class DynamicFlowHelper

#Region "Component Finder Methods"

    ''' <param name="partialMatch">When true, matches to components which match a part of the User Component Type Name. When False, uses an exact comparison.</param>
    Public Shared Function FindMatchingComponents(ByVal dynamicFlow As MainPipe, ByVal componentClassId As String, Optional ByVal userComponentTypeName As String = "", Optional ByVal partialMatch As Boolean = True) As IEnumerable(Of IDTSComponentMetaData100)
        ' Matches are collected eagerly into a list in ComponentMetaDataCollection order, so
        ' callers can take Count without scanning the pipeline again.
        Dim returnValue As New List(Of IDTSComponentMetaData100)
        For i = 0 To dynamicFlow.ComponentMetaDataCollection.Count - 1
            Dim component As IDTSComponentMetaData100 = dynamicFlow.ComponentMetaDataCollection(i)
            ' The class ID must match exactly. Every placeholder and terminator lookup in this
            ' file passes the same class ID and tells components apart only by
            ' UserComponentTypeName.
            If component.ComponentClassID = componentClassId Then
                ' When no type name is given, every component of the class matches and
                ' partialMatch is ignored.
                If String.IsNullOrEmpty(userComponentTypeName) Then
                    returnValue.Add(component)
                    Continue For
                End If
                ' Assumes that each component of this class carries a UserComponentTypeName custom
                ' property.
                Dim actualUserComponentTypeName As String = component.CustomPropertyCollection("UserComponentTypeName").Value.ToString
                If userComponentTypeName.Equals(actualUserComponentTypeName, StringComparison.OrdinalIgnoreCase) Then
                    returnValue.Add(component)
                ElseIf partialMatch Then
                    ' Partial matching is a case-insensitive prefix test, not a substring test:
                    ' searching for "A.B" accepts a stored "a.b, Version=1" but not "X.A.B".
                    If actualUserComponentTypeName.StartsWith(userComponentTypeName, StringComparison.OrdinalIgnoreCase) Then
                        returnValue.Add(component)
                    End If
                End If
            End If
        Next
        Return returnValue
    End Function

    Public Shared Function FindStartInput(ByVal dynamicFlow As MainPipe) As IDTSInput100
        Dim startInput As IDTSInput100 = Nothing
        ' The placeholder source is found by prefix match on its type name, so a stored name with
        ' extra text after it still matches.
        Dim sources = FindMatchingComponents(dynamicFlow, "{2E42D45B-F83C-400F-8D77-61DDE6A7DF29}", "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource", True)
        ' Zero matches and several matches are both rejected, so the loop below runs exactly once.
        If sources.Count = 0 Then Throw New ArgumentException("The dynamicFlow does not contain a Placeholder Source component.", "dynamicFlow")
        If sources.Count <> 1 Then Throw New ArgumentException("The dynamicFlow can have one and only one Placeholder Source component.", "dynamicFlow")
        For Each src In sources
            Dim outputToRemove = src.OutputCollection(0)
            For Each path As IDTSPath100 In dynamicFlow.PathCollection
                If path.StartPoint.ID = outputToRemove.ID Then
                    ' Gives the input at the far end of the placeholder's first output. If that
                    ' output feeds several paths, the last one scanned wins; if it feeds none, the
                    ' result stays Nothing.
                    startInput = path.EndPoint
                    Dim pathId As Integer = path.ID
                End If
            Next
        Next
        Return startInput
    End Function

    ''' <summary>
    ''' Finds the Output leaving the Data Flow component (exposed as a Transformation Input). 
    ''' </summary>
    Public Shared Function FindDynamicFlowUpstreamOutput(ByVal dynamicFlow As MainPipe, ByVal dynamicFlowComponent As IDTSComponentMetaData100) As IDTSOutput100
        Dim endOutput As IDTSOutput100 = Nothing
        ' Only the component's first input is considered, so the component must have at least one
        ' input.
        Dim input = dynamicFlowComponent.InputCollection(0)

        For i = 0 To dynamicFlow.ComponentMetaDataCollection.Count - 1
            Dim comp = dynamicFlow.ComponentMetaDataCollection(i)
            If comp.OutputCollection.Count > 0 Then
                For j = 0 To comp.OutputCollection.Count - 1
                    Dim output = comp.OutputCollection(j)
                    ' A path qualifies when it ends at that input and starts at this output. The
                    ' result is therefore the upstream output feeding the component, or Nothing
                    ' when the input is unconnected.
                    If dynamicFlow.PathCollection.Cast(Of IDTSPath100).Any(Function(path) path.EndPoint.ID = input.ID And path.StartPoint.ID = output.ID) Then
                        endOutput = output
                    End If
                    ' Stops scanning this component's outputs after a match. The outer loop keeps
                    ' running, but each later component is left after its first output is checked.
                    If endOutput IsNot Nothing Then Exit For
                Next
            End If
        Next
        Return endOutput
    End Function

    Public Shared Function FindDynamicFlowDownflowInput(ByVal dynamicFlow As MainPipe, ByVal dynamicFlowComponent As IDTSComponentMetaData100) As IDTSInput100
        Dim endInput As IDTSInput100 = Nothing
        ' Only the component's first output is followed, and for each candidate only its first
        ' input is checked. A path into a second input is therefore not found, and Nothing is
        ' returned.
        Dim output = dynamicFlowComponent.OutputCollection(0)

        For i = 0 To dynamicFlow.ComponentMetaDataCollection.Count - 1
            Dim comp = dynamicFlow.ComponentMetaDataCollection(i)
            If comp.InputCollection.Count > 0 Then
                Dim input = comp.InputCollection(0)
                For Each path As IDTSPath100 In dynamicFlow.PathCollection
                    If path.StartPoint.ID = output.ID And path.EndPoint.ID = input.ID Then
                        endInput = input
                        Exit For
                    End If
                Next
                ' Leaves the outer loop on the first hit, so the result is the first connected
                ' component in collection order.
                If endInput IsNot Nothing Then Exit For
            End If
        Next
        Return endInput
    End Function

    Public Shared Function FindStartOutput(ByVal dynamicFlow As MainPipe) As IDTSOutput100
        Dim startOutput As IDTSOutput100 = Nothing
        Dim sources = FindMatchingComponents(dynamicFlow, "{2E42D45B-F83C-400F-8D77-61DDE6A7DF29}", "ZENMEFEN.TaskFactory.PlaceholderSource.PlaceholderSource", True)
        If sources.Count = 0 Then Throw New ArgumentException("The dynamicFlow does not contain a Placeholder Source component.", "dynamicFlow")
        If sources.Count <> 1 Then Throw New ArgumentException("The dynamicFlow can have one and only one Placeholder Source component.", "dynamicFlow")
        For Each src In sources
            ' Unlike FindStartInput, this returns the placeholder's own first output rather than
            ' the input it connects to.
            startOutput = src.OutputCollection(0)
        Next
        Return startOutput
    End Function

    Public Shared Function FindEnd(ByVal dynamicFlow As MainPipe) As IDTSInput100
        ' Mirrors the placeholder checks: there must be exactly one terminator destination,
        ' matched by type-name prefix, or an ArgumentException is thrown.
        Dim terminators = FindMatchingComponents(dynamicFlow, "{2E42D45B-F83C-400F-8D77-61DDE6A7DF29}", "ZENMEFEN.TaskFactory.TerminatorDestination.TerminatorDestination", True)
        If terminators.Count = 0 Then Throw New ArgumentException("The dynamicFlow does not contain a Terminator Destination component.", "dynamicFlow")
        If terminators.Count <> 1 Then Throw New ArgumentException("The dynamicFlow can have one and only one Terminator Destination component.", "dynamicFlow")
        For Each dest In terminators
            ' Returns the terminator's first input directly, whether or not any path reaches it.
            Return dest.InputCollection(0)
        Next
        Return Nothing
    End Function

    Public Shared Function FindEndOutput(ByVal dynamicFlow As MainPipe) As IDTSOutput100
        Dim terminators = FindMatchingComponents(dynamicFlow, "{2E42D45B-F83C-400F-8D77-61DDE6A7DF29}", "ZENMEFEN.TaskFactory.TerminatorDestination.TerminatorDestination", True)
        If terminators.Count = 0 Then Throw New ArgumentException("The dynamicFlow does not contain a Terminator Destination component.", "dynamicFlow")
        If terminators.Count <> 1 Then Throw New ArgumentException("The dynamicFlow can have one and only one Terminator Destination component.", "dynamicFlow")
        Dim endOutput As IDTSOutput100 = Nothing

        ' The result stays Nothing when the terminator has no input or no path ends at its first
        ' input. Otherwise it is the output of the component just before the terminator.
        For Each terminator In terminators
            If terminator.InputCollection.Count > 0 Then
                Dim terminatorInput = terminator.InputCollection(0)
                For Each path As IDTSPath100 In dynamicFlow.PathCollection
                    If path.EndPoint.ID = terminatorInput.ID Then
                        ' Uses path.StartPoint, the output actually connected to the terminator,
                        ' which need not be the upstream component's first output.
                        endOutput = path.StartPoint
                        Exit For
                    End If
                Next
            End If
        Next
        Return endOutput
    End Function

#End Region

#Region "Column Mapping Helpers"

    Private Shared Function GetIndexValue(refIdPart As String) As String
        ' Takes the text between the first "[" and the first "]": "Columns[Amount]" gives startix
        ' 7 and endix 14, and Substring(8, 6) returns "Amount". With no brackets both indexes are
        ' -1 and Substring throws ArgumentOutOfRangeException.
        Dim startix As Integer = refIdPart.IndexOf("[", StringComparison.Ordinal)
        Dim endix As Integer = refIdPart.IndexOf("]", StringComparison.Ordinal)
        Return refIdPart.Substring(startix + 1, endix - startix - 1)
    End Function

    Public Shared Function GetColumnNameFromRefID(refId As String) As String
        ' For a reference ID such as "Flow\Src.Outputs[Out].Columns[Amount]", the split gives
        ' three parts and the third, "Columns[Amount]", holds the column name. A dot inside an
        ' earlier name shifts which part lands at index 2.
        Dim splitParts As String() = refId.Split(New String() {"."}, StringSplitOptions.None)
        Return GetIndexValue(splitParts(2))
    End Function

    ''' <summary>
    ''' Find a column with the given name, if it exists, on the column collection.
    ''' </summary>
    ''' <param name="columnCollection">The collection to search.</param>
    ''' <param name="columnId">The name of the column, not the lineage ID.</param>
    Public Shared Function FindColumnByName(ByVal columnCollection As IDTSVirtualInputColumnCollection100, ByVal columnId As String) As IDTSVirtualInputColumn100
        ' Compares names with the VB = operator, which is case-sensitive under the default Option
        ' Compare Binary, and returns the first match or Nothing. The two overloads below work the
        ' same way on input and output columns.
        Return columnCollection.OfType(Of IDTSVirtualInputColumn100)().FirstOrDefault(Function(x) x.Name = columnId)
    End Function

    ''' <summary>
    ''' Find a column with the given name, if it exists, on the column collection.
    ''' </summary>
    ''' <param name="columnCollection">The collection to search.</param>
    ''' <param name="columnId">The name of the column, not the lineage ID.</param>
    Public Shared Function FindColumnByName(ByVal columnCollection As IDTSInputColumnCollection100, ByVal columnId As String) As IDTSInputColumn100
        ' OfType skips any item that is not an IDTSInputColumn100 instead of failing on a cast.
        Return columnCollection.OfType(Of IDTSInputColumn100)().FirstOrDefault(Function(x) x.Name = columnId)
    End Function

    ''' <summary>
    ''' Find a column with the given name, if it exists, on the column collection.
    ''' </summary>
    ''' <param name="columnCollection">The collection to search.</param>
    ''' <param name="columnId">The name of the column, not the lineage ID.</param>
    Public Shared Function FindColumnByName(ByVal columnCollection As IDTSOutputColumnCollection100, ByVal columnId As String) As IDTSOutputColumn100
        Return columnCollection.OfType(Of IDTSOutputColumn100)().FirstOrDefault(Function(x) x.Name = columnId)
    End Function

#End Region

End Class
