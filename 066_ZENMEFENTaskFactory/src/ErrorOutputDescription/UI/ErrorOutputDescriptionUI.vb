' Supplies the design-time editor for a pipeline component. Initialize stores the component
' metadata, resolves the pipeline environment service and immediately rebuilds the component's
' "Input Lineage ID" property from the columns it finds in the data flow, then resets "Show
' warning" to False. Edit later opens ErrorOutputDescriptionForm over the same metadata and
' reports whether the user confirmed it. The metadata and pipeline service fields are shared
' state, so Initialize must run before Edit or the column scan, because both read them.
Namespace ErrorOutputDescription.UI
    Public Class ErrorOutputDescriptionUI
        Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI
#Region "Variables"
        ''' <summary>
        ''' Metadata of the component being edited; it is set in Initialize and read both by the
        ''' column scan and by the form that Edit opens.
        ''' </summary>
        Dim compMetadata As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100
        Dim svcProvider As IServiceProvider
        ''' <summary>
        ''' Pipeline environment service; its PipelineTaskHost gives CreateInputLineageIDProperty
        ''' access to the whole data flow.
        ''' </summary>
        Dim dtsPipe As Microsoft.SqlServer.Dts.Design.IDtsPipelineEnvironmentService
#End Region

#Region "Pipeline Component UI Implementation Public Members"
        ''' <summary>
        ''' Returns True only when the dialog closes with OK, so Cancel reports no change.
        ''' </summary>
        Public Function Edit(ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal vars As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal cons As Microsoft.SqlServer.Dts.Runtime.Connections) As Boolean Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Edit
            ' The Using block disposes the form after ShowDialog returns, whichever button closed
            ' it.
            Using frmErrorOutputDestionUI As New ErrorOutputDescriptionForm(compMetadata)
                Dim dlgResult As DialogResult = frmErrorOutputDestionUI.ShowDialog(parentWindow)
                Edit = (dlgResult = DialogResult.OK)
            End Using
        End Function

        Public Sub Initialize(ByVal dtsComponentMetadata As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Initialize
            compMetadata = dtsComponentMetadata
            svcProvider = serviceProvider

            ' Must be assigned before CreateInputLineageIDProperty runs, because the scan reads
            ' dtsPipe to reach the MainPipe. If the provider has no such service, dtsPipe stays
            ' Nothing and the scan's first statement throws.
            dtsPipe = CType(serviceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Design.IDtsPipelineEnvironmentService)), Microsoft.SqlServer.Dts.Design.IDtsPipelineEnvironmentService)
            CreateInputLineageIDProperty()
            ' Runs after the scan in every Initialize call, so the flag is reset to False whenever
            ' the UI is initialized.
            compMetadata.CustomPropertyCollection("Show warning").Value = False
        End Sub

        Public Sub Help(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Help
            ' Shows a fixed message box; parentWindow is not passed as its owner.
            MessageBox.Show("This component provides additional information on error.")
        End Sub

        ''' <summary>
        ''' Nothing is done when the component is added; the setup in this class happens in
        ''' Initialize.
        ''' </summary>
        Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.New

        End Sub

        Public Sub [Delete](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements Microsoft.SqlServer.Dts.Pipeline.Design.IDtsComponentUI.Delete

        End Sub
#End Region
#Region "Implementation"
        ''' <summary>
        ''' Get all columns lineage ID from all upstream components
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CreateInputLineageIDProperty()
            Try
                ' The task host's InnerObject is cast to MainPipe so every path and component in
                ' the data flow can be walked, not only this component's own metadata.
                Dim mainPipe As Microsoft.SqlServer.Dts.Pipeline.Wrapper.MainPipe = CType(dtsPipe.PipelineTaskHost.InnerObject, Microsoft.SqlServer.Dts.Pipeline.Wrapper.MainPipe)
                ' Keyed by an integer ID or lineage ID and kept in ascending key order, so the
                ' final string lists columns sorted by that number. The first column stored under
                ' a key wins, and later ones with the same key are skipped. For example, an output
                ' column with lineage ID 12 is ignored if key 12 was already filled by an upstream
                ' input column whose ID is 12.
                Dim columns As SortedList(Of Integer, ColumnInfo) = New SortedList(Of Integer, ColumnInfo)
                For i As Integer = 0 To mainPipe.PathCollection.Count - 1
                    ' Only paths that end at this component are considered, so the first pass
                    ' looks at components that feed it directly.
                    If mainPipe.PathCollection(i).EndPoint.Component.ID = compMetadata.ID Then
                        Dim upstreamComponent As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 = mainPipe.PathCollection(i).StartPoint.Component
                        ' In this first pass, upstream components whose ObjectType differs from
                        ' the value 10 are skipped. They are still included in the two scans of
                        ' all components below.
                        If Not upstreamComponent.ObjectType = CType(10, Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSObjectType) Then Continue For
                        'Add to sortedlist
                        For Each input As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInput100 In upstreamComponent.InputCollection
                            For c As Integer = 0 To input.InputColumnCollection.Count - 1
                                Dim inputColInfo As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 = input.InputColumnCollection(c)
                                ' Columns reported as not valid are left out here and in the other
                                ' input loops; output columns are not checked for validity.
                                If inputColInfo.IsValid = False Then Continue For
                                'Add column to the list
                                If Not columns.ContainsKey(inputColInfo.ID) Then
                                    ' The first pass keys input columns by their own ID. The size
                                    ' stored is Precision when it is non-zero, otherwise Length. A
                                    ' numeric column with precision 18 gives 18; a string column
                                    ' with precision 0 and length 50 gives 50.
                                    columns.Add(inputColInfo.ID, New ColumnInfo(inputColInfo.ID, inputColInfo.Name, inputColInfo.DataType.ToString, If(inputColInfo.Precision = 0, inputColInfo.Length, inputColInfo.Precision)))
                                End If
                            Next
                        Next
                    End If
                Next
                'Loop underlying component
                For Each component As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 In mainPipe.ComponentMetaDataCollection
                    ' The second pass walks every other component in the data flow and keys both
                    ' input and output columns by LineageID rather than ID.
                    If Not component.ID = compMetadata.ID Then
                        'Inputs
                        For Each input As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInput100 In component.InputCollection
                            For c As Integer = 0 To input.InputColumnCollection.Count - 1
                                Dim inputColInfo As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 = input.InputColumnCollection(c)
                                If inputColInfo.IsValid = False Then Continue For
                                'Add column to the list
                                If Not columns.ContainsKey(inputColInfo.LineageID) Then
                                    columns.Add(inputColInfo.LineageID, New ColumnInfo(inputColInfo.LineageID, inputColInfo.Name, inputColInfo.DataType.ToString, If(inputColInfo.Precision = 0, inputColInfo.Length, inputColInfo.Precision)))
                                End If
                            Next
                        Next
                        'Outputs
                        For Each output As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutput100 In component.OutputCollection
                            For c As Integer = 0 To output.OutputColumnCollection.Count - 1
                                Dim outputColInfo As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100 = output.OutputColumnCollection(c)
                                'Add column to the list
                                If Not columns.ContainsKey(outputColInfo.LineageID) Then
                                    columns.Add(outputColInfo.LineageID, New ColumnInfo(outputColInfo.LineageID, outputColInfo.Name, outputColInfo.DataType.ToString, If(outputColInfo.Precision = 0, outputColInfo.Length, outputColInfo.Precision)))
                                End If
                            Next
                        Next
                    End If
                Next
                ' The third pass repeats the walk over all other components but keys columns by
                ' ID. A column whose ID differs from its lineage ID can therefore appear under
                ' both numbers if neither key was taken earlier.
                For Each component As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 In mainPipe.ComponentMetaDataCollection
                    If Not component.ID = compMetadata.ID Then
                        'Inputs
                        For Each input As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInput100 In component.InputCollection
                            For Each inputColInfo As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In input.InputColumnCollection
                                If inputColInfo.IsValid = False Then Continue For
                                'Add column to the list
                                If Not columns.ContainsKey(inputColInfo.ID) Then
                                    columns.Add(inputColInfo.ID, New ColumnInfo(inputColInfo.ID, inputColInfo.Name, inputColInfo.DataType.ToString, If(inputColInfo.Precision = 0, inputColInfo.Length, inputColInfo.Precision)))
                                End If
                            Next
                        Next
                        'Outputs
                        For Each output As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutput100 In component.OutputCollection
                            For Each outputColInfo As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100 In output.OutputColumnCollection
                                'Add column to the list
                                If Not columns.ContainsKey(outputColInfo.ID) Then
                                    columns.Add(outputColInfo.ID, New ColumnInfo(outputColInfo.ID, outputColInfo.Name, outputColInfo.DataType.ToString, If(outputColInfo.Precision = 0, outputColInfo.Length, outputColInfo.Precision)))
                                End If
                            Next
                        Next
                    End If
                Next
                ' The ColumnInfo strings are joined in key order with nothing added between them,
                ' so any separator has to come from ColumnInfo.ToString. A data flow with no
                ' collected columns yields an empty string.
                Dim lineageIDs As String = ""
                For Each colInfo As ColumnInfo In columns.Values
                    lineageIDs = lineageIDs & colInfo.ToString()
                Next
                ' Overwrites the property on each scan, so the stored value reflects the data flow
                ' as it was at the last Initialize.
                compMetadata.CustomPropertyCollection("Input Lineage ID").Value = lineageIDs
            Catch ex As Exception
                ' Throw without an argument rethrows the same exception with its stack trace. A
                ' failure in the scan therefore propagates out of Initialize, and "Show warning"
                ' is not reset.
                Throw
            End Try
        End Sub
#End Region
    End Class
End Namespace
