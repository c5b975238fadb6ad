' Builds the editor dialog for an Integration Services data flow destination that upserts rows.
' The constructor applies a form skin, creates the designer controls, keeps the connections,
' variables and component metadata it was given, and creates a design-time wrapper from that
' metadata. It then fills the combo boxes: ADO connections for the destination, integer variables
' for the insert and update row counts, string variables for the table, and four enumerations. The
' loading flag stays raised from the start of this work until it ends, whether loading succeeds or
' fails.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.DataFlowBase
Imports ZENMEFEN.TaskFactory.Utility.Core.ErrorHandling
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports ZENMEFEN.TaskFactory.Utility.Helpers.Components
Imports ZENMEFEN.TaskFactory.Utility.Core.Encryption
Imports ZENMEFEN.TaskFactory.Utility.Helpers
Imports System
Imports ZENMEFEN.TaskFactory.Utility.Interfaces
Imports ZENMEFEN.TaskFactory.Utility.Core.Data
Imports Microsoft.SqlServer.IntegrationServices.Designer.Model
Imports DTSBaseTaskEditor.Form
Namespace UpsertDestinationTask.UI
Partial Public Class UpsertDestinationForm
	Inherits MappedColumnsBaseForm
	
	#Region"Constructors"
	''' <summary>
	''' Customized Constructor.
	''' </summary>
	Public Sub New(connections As Connections,variables As Variables,
						metaData As IDTSComponentMetaData100,serviceProvider As IServiceProvider)
		' A failure while applying the skin is caught and ignored, so a styling problem never
		' stops the form from being built.
		Try

			DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
			DevExpress.Skins.SkinManager.EnableFormSkins()
			DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
		Catch ex As Exception
			
		End Try
		InitializeComponent()
		
		' Errors from here on are shown in a message box instead of being thrown, so the dialog
		' still opens with whatever was loaded before the failure.
		Try
			IsFreeTask = False
			_isLoadingDialog = True
			'Initialize dialog member variables
			_connectionsList = connections
			_variablesList = variables
			_dataFlowComponentMetaData = metaData
			_serviceProvider = serviceProvider
			' Instantiate gives the design-time wrapper used to work with the component through
			' the runtime interfaces.
			_dataFlowWrapper = _dataFlowComponentMetaData.Instantiate()

			'The following code is to list only ADO Connections in the Destination Connection Managers Combo box.
			LoadADOConnectionsList(cboDestinationConnectionManager, _connectionsList, GetConnectionManagerID("DestinationConnection", _dataFlowComponentMetaData))
			
			
			'The following code is used to list the Integer return type variables into the 
			'Variable combo box.
			LoadVariablesIntoComboBox(_variablesList, InsertRowCountVariableComboBox, GetIntTypeCodes(), "")
			' The update row-count list uses the same integer type codes as the insert list, so
			' both offer the same variables.
			LoadVariablesIntoComboBox(_variablesList, UpdateRowCountVariableComboBox, GetIntTypeCodes(), "")
			
			' Only string-typed variables are listed, since this combo box holds a table name.
			LoadVariablesIntoComboBox(_variablesList, TableVariableCombobox, GetStringTypeCodes(), "")
			
			' Each combo box is filled from the values of the given enum type.
			LoadEnumIntoComboBox(UpdateMethodComboBox, GetType(Enums.UpsertUpdateMethod))
			LoadEnumIntoComboBox(DeleteMethodComboBox, GetType(Enums.UpsertDeleteMethod))	
			LoadEnumIntoComboBox(UpsertMethodCombobox, GetType(Enums.UpsertMethod))	
			LoadEnumIntoComboBox(TableAccessModeCombobox, GetType(Enums.UpsertAccessModeEnum))	
							
			'Keep the input's ErrorRowDisposition property value
			InputErrorRowDisposition = _dataFlowComponentMetaData.InputCollection(0).ErrorRowDisposition
			
		Catch ex As Exception
			Dim result As DialogResult = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
		Finally
			' Running this in Finally clears the flag even when loading threw an exception.
			_isLoadingDialog = False
		End Try
	End Sub
	
	#End Region
	
	#Region"Private Members"
	
	Private ReadOnly _connectionsList As Connections = Nothing
	Private ReadOnly _variablesList As Variables = Nothing
	Private ReadOnly _dataFlowComponentMetaData As IDTSComponentMetaData100 = Nothing
	Private ReadOnly _dataFlowWrapper As CManagedComponentWrapper  = Nothing
	Private _inputExternalMetaDataColumnsDataTable As DataTable = Nothing
	Private _destinationMappedExternalMetaDataColumnsList As List(Of ColumnMapping) = Nothing
	Private _mappedExternalMetadataColumnCollection As List(Of ColumnMapping) = Nothing
	Private _adoNetConnectionGUID As String = String.Empty
	Private _flatFileColumnCollection As String = Nothing
	Private _isLoadingDialog As Boolean = False
	Private _isFromADONetConnection As Boolean = False
	''' <summary>
	''' The value is read from input 0, so a component with no inputs fails at that line, and the
	''' message box above reports it.
	''' </summary>
	Private Property InputErrorRowDisposition As DTSRowDisposition
	
	Private _variableList As List(Of ListItem) = New List(Of ListItem)() 
	#End Region

	#Region"Windows Form Designer infrastructure"

	'Component overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		' Putting the base Dispose in Finally makes it run even if disposing the component
		' container throws.
		Try
			If disposing Then
				' The container can be Nothing when the designer created no components, so it is
				' checked first.
				If components IsNot Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub
	#End Region
	
End Class
End Namespace
