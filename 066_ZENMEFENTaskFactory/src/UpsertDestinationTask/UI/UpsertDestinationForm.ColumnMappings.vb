' Writes the column mappings chosen on the form into the data flow component's metadata when the
' form saves. SaveColumnMappings clears the first input's external metadata, then rebuilds one
' external column for each mapped destination column found in the supplied table metadata. It
' marks the matching upstream columns as read-only inputs and tags them with key, identity and
' update-match custom properties. The update-match pairs come from RetrieveMappingsForUpdate,
' which reads either the checked tree list rows or the two hash column combo boxes, depending on
' the selected update method. After the mapping pass, RemoveMappedInputColumnsNotInUse sets input
' columns lacking a destination mapping property back to ignored, and only after that is the row
' flag column added, so this order must be kept.
#Region "Imports"

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports Microsoft.SqlServer.Dts.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.Base.UI.Base
Imports ZENMEFEN.Base.UI.MessageBox
Imports ZENMEFEN.Core.Base
Imports ZENMEFEN.TaskFactory.Core45.Enums
Imports ZENMEFEN.TaskFactory.UpsertDestinationTask
Imports PW_TaskFactory.Core45.SharedMethods
Imports PWTaskFactory.Core140.Base.Tasks
Imports PWTaskFactory.Core45.SharedCollections

#End Region

Namespace UpsertDestinationTask.UI

    ''' <summary>
    ''' Class UpsertDestinationForm.
    ''' </summary>
    Partial Public Class UpsertDestinationForm
        Inherits MappedColumnsBaseForm

#Region "Instance Variables"

#Region "Data Flow Variables"

        ''' <summary>
        ''' The _parent data flow item
        ''' </summary>
        Private ReadOnly _parentComponent As IDTSComponentMetaData100

        ''' <summary>
        ''' The _parent component instance
        ''' </summary>
        Private ReadOnly _parentInstance As CManagedComponentWrapper

#End Region

#Region "Controls"

#End Region

#End Region


#Region "Column Mappings"


#Region "Column Mappings"

        ''' <summary>
        ''' The _column mapping source columns
        ''' </summary>
        Private _columnMappingSourceColumns As List(Of ColumnMapping)

#End Region

#Region "Save Column Mappings"

        ''' <summary>
        ''' Rebuilds the component's input and external metadata from currentMappings and returns
        ''' only the mappings whose DestinationColumn names a column in destinationMetaDataTAble,
        ''' each with IsDestinationIdentity copied from that column. It throws when currentMappings
        ''' is Nothing, when nothing could be mapped, when upserting with isUsingUpdate and no key,
        ''' or when the user chooses to go back and define a key. The metaData argument is passed
        ''' only to RemovePropertiesFromInputColumns.
        ''' </summary>
        Protected Function SaveColumnMappings(metaData As IDTSComponentMetaData100, currentMappings As List(Of ColumnMapping),
                                  destinationMetaDataTAble As List(Of ExternalMetadataColumnCopy), Optional isUsingUpdate As Boolean = True) As List(Of ColumnMapping)

            'Before the destination metadata is accessed, it's necessary to set all of the IDTSInputColumn100.ExternalMetadataColumnID property value to 0. If these values are not set to 0, 
            'an error is thrown, stating that the value is invalid. First, set these values to 0
            For Each metadataField As IDTSInputColumn100 In _parentComponent.InputCollection(0).InputColumnCollection
                metadataField.ExternalMetadataColumnID = 0
            Next

            ' Remove the external metadata columns from the input, the virtual input, and all of the input columns.
            RemovePropertiesFromInputColumns(metaData)

            'this list contains the column mappings that were accessed when the component was commited
            Dim mappings As New List(Of ColumnMapping)

            ' Set when any found mapping has IsKey; it decides the key validation after the loop.
            Dim hasKey As Boolean = False

            ' Set for each mapping whose destination column is found, even one without an input
            ' column; if it stays False the save fails.
            Dim hasMapping As Boolean = False

            If currentMappings IsNot Nothing Then
                ' The update method is read once and reused inside the loop, so every mapping sees
                ' the same choice.
                Dim method As UpsertUpdateMethod = CType(DirectCast(UpdateMethodComboBox.SelectedItem, ListItem).Value, UpsertUpdateMethod)

                Dim updateMapping As List(Of ColumnMapping) = Nothing
                ' With UseNothing no update-match pairs are gathered and updateMapping stays
                ' Nothing, which the check inside the loop also tests.
                If method <> UpsertUpdateMethod.UseNothing Then
                    updateMapping = RetrieveMappingsForUpdate()
                End If

                Dim destinationInput As IDTSInput100 = _parentComponent.InputCollection(0)

                Dim virutalInput As IDTSVirtualInput100 = destinationInput.GetVirtualInput()
                Dim virtualInputColumns As IDTSVirtualInputColumnCollection100 = virutalInput.VirtualInputColumnCollection

                ' Every external column is recreated below, so columns for destinations that are
                ' no longer mapped disappear.
                destinationInput.ExternalMetadataColumnCollection.RemoveAll()

                For Each columnMap In currentMappings
                    Dim columnMapLocal As ColumnMapping = columnMap

                    Dim foundColumn As ExternalMetadataColumnCopy
                    ' A mapping whose destination name is not in the table metadata is skipped and
                    ' left out of the returned list.
                    foundColumn = (From meta In destinationMetaDataTAble Where meta.Name = columnMapLocal.DestinationColumn Select meta).FirstOrDefault()

                    If foundColumn IsNot Nothing Then
                        columnMapLocal.IsDestinationIdentity = foundColumn.IsIdentity
                        mappings.Add(columnMapLocal)

                        Dim destinationm100 As IDTSExternalMetadataColumn100
                        ' Because the collection was emptied above, the indexer only succeeds when
                        ' an earlier mapping in this loop already created a column with the same
                        ' destination name. Otherwise it throws, and the Catch creates the column,
                        ' copying type, length, precision, scale and code page from the table
                        ' metadata. For example, two mappings to a destination named Amount share
                        ' one external column.
                        Try
                            destinationm100 = destinationInput.ExternalMetadataColumnCollection(columnMapLocal.DestinationColumn)
                        Catch
                            destinationm100 = destinationInput.ExternalMetadataColumnCollection.New()
                            destinationm100.Name = columnMapLocal.DestinationColumn
                            destinationm100.DataType = foundColumn.DataType
                            destinationm100.Length = foundColumn.Length
                            destinationm100.Precision = foundColumn.Precision
                            destinationm100.Scale = foundColumn.Scale
                            destinationm100.CodePage = foundColumn.CodePage
                        End Try

                        ' map the input and destination columns together
                        If Not String.IsNullOrEmpty(columnMapLocal.InputColumnID) Then

                            ' get the virtual input column in order to use it to set the corresponding input column
                            ' this is analogous to setting a component's input column to use a particular external column,
                            ' then setting a particular upstream component's column to be used as that component's input column
                            Dim vColumn As IDTSVirtualInputColumn100 = virtualInputColumns.GetVirtualInputColumnByLineageID(Convert.ToInt32(columnMapLocal.InputColumnID))

                            ' use the instance to set the corresponding input column on the parent input
                            Dim pInputColumn As IDTSInputColumn100 = _parentInstance.SetUsageType(destinationInput.ID, virutalInput, vColumn.LineageID, DTSUsageType.UT_READONLY)

                            ' The mapping's input column ID is used as a lineage ID. SetUsageType
                            ' returns the input column for it, and linking that column here to the
                            ' external column ties the upstream data to the destination column.
                            pInputColumn.ExternalMetadataColumnID = destinationm100.ID

                            AddOrUpdateMappingProperty(columnMapLocal.DestinationColumn, pInputColumn)

                            ' check if the column is also being used as a key column
                            AddOrUpdateColumnProperty(columnMapLocal.IsKey, pInputColumn, "IsKeyColumn",
                                                      "Is Column A Key Column")

                            ' The identity flag comes from the table metadata copied onto the
                            ' mapping above, not from the form.
                            AddOrUpdateColumnProperty(columnMapLocal.IsDestinationIdentity, pInputColumn, "IsIdentityColumn",
                                                      "Is Column An Identity Column")

                            If method <> UpsertUpdateMethod.UseNothing AndAlso updateMapping IsNot Nothing Then
                                ' Only the first update mapping whose InputColumn equals this
                                ' input column's name is applied; Exit For ignores any later
                                ' duplicates.
                                For Each map As ColumnMapping In updateMapping

                                    If map.InputColumn = pInputColumn.Name Then

                                        AddOrUpdateColumnProperty(True, pInputColumn, "UseAsUpdateMatchColumn",
                                                                  "Set to true if the column will be used as a column match during updates")

                                        ' A match with no destination column is still marked as an
                                        ' update match but gets no UpdateMethodDestinationColumn
                                        ' property.
                                        If String.IsNullOrEmpty(map.DestinationColumn) Then
                                            Exit For
                                        End If

                                        AddOrUpdateColumnProperty(map.DestinationColumn, pInputColumn, "UpdateMethodDestinationColumn",
                                                                  "Update Method Destination Column")

                                        Exit For

                                    End If
                                Next
                            End If
                        End If

                        hasMapping = True

                        If columnMapLocal.IsKey Then
                            hasKey = True
                        End If
                    Else
                        ' Skipping here leaves hasMapping and hasKey untouched, so a key set on an
                        ' unfound destination does not count.
                        Continue For
                    End If
                Next

                ' remove the mapped input columns which are not used
                RemoveMappedInputColumnsNotInUse(virutalInput, destinationInput)

                ' The DoNothing choice selects the Else branch, which handles the row flag column
                ' and only warns about a missing key.
                Dim isUpserting As Boolean = (CInt(DirectCast(UpsertMethodCombobox.SelectedItem, ListItem).Value) <> UpsertMethod.DoNothing)

                If isUpserting Then

                    ' With isUsingUpdate False, an upsert may save without a key.
                    If Not hasKey And isUsingUpdate Then
                        Throw New Exception(
                            "The mappings do not have a key selected for the destination table. A key must be selected.")
                    End If
                Else
                    ' This runs after RemoveMappedInputColumnsNotInUse, which queues a column
                    ' carrying IsRowFlagColumn for ignoring, so moving it earlier would drop the
                    ' row flag input. Any failure here, such as no selected item or a name not
                    ' found in the virtual input, is swallowed, and the save goes on without a row
                    ' flag column.
                    Try
                        Dim vFlagColumn As IDTSVirtualInputColumn100 =
                                virutalInput.VirtualInputColumnCollection(Me.RowFlagColumnCombobox.SelectedItem.ToString())
                        Dim rowFlagInput As IDTSInputColumn100 = _parentInstance.SetUsageType(destinationInput.ID, virutalInput, vFlagColumn.LineageID, DTSUsageType.UT_READONLY)

                        AddOrUpdateColumnProperty(True, rowFlagInput, "IsRowFlagColumn", "Is Row Flag Column")
                    Catch ex As Exception

                    End Try


                    If Not hasKey Then

                        Dim result As DialogResult = MessageHandler.ShowMessage(
                            "A key has not been defined. If any updates or deletes are detected during the Upsert process they will be redirected to the error output. Would you like to define a key before saving?",
                            "No key defined", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, Nothing)

                        If result = DialogResult.Yes Then
                            ' Throwing aborts the save so the user can return to the form and add
                            ' a key; answering No keeps the mappings.
                            Throw New Exception("")
                        End If

                    End If
                End If
                'if no mappings were returned, throw an exception because the task needs to have at least one column mapping
                If Not hasMapping Then
                    ' This check runs after the key checks, so an empty mapping set while
                    ' upserting with isUsingUpdate reports the missing key first.
                    Throw New Exception("You must map at least one column before saving.")
                End If
            Else
                Throw New Exception("The mappings need to be set before saving.")
            End If

            Return mappings
        End Function

        ''' <summary>
        ''' Removes the mapped input columns no longer in used.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub RemoveMappedInputColumnsNotInUse(virtualInput As IDTSVirtualInput100, input As IDTSInput100)
            ' A column that cannot be set to ignored is skipped, and the remaining removals go on.
            Try
                ' Lineage IDs are gathered first and changed in a second pass, because setting a
                ' column to ignored removes it from the InputColumnCollection being enumerated.
                Dim removeInputColumns As New List(Of Integer)
                For Each column As IDTSInputColumn100 In input.InputColumnCollection
                    ' A column is kept only when it has a DestinationColumn custom property and no
                    ' IsRowFlagColumn property. All others, including a previously added row flag
                    ' column, are queued for removal.
                    If SharedMethods.GetCustomPropertyInCollection(column.CustomPropertyCollection,
                                                                   "DestinationColumn") IsNot Nothing AndAlso
                       SharedMethods.GetCustomPropertyInCollection(column.CustomPropertyCollection,
                                                                   "IsRowFlagColumn") Is Nothing Then
                        Continue For
                    End If
                    removeInputColumns.Add(column.LineageID)
                Next

                For Each lineageId As Integer In removeInputColumns
                    Try
                        Dim vInputColumn =
                                virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(lineageId)

                        ' Setting UT_IGNORED drops the input column from the input; the returned
                        ' value is not used.
                        Dim inputColumn =
                                _parentInstance.SetUsageType(input.ID, virtualInput,
                                                             vInputColumn.LineageID, DTSUsageType.UT_IGNORED)
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception

            End Try
        End Sub

#End Region

#Region "Column Mappings For Firds Within Their Respective GroupBoxes"

        ''' <summary>
        ''' Retrieves the mappings update.
        ''' </summary>
        ''' <returns></returns>
        Private Function RetrieveMappingsForUpdate() As List(Of ColumnMapping)
            ' Returns an empty list for any update method other than the expression and hash ones.
            Dim columnMappings As New List(Of ColumnMapping)
            Dim updateMethod As UpsertUpdateMethod = CType(DirectCast(UpdateMethodComboBox.SelectedItem, ListItem).Value, UpsertUpdateMethod)

            If updateMethod = UpsertUpdateMethod.UseExpressions Then
                ' Only root-level nodes are read, and each checked one contributes its InputColumn
                ' and DestinationColumn cell values.
                For Each node As TreeListNode In TreeList1.Nodes
                    If node.Checked Then
                        columnMappings.Add(
                            New ColumnMapping() _
                            With {
                                .InputColumn = node.Item("InputColumn").ToString(),
                                .DestinationColumn = node.Item("DestinationColumn").ToString()
                            })
                    End If
                Next
            ElseIf updateMethod = UpsertUpdateMethod.UseHashValueForDestinationComparisonSkipNull _
                    Or updateMethod = UpsertUpdateMethod.UseHashValueForDestinationComparisonStandard Then
                ' Hash comparison uses exactly one pair, taken from the two combo boxes. Both must
                ' have a selection, or ToString on Nothing throws to the caller.
                Dim hashMatching As New ColumnMapping() _
                    With {
                        .InputColumn = Me.SourceUpdateMethodColumnComboBox.SelectedItem.ToString(),
                        .DestinationColumn = Me.DestinationUpdateMethodColumnComboBox.SelectedItem.ToString()
                    }
                columnMappings.Add(hashMatching)
            End If
            Return columnMappings
        End Function

#End Region

#Region "Key Property Setting methods"

        ''' <summary>
        ''' Returns True when any mapping in _columnMappingSourceColumns with an input column ID
        ''' refers to a virtual input column named columnName. The field must be set before the
        ''' call, and each stored ID must be a lineage ID present in the first input's virtual
        ''' input.
        ''' </summary>
        Private Function IsColumnUsedForMatchinUpdate(columnName As String) As Boolean
            Dim virtualInputColumns As IDTSVirtualInputColumnCollection100 =
                    _parentComponent.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection

            Dim isMatchUpdate As Boolean = False
            For Each column As ColumnMapping In Me._columnMappingSourceColumns
                If Not String.IsNullOrEmpty(column.InputColumnID) Then
                    Dim vColumn As IDTSVirtualInputColumn100 = virtualInputColumns.GetVirtualInputColumnByLineageID(Convert.ToInt32(column.InputColumnID))
                    If vColumn.Name = columnName Then
                        isMatchUpdate = True
                        ' The first matching name ends the search.
                        Exit For
                    End If
                End If
            Next

            Return isMatchUpdate
        End Function

#End Region

#End Region

    End Class

End Namespace
