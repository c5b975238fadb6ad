' Refreshes the upsert destination's metadata when the button is clicked. It checks that a
' connection manager and a destination table are chosen; the table is either picked from a list or
' read from a package variable. It writes that name into DESTINATION_TABLE_NAME, has the
' design-time component rebuild its metadata while connections are held, then reloads the
' destination's columns, merges them into the column mappings and redraws the mapping tables.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.UpsertDestinationTask.UI
Imports ZENMEFEN.TaskFactory.UpsertDestinationTask
Imports ZENMEFEN.TaskFactory.SCD.ComponentUtilities
Imports System.Data.OleDb

Namespace UpsertDestinationTask.UI
    Partial Public Class UpsertDestinationForm
        Inherits MappedColumnsBaseForm

#Region " Fields "
#End Region


#Region "Event Handlers"
        Private Sub RefreshMetadataButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshMetadataButton.Click

            Try

                Dim name As String = String.Empty

                ' In offline mode no connection can be opened, so stop before any metadata work.
                If IsPackageInOfflineMode(GetSelectedConnectionManager) Then
                    MessageHandler.ShowMessage("Package is in offline mode. Cannot retrieve list of tables.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Exit Sub
                End If

                ' The loading indicator is shown from here on; each Exit Sub below still runs the
                ' Finally block, which hides it.
                ShowLoading("", "Refreshing Metadata...")

                If cboDestinationConnectionManager.SelectedItem.ToString = SelectConnectionManager Then
                    MessageHandler.ShowMessage("Please select a connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Exit Sub
                End If

                ' In table-from-variable mode the table name is the current value of the selected
                ' package variable, not a list item.
                If CInt(DirectCast(TableAccessModeCombobox.SelectedItem, ListItem).Value) = Enums.UpsertAccessModeEnum.TableFromVariable Then
                    If TableVariableCombobox.SelectedItem.ToString = SelectNewVariable Then
                        MessageHandler.ShowMessage("You must select a variable for the destination table.", _
                        "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                        Exit Sub
                    Else
                        name = mVariables.Item(TableVariableCombobox.SelectedItem.ToString).Value.ToString
                    End If
                Else
                    If cboDestinationTableName.SelectedItem Is Nothing Then
                        MessageHandler.ShowMessage("Please choose a destination table first", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                        Exit Sub
                    Else
                        name = cboDestinationTableName.SelectedItem.ToString
                    End If
                End If

                ' This must be set before ReinitializeMetaData so the component rebuilds its
                ' metadata for this table.
                mMetaData.CustomPropertyCollection("DESTINATION_TABLE_NAME").Value = name

                'Need to reacquire connections in order to reinitialize metadata
                mDesignTimeComponent.AcquireConnections(Nothing)
                ' The nested Finally releases the connections acquired above even if
                ' reinitialisation throws, before the outer Catch reports the error.
                Try
                    mDesignTimeComponent.ReinitializeMetaData()
                Finally
                    mDesignTimeComponent.ReleaseConnections()
                End Try

                'Updates the external metadata columns for the input columns combo box
                mExternalColumnsCopy = GetDestinationSchemaTableColumns(name, _
                                                                        cboDestinationConnectionManager.SelectedItem.ToString, _
                                                                        mConnections)

                ' This needs the external columns loaded by the call just above, so the two calls
                ' must stay in this order.
                mColumnMappings = RefreshColumnMappingsFromMetadata(mMetaData, _
                                                                    mColumnMappings, _
                                                                    mExternalColumnsCopy)


                ' Redraws the mapping and metadata tables from the refreshed state.
                LoadColumnMappingsAndMetadataTables(name)


            Catch ex As Exception

                ' Only the exception message is shown.
                MessageHandler.ShowMessage(String.Format("Could not refresh metadata. Error was: {0}", ex.Message), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)

            Finally

                HideLoading()

            End Try

        End Sub

#End Region

    End Class

End Namespace
