Imports ZENMEFEN.TaskFactory.Shared
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Namespace ErrorOutputDescription

    ''' <summary>
    ''' Holds one VirtualInputColumn for each virtual column of every attached input, each resolved
    ''' against the first output. The component needs at least one output.
    ''' </summary>
    Public Class VirtualInputColumns
        Private ReadOnly _virtualColumns As ArrayList

        Public Sub New(ByVal metaData As IDTSComponentMetaData100)
            _virtualColumns = Nothing
            Dim output As IDTSOutput100 = metaData.OutputCollection.Item(0)
            _virtualColumns = New ArrayList

            Dim input As IDTSInput100

            For Each input In metaData.InputCollection
                ' Only attached inputs are read.
                If input.IsAttached Then
                    Dim vInput As IDTSVirtualInput100 = input.GetVirtualInput

                    For Each vCol As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
                        Dim virCol As New VirtualInputColumn(input, vCol, output)
                        _virtualColumns.Add(virCol)
                    Next
                End If
            Next
        End Sub

        Public ReadOnly Property Collection() As ArrayList
            Get
                Return _virtualColumns
            End Get
        End Property

        ''' <summary>
        ''' Clears only the used flag. Output IDs and names are kept.
        ''' </summary>
        Public Sub SetAllUnused()
            For Each varCol As VirtualInputColumn In _virtualColumns
                varCol.OutputColumnIsUsed = False
            Next
        End Sub

        ' This code will loop through all of the "virtual" columns using a while
        ' loop. The first time through the while loop, check if the column name
        ' already exists. If that name is found, then nothing happens except that the name
        ' of the "virtual" column is incremented so the next time through the loop,
        ' different name is checked. This continues through the entire "virtual" column collection.
        ' When the while loop exits, the name of the "virtual" column is set to be unique.
        Public Sub SetUniqueAlias(ByVal virCol As VirtualInputColumn)
            Dim name As String = virCol.InputColumnName
            Dim i As Integer = 1
            Dim j As Integer = 0

            Dim foundUnique As Boolean = False
            Do While (Not foundUnique) AndAlso (j < Integer.MaxValue)
                foundUnique = True

                For Each varCol As VirtualInputColumn In _virtualColumns
                    ' The column itself, matched by input ID and lineage ID, is skipped so its own
                    ' current output name never counts as a clash.
                    If varCol.InputId <> virCol.InputId OrElse varCol.InputColumnLineageId <> virCol.InputColumnLineageId Then
                        If name.Equals(varCol.OutputColumnName) Then
                            foundUnique = False
                            name = CStr(virCol.InputColumnName) & "(" & i.ToString & ")"
                            i = i + 1
                            Exit For
                        End If
                    End If
                Next
                j = j + 1
            Loop
            virCol.OutputColumnName = name

        End Sub

    End Class

End Namespace
