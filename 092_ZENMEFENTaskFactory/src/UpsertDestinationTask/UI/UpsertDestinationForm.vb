' Declares the private state of a partial form derived from MappedColumnsBaseForm, including the
' package connections and variables, the component's metadata and design-time wrapper, two
' separate column mapping lists and the previously selected destination manager and table name.
' Its own cleanup releases the designer component container before the base class disposes.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.Utils

Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime


Imports ZENMEFEN.TaskFactory.SharedMethods.SharedMethods
Imports ZENMEFEN.TaskFactory.SharedMethods.SharedWinForms




Namespace UpsertDestinationTask.UI

#Region "Class UpsertDestinationForm"
    Partial Public Class UpsertDestinationForm
        Inherits MappedColumnsBaseForm

#Region " Private Variables "
        Private mConnections As Connections
        Private mVariables As Variables
        Private mMetaData As IDTSComponentMetaData100
        Private mDesignTimeComponent As CManagedComponentWrapper
        Private mInputMetaDataTable As DataTable
        Private mColumnMappings As List(Of ColumnMapping)
        Private mColumnUpdateMappings As List(Of ColumnMapping)
        Private mServiceProvider As IServiceProvider
        Private mSelectedColumnMappingsItem As ListViewItem
        Private mPreviousSelectedDestinationManager As String
        Private mPreviousSelectedDestinationTableName As String

        Private Const SELECT_ROW_FLAG_COLUMN As String = "<Select Row Flag Column>"

        Private mExternalColumnsCopy As List(Of ExternalMetadataColumnCopy)
#End Region

#Region " Public Methods "

#End Region

#Region " Private Methods "

#End Region


#Region " Windows Form Designer generated code "

        ''' <summary>
        ''' Holds the designer-created components, and stays Nothing when none were added, which
        ''' Dispose checks for.
        ''' </summary>
        Private components As System.ComponentModel.IContainer

#End Region

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Try/Finally makes the base Dispose run even if disposing the components throws.
            Try
                ' When disposing is False the call comes from finalization, so managed objects
                ' such as the container are left alone.
                If disposing Then
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

    End Class
#End Region


End Namespace
