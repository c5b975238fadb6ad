' Provides the design-time editor for a data-flow component that describes error output.
' Initialize must run first: it stores the component metadata and service provider, gets the
' pipeline environment service, and builds a catalogue of column details from the other components
' in the data flow. That catalogue is written into the component's "Input Lineage ID" custom
' property as one string, and "Show warning" is set to False. Edit later opens a modal form bound
' to the same metadata and reports whether the user confirmed it.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline.Design
Imports System.Collections.Generic
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Imports Microsoft.SqlServer.Dts.Design

Namespace ErrorOutputDescription.UI
    Public Class ErrorOutputDescriptionUI

        Implements IDtsComponentUI
#Region "Fields"
        Private _md As IDTSComponentMetaData100
        Private _sp As IServiceProvider
        Private _pipelineService As IDtsPipelineEnvironmentService
#End Region


#Region "IDtsComponentUI Members"
#Region "View Methods"
        ''' <summary>
        ''' Returns True only when the form closes with OK, so a Cancel or a window close tells the
        ''' designer that nothing changed. The form is disposed when the Using block exits.
        ''' </summary>
        Public Function Edit(ByVal parentWindow As System.Windows.Forms.IWin32Window, ByVal vars As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal cons As Microsoft.SqlServer.Dts.Runtime.Connections) As Boolean Implements IDtsComponentUI.Edit

            Using form As New ErrorOutputDescriptionForm(_md)
            
                Return form.ShowDialog(parentWindow) = System.Windows.Forms.DialogResult.OK
            End Using
        End Function

        Public Sub Initialize(ByVal dtsComponentMetadata As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider) Implements IDtsComponentUI.Initialize

            _md = dtsComponentMetadata
            _sp = serviceProvider

            ' DirectCast throws if the returned service is some other type. The service is needed
            ' by SetLineageInformation, which is called next.
            _pipelineService = DirectCast(serviceProvider.GetService(GetType(IDtsPipelineEnvironmentService)), IDtsPipelineEnvironmentService)

            ' Runs each time the editor is initialised, so the stored column list reflects the
            ' data flow as it stands when the designer opens the component.
            SetLineageInformation()

            'Hide warning dialog
            _md.CustomPropertyCollection("Show warning").Value = False

        End Sub

        Public Sub Help(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements IDtsComponentUI.Help

            ' Shows a fixed text only; parentWindow is not used.
            MessageBox.Show("This component provides additional information on error.")

        End Sub
#End Region

#Region "Load/Unload Methods"

        ''' <summary>
        ''' Adding or removing the component needs no extra design-time work, so New and Delete do
        ''' nothing.
        ''' </summary>
        Public Sub [New](ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements IDtsComponentUI.New

        End Sub

        Public Sub Delete(ByVal parentWindow As System.Windows.Forms.IWin32Window) Implements IDtsComponentUI.Delete

        End Sub
#End Region

        ''' <summary>
        ''' Collects columns in three passes into one SortedList, and the first entry stored for a
        ''' key wins. Pass one takes input columns of non-source components with a path ending at
        ''' this component, keyed by column ID. Pass two takes input and output columns of every
        ''' other component, keyed by LineageID. Pass three repeats this, keyed by ID. IDs and
        ''' lineage IDs share one key space, so a lineage ID equal to an earlier column ID is
        ''' skipped.
        ''' </summary>
        Private Sub SetLineageInformation()
            ' The host's inner object is used as the data-flow object whose paths and component
            ' list are walked below.
            Dim pipeline As MainPipe = Me._pipelineService.PipelineTaskHost.InnerObject

            Dim list As New SortedList(Of Integer, ColumnInfo)
            For i As Integer = 0 To pipeline.PathCollection.Count - 1

                ' Only paths whose end point belongs to this component count, which finds the
                ' components feeding straight into it.
                If pipeline.PathCollection(i).EndPoint.Component.ID = _md.ID Then
                    Dim currentComponent As IDTSComponentMetaData100 = pipeline.PathCollection(i).StartPoint.Component

                    If currentComponent.ObjectType <> DTSObjectType.DTSObjectTypeDataSource Then


                        For Each input As IDTSInput100 In currentComponent.InputCollection

                            For j As Integer = 0 To input.InputColumnCollection.Count - 1
                                Dim currentColumn As IDTSInputColumn100 = input.InputColumnCollection(j)
                                If currentColumn.IsValid AndAlso Not list.ContainsKey(currentColumn.ID) Then
                                    ' The size passed is Precision when it is non-zero, otherwise
                                    ' Length. For example, a numeric column with precision 18
                                    ' gives 18, and a string with precision 0 and length 50 gives
                                    ' 50.
                                    list.Add(currentColumn.ID, New ColumnInfo(currentColumn.ID, currentColumn.Name, currentColumn.DataType.ToString, If(currentColumn.Precision <> 0, currentColumn.Precision, currentColumn.Length)))

                                End If
                            Next

                        Next
                    End If
                End If

            Next

            'for older support of DbRowCount.
            For Each currentComponent As IDTSComponentMetaData100 In pipeline.ComponentMetaDataCollection
                ' This component's own columns are excluded from both later passes.
                If currentComponent.ID <> _md.ID Then

                    For Each input As IDTSInput100 In currentComponent.InputCollection

                        For j As Integer = 0 To input.InputColumnCollection.Count - 1
                            Dim currentColumn As IDTSInputColumn100 = input.InputColumnCollection(j)
                            If currentColumn.IsValid AndAlso Not list.ContainsKey(currentColumn.LineageID) Then
                                list.Add(currentColumn.LineageID, New ColumnInfo(currentColumn.LineageID, currentColumn.Name, currentColumn.DataType.ToString, If(currentColumn.Precision <> 0, currentColumn.Precision, currentColumn.Length)))

                            End If
                        Next

                    Next
                    For Each output As IDTSOutput100 In currentComponent.OutputCollection
                        For j As Integer = 0 To output.OutputColumnCollection.Count - 1
                            Dim currentColumn As IDTSOutputColumn100 = output.OutputColumnCollection(j)
                            ' Output columns are added without the IsValid check that input
                            ' columns get.
                            If Not list.ContainsKey(currentColumn.LineageID) Then
                                list.Add(currentColumn.LineageID, New ColumnInfo(currentColumn.LineageID, currentColumn.Name, currentColumn.DataType.ToString, If(currentColumn.Precision <> 0, currentColumn.Precision, currentColumn.Length)))
                            End If
                        Next
                    Next
                End If
            Next

            'for older design time verions.
            For Each currentComponent As IDTSComponentMetaData100 In pipeline.ComponentMetaDataCollection
                If currentComponent.ID <> _md.ID Then

                    For Each input As IDTSInput100 In currentComponent.InputCollection
                        For Each col As IDTSInputColumn100 In input.InputColumnCollection
                            If col.IsValid AndAlso Not list.ContainsKey(col.ID) Then
                                list.Add(col.ID, New ColumnInfo(col.ID, col.Name, col.DataType.ToString, If(col.Precision <> 0, col.Precision, col.Length)))
                            End If
                        Next
                    Next
                    For Each output As IDTSOutput100 In currentComponent.OutputCollection
                        For Each col As IDTSOutputColumn100 In output.OutputColumnCollection
                            If Not list.ContainsKey(col.ID) Then
                                list.Add(col.ID, New ColumnInfo(col.ID, col.Name, col.DataType.ToString, If(col.Precision <> 0, col.Precision, col.Length)))
                            End If
                        Next
                    Next
                End If
            Next


            ' Values come out in ascending key order and are joined with nothing in between. An
            ' empty list stores an empty string.
            Dim s As String = ""
            For Each column As ColumnInfo In list.Values
                s += column.ToString()
            Next


            _md.CustomPropertyCollection("Input Lineage ID").Value = s
        End Sub

#End Region

    End Class

End Namespace
