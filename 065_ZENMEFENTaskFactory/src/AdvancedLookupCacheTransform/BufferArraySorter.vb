' Orders column descriptions ascending by buffer index, so sorting a column list with this
' comparer puts the columns in pipeline buffer order.
Imports System.Collections.Generic
Imports Microsoft.SqlServer.Dts.Pipeline

Namespace AdvancedLookupCacheTransform
Public Class BufferArraySorter
    Implements IComparer(Of BasePipelineComponent.ColumnInfo)

    Public Function Compare(x As BasePipelineComponent.ColumnInfo, y As BasePipelineComponent.ColumnInfo) As Integer Implements IComparer(Of BasePipelineComponent.ColumnInfo).Compare
        ' Example: buffer indexes 3 and 5 give -1, and equal indexes give 0.
        Select Case x.BufferIndex
            Case Is > y.BufferIndex
                Return 1
            Case y.BufferIndex
                Return 0
            Case Else
                Return -1
        End Select
    End Function
End Class
End Namespace
