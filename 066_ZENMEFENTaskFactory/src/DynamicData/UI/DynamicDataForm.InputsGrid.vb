' Builds the rows of the inputs grid from the component's first input and binds them to
' InputsGridControl. The list is built only while _externalColumnMappings is Nothing; later calls
' reuse it and just rebind the grid. Each input column that is not ignored becomes one
' ExternalColumnMapping. When the column has a non-blank MappedColumnID custom property, the row
' is linked to that column of _output. Both _metaDataObject and _output are read, so they must be
' set before the first call.
Imports Microsoft.SqlServer.Dts.Pipeline


Namespace DynamicData.UI
Partial Public Class DynamicDataForm
  Inherits ZENMEFEN.TaskFactory.BaseForm

  ''' <summary>
  ''' Component metadata read by LoadInputsGrid; only InputCollection(0) is used.
  ''' </summary>
  Private _metaDataObject As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100

  Private Enum EditorMode As Integer
    None = 0
    Input = 1
    Output = 2
    Mapping = 3
    Preview = 4
  End Enum

  Private Sub LoadInputsGrid()

    'Check if there are InputColumns in the Inputs Grid
    If _externalColumnMappings Is Nothing Then
      _externalColumnMappings = New List(Of ExternalColumnMapping)
      Dim column As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100
      For Each column In Me._metaDataObject.InputCollection(0).InputColumnCollection
        ' Columns with usage UT_IGNORED get no row in the grid.
        If column.UsageType <> Wrapper.DTSUsageType.UT_IGNORED Then
          Dim inputColumn As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 = Me._metaDataObject.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(column.LineageID)
          Dim externalColumnMapping As New ExternalColumnMapping
          externalColumnMapping.InputColumnIdentifier = inputColumn.IdentificationString
          externalColumnMapping.InputColumnName = inputColumn.Name
          externalColumnMapping.InputDataType = inputColumn.DataType.ToString
          externalColumnMapping.InputLength = inputColumn.Length
          externalColumnMapping.InputPrecision = inputColumn.Precision

          Dim customProperty As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100
          customProperty = SharedMethods.GetCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "MappedColumnID")

          'Grab a reference the mapped output column
          If Not customProperty Is Nothing Then
            'Avoid blank column ids
            If customProperty.Value.ToString.Length > 0 Then
              'Need to check if a mappedColumn exists which may be the case if XML is Loaded
              Dim mappedOutputColumn As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100 = Nothing
              Try
                ' The property value is the key into the output column collection. If the lookup
                ' throws, mappedOutputColumn stays Nothing and the row is added with no external
                ' column.
                mappedOutputColumn = Me._output.OutputColumnCollection.Item(customProperty.Value.ToString)
              Catch ex As Exception
              End Try


              If Not mappedOutputColumn Is Nothing Then
                externalColumnMapping.ExternalColumnIdentifer = mappedOutputColumn.IdentificationString
                ' Name, data type and length are joined with pipes, so a DT_WSTR column Name of
                ' length 50 reads Name|DT_WSTR|50.
                externalColumnMapping.ExternalColumnName = mappedOutputColumn.Name & "|" & mappedOutputColumn.DataType.ToString & "|" & mappedOutputColumn.Length
              End If
            End If
          End If

          _externalColumnMappings.Add(externalColumnMapping)
        End If
      Next


    End If

    ' The grid is rebound on every call, including when the cached list is reused.
    Me.InputsGridControl.DataSource = _externalColumnMappings

  End Sub

  Private Sub InputColumnsLookupEdit_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles InputColumnsLookupEdit.EditValueChanged
  End Sub

End Class
End Namespace
