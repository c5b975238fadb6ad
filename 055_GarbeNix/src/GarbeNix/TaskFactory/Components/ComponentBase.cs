/*
 * Base class for SQL Server Integration Services data-flow components. The sealed lifecycle
 * overrides fix the order of work and hand the component-specific parts to abstract hooks.
 * ProvideComponentProperties resets the metadata and then calls SetupComponent. PreExecute fills
 * InputInfos with one descriptor per attached input and then calls SetupForExecute. ProcessInput
 * sends each buffer to ProcessBuffer and calls FinalizeInput at end of rowset, and PostExecute
 * empties InputInfos again. The remaining members are shared helpers for custom properties,
 * connections with a SQL Server version check, locked variable access, column mappings,
 * variable-token substitution and typed buffer writes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using System.Globalization;
using Convert = System.Convert;
using System.Xml.Schema;
using InputCaching;

namespace GarbeNix.TaskFactory.Components
{
	public abstract class ComponentBase : PipelineComponent
	{
		/// <summary>
		/// Template version number. Don't change this number.
		/// </summary>
		private const byte _InternalTaskFactoryTemplateVersion = 9;

		private bool _fireInformationAgain;

		/// <summary>
		/// Holds the most recent DebugMode reading; the DebugMode getter overwrites it from the
		/// custom property on every read.
		/// </summary>
		protected bool mDebugMode;

		/// <summary>
		/// Per-run state keyed by input ID. Only attached inputs get an entry, and entries exist
		/// only between PreExecute and PostExecute. ProcessInput indexes into it directly, so a
		/// buffer for an input without an entry would throw.
		/// </summary>
		private readonly IDictionary<int, RowsetDescriptor> mInputInfos =
			new Dictionary<int, RowsetDescriptor>();

		internal IDictionary<int, RowsetDescriptor> InputInfos
		{
			get { return mInputInfos; }
		}

		protected abstract void SetupForExecute();

		protected bool FireInformationAgain
		{
			get { return _fireInformationAgain; }
			set { _fireInformationAgain = value; }
		}

		protected bool DebugMode
		{
			get
			{
				// Reads the "DebugMode" custom property on every access, so a change to the
				// property is seen without a restart. This requires the property created in
				// ProvideComponentProperties: without it the lookup yields null and reading Value
				// throws.
				mDebugMode = Convert.ToBoolean(
					GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
						"DebugMode").Value, CultureInfo.InvariantCulture);
				return mDebugMode;
			}
			private set { mDebugMode = value; }
		}


		protected abstract string InitialName { get; }

		protected abstract string InitialDescription { get; }

		protected abstract void SetupComponent();
		protected abstract void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn,
			DTSUsageType usageType);

		protected abstract void ValidateUsageType(
			IDTSVirtualInputColumn100 virtualInputColumn,
			DTSUsageType usageType);

		protected abstract void ProcessBuffer(int inputId, PipelineBuffer buffer);

		protected abstract void FinalizeInput(int inputId);
		protected abstract void UpgradeComponent(int version);

		public sealed override void ProvideComponentProperties()
		{
			// Clearing inputs, outputs, custom properties and runtime connections first means a
			// repeated call rebuilds the component from nothing instead of stacking duplicates.
			// SetupComponent therefore always starts from an empty metadata object.
			RemoveAllInputsOutputsAndCustomProperties();

			ComponentMetaData.RuntimeConnectionCollection.RemoveAll();

			ComponentMetaData.Name = InitialName;
			ComponentMetaData.Description = InitialDescription;
			ComponentMetaData.ContactInfo = InitialName + "; " +
											"Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; " +
											"http://www.vendor.example;" +
											"support@vendor.example";

			// add debug mode flag
			IDTSCustomProperty100 debugModeProperty = ComponentMetaData.CustomPropertyCollection.New();
			// DebugMode is created before SetupComponent runs, so the DebugMode getter and
			// FireInformation work for every derived component regardless of what its
			// SetupComponent adds.
			debugModeProperty.Name = "DebugMode";
			debugModeProperty.Value = false;

			// The version stamped here comes from the attribute on the concrete class, so a new
			// component starts at the current version and PerformUpgrade has nothing to raise.
			SetComponentVersionNumber();

			SetupComponent();
		}

		public sealed override void PreExecute()
		{
			if (ComponentMetaData.Name.EndsWith("--DEBUG", StringComparison.OrdinalIgnoreCase))
			{
				DebugMode = true;
			}

			// Inputs that are not attached get no descriptor. Each attached input's descriptor
			// maps input column ID to the buffer index found by lineage ID, plus the column's
			// custom properties, so ProcessBuffer can read values without searching by name.
			foreach (IDTSInput100 input in ComponentMetaData.InputCollection)
			{
				if (input.IsAttached)
				{
					var bufferInfo = new RowsetDescriptor(input.ID, input.Name);

					foreach (IDTSInputColumn100 inputColumn in input.InputColumnCollection)
					{
						var columnInfo = new ColumnInfo(inputColumn.ID, inputColumn.Name,
							BufferManager.FindColumnByLineageID(input.Buffer,
								inputColumn.LineageID),
							inputColumn.DataType,
							inputColumn.LineageID);

						columnInfo.SortKeyPosition = inputColumn.SortKeyPosition;

						foreach (IDTSCustomProperty100 customProperty in
							inputColumn.CustomPropertyCollection)
						{
							columnInfo.CustomProperties.Add(customProperty.Name,
								customProperty.Value);
						}

						bufferInfo.ColumnInfos.Add(inputColumn.ID, columnInfo);
					}

					// Dictionary.Add throws on a duplicate input ID. PostExecute clears the map so
					// that the next PreExecute on the same instance starts empty.
					InputInfos.Add(input.ID, bufferInfo);
				}
			}

			// call implementation of the pre execute antecedent
			SetupForExecute();
		}

		#region Custom Property Accessors

		/// <summary>
		/// Creates the custom property.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="customPropertyName">Name of the custom property.</param>
		/// <param name="description">The description.</param>
		/// <param name="defaultValue">The default value.</param>
		/// <param name="typeConverter">An assembly-qualified type name</param>
		/// <param name="showInExpressionList">if set to <c>true</c> [show in expression list].</param>
		/// <returns></returns>
		public IDTSCustomProperty100 CreateCustomProperty<T>(string customPropertyName, string description, T defaultValue,
			string typeConverter = null, bool showInExpressionList = false, bool isRequired = false)
		{
			// The showInExpressionList flag is passed through as the collection helper's
			// supportsExpression argument.
			return CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
				customPropertyName, description, defaultValue, typeConverter, showInExpressionList);
		}

		/// <summary>
		/// Gets the custom property in collection.
		/// </summary>
		/// <param name="customPropertyCollection">The custom property collection.</param>
		/// <param name="customPropertyName">Name of the custom property.</param>
		/// <returns></returns>
		public static IDTSCustomProperty100 GetCustomPropertyInCollection(
			IDTSCustomPropertyCollection100 customPropertyCollection,
			string customPropertyName)
		{
			// Linear scan with case-sensitive ordinal equality. It returns the first property with
			// that name, or null when none matches.
			return (from IDTSCustomProperty100 customProperty in customPropertyCollection
					where customProperty.Name == customPropertyName
					select customProperty).FirstOrDefault();
		}

		/// <summary>
		/// Gets the custom property in collection.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="CustomPropertyCollection">The custom property collection.</param>
		/// <param name="customPropertyName">Name of the custom property.</param>
		/// <param name="defaultValueIfNotFound">The default value if not found.</param>
		/// <returns></returns>
		public static T GetCustomPropertyValueInCollection<T>(
			IDTSCustomPropertyCollection100 CustomPropertyCollection,
			string customPropertyName, T defaultValueIfNotFound)
		{
			return MetadataHelpers.GetCustomPropertyValueInCollection(CustomPropertyCollection,
				customPropertyName,
				defaultValueIfNotFound);
		}

		/// <summary>
		/// Gets the custom property value in collection.
		/// </summary>
		/// <param name="CustomPropertyCollection">The custom property collection.</param>
		/// <param name="customPropertyName">Name of the custom property.</param>
		/// <param name="defaultValueIfNotFound">The default value if not found.</param>
		/// <returns></returns>
		public static object GetCustomPropertyValueInCollection(
			IDTSCustomPropertyCollection100 CustomPropertyCollection,
			string customPropertyName, object defaultValueIfNotFound)
		{
			return MetadataHelpers.GetCustomPropertyValueInCollection(CustomPropertyCollection,
				customPropertyName,
				defaultValueIfNotFound);
		}

		/// <summary>
		/// Creates a custom property in collection.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="customPropertyCollection">The custom property collection.</param>
		/// <param name="customPropertyName">Name of the custom property.</param>
		/// <param name="description">The description.</param>
		/// <param name="defaultValue">The value.</param>
		/// <param name="typeConverter">Type converter.</param>
		/// <param name="supportsExpression">Indicates whether custom property supports expressions.</param>
		/// <returns>A <see cref="IDTSCustomProperty100" /></returns>
		public static IDTSCustomProperty100 CreateCustomPropertyInCollection<T>(
			IDTSCustomPropertyCollection100 customPropertyCollection,
			string customPropertyName, string description, T defaultValue,
			string typeConverter, bool supportsExpression)
		{
			return MetadataHelpers.CreateCustomPropertyInCollection(customPropertyCollection,
				customPropertyName, description,
				defaultValue, typeConverter, supportsExpression);
		}

		#endregion

		/// <summary>
		/// Gets the destination connection.
		/// </summary>
		/// <returns></returns>
		protected DbConnection GetConnection(object tx,
			string destinationConnectionManagerProperty,
			string connectionNameProperty, bool checkSqlVersion = true)
		{
			// The custom property named by destinationConnectionManagerProperty only acts as a
			// gate: if it is null or empty, the result is null. The manager itself is looked up by
			// connectionNameProperty.
			if (ComponentMetaData.CustomPropertyCollection[destinationConnectionManagerProperty].Value == null
				|| String.IsNullOrEmpty(
						ComponentMetaData.CustomPropertyCollection[destinationConnectionManagerProperty].
							Value.ToString()))
			{
				return null;
			}

			var manager = GetConnectionManager(connectionNameProperty);
			return GetConnectionFromConnectionManager(tx, manager, checkSqlVersion);
		}

		protected bool CheckSqlServerVersion(int minVersion, IDbConnection sqlConnection)
		{
			if (sqlConnection == null) throw new ArgumentNullException("sqlConnection");

			// The check uses only the major part of the product version. For example,
			// "10.50.1600.1" gives 10, so minVersion 11 returns false. A null scalar counts as
			// passing, and the connection is opened here if it was closed.
			var cmd = DbFunctions.GetCommand(sqlConnection, "select SERVERPROPERTY('productversion') as ProductVersion", 0, CommandType.Text);

			if (sqlConnection.State == ConnectionState.Closed) sqlConnection.Open();

			var value = cmd.ExecuteScalar();
			if (value != null)
			{
				if (Convert.ToByte(
						value.ToString().Substring(0, value.ToString().IndexOf('.')),
						CultureInfo.InvariantCulture) < minVersion)
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Returns null instead of throwing when the manager has no connection string or when
		/// reading the connection string throws. Callers can therefore treat an unconfigured
		/// manager as "no connection".
		/// </summary>
		protected DbConnection GetConnection(object tx, string connectionNameProperty,
			bool checkSqlVersion = true)
		{
			var manager = GetConnectionManager(connectionNameProperty);

			try
			{
				if (string.IsNullOrEmpty(manager.ConnectionString))
				{
					return null;
				}
			}
			catch
			{
				return null;
			}

			return GetConnectionFromConnectionManager(tx, manager, checkSqlVersion);
		}

		/// <summary>
		/// Gets the connection manager.
		/// </summary>
		/// <param name="connectionIndex">Index of the connection.</param>
		/// <returns></returns>
		protected ConnectionManager GetConnectionManager(object connectionIndex)
		{
			// connectionIndex is passed straight to the runtime connection collection indexer, so
			// either a name or a position can be used, as that indexer accepts.
			if (ComponentMetaData.RuntimeConnectionCollection[connectionIndex] == null)
			{
				throw new PipelineComponentHResultException(-1071611878);
			}

			return GetConnectionManagerFromRuntimeConnection(connectionIndex, ComponentMetaData);
		}

		public static ConnectionManager GetConnectionManagerFromRuntimeConnection(
			object runtimeConnectionName,
			IDTSComponentMetaData100 metaData)
		{
			if ((metaData.RuntimeConnectionCollection[runtimeConnectionName]) == null)
			{
				throw new PipelineComponentHResultException(-1071611878);
			}

			// Unwraps the design-time ConnectionManager from the runtime connection entry through
			// DtsConvert.
			return
				DtsConvert.GetWrapper(metaData.RuntimeConnectionCollection[
					runtimeConnectionName].ConnectionManager);
		}

		/// <summary>
		/// Gets the connection from connection manager.
		/// </summary>
		/// <param name="manager">The manager.</param>
		/// <returns></returns>
		protected DbConnection GetConnectionFromConnectionManager(object tx,
			ConnectionManager manager, bool checkSqlVersion = true)
		{
			if (manager == null)
			{
				return null;
			}

			DbConnection conn = null;

			// If this is an ADO.NET connection manager then we can
			// create a connection directly from that connection manger
			if (manager.CreationName.Contains("ADO") | manager.CreationName.Equals("SQLMOBILE", StringComparison.Ordinal))
			{
				var wrapper = manager.InnerObject as ConnectionManagerAdoNet;

				try
				{
					conn = ((IDTSConnectionManager100)wrapper).AcquireConnection(tx) as DbConnection;
				}
				catch (COMException ex)
				{
					// Only a COM error whose message contains that code is turned into a login
					// error naming the manager. Any other COMException leaves conn null, which the
					// null check below reports as "Could not open connection".
					if (ex.Message.Contains("0x80131904"))
					{
						throw new PipelineComponentHResultException(
							string.Format(CultureInfo.InvariantCulture,
								"Could not login to selected server for connection manager {0}",
								manager.Name),
							-1071611876);
					}
				}
			}
			else
			{
				// This is not an ADO.NET connection manager so we
				// use the "GetConnectionForSchema" method to get a connection
				conn =
					(OleDbConnection)
						((IDTSConnectionManagerDatabaseParameters100)manager.InnerObject)
							.GetConnectionForSchema();
			}

			if (conn == null)
			{
				throw new PipelineComponentHResultException(
					string.Format(CultureInfo.InvariantCulture,
						"Could not open connection using the {0} connection manager",
						manager.Name),
					-1071611876);
			}

			// With checkSqlVersion false, the connection is returned without being opened or
			// queried.
			if (!checkSqlVersion)
			{
				return conn;
			}

			// Check to make sure we have a version of Sql 2005 or later
			var cmd = Common.GetCommand(manager,
				"select SERVERPROPERTY('productversion') as ProductVersion", conn, 0);

			if (conn.State == ConnectionState.Closed) conn.Open();

			var value = cmd.ExecuteScalar();

			if (value == null)
			{
				return conn;
			}

			// The major version is the text before the first dot, or the whole text when there is
			// no dot. For example, "15.0.2000.5" gives 15, which passes, while any major version
			// below 9 throws. A null scalar skips the check.
			var versionText = value.ToString();
			var dotIndex = versionText.IndexOf('.');

			if (Convert.ToByte(dotIndex > 0 ? versionText.Substring(0, dotIndex) : versionText,
					CultureInfo.InvariantCulture) < 9)
			{
				throw new PipelineComponentHResultException(
					"The minimum version of SQL Server required to run this component is SQL Server 2005.",
					-1073573608);
			}
			return conn;
		}

		/// <summary>
		/// Fires the error.
		/// </summary>
		/// <param name="errorCode">The error code.</param>
		/// <param name="subcomponent">The subcomponent.</param>
		/// <param name="description">The description.</param>
		protected void FireError(int errorCode, string subcomponent, string description)
		{
			bool cancel;
			// The cancel flag set by the host is not read; the caller decides whether to stop.
			ComponentMetaData.FireError(errorCode, subcomponent, description, string.Empty, 0, out cancel);
		}

		/// <summary>
		/// Fires a warning for a dataflow component
		/// </summary>
		/// <param name="message"></param>
		protected void FireWarning(string message)
		{
			// Warnings always use code 0 and the component's own name as the subcomponent.
			ComponentMetaData.FireWarning(0, ComponentMetaData.Name, message, "", 0);
		}

		private void SetComponentVersionNumber()
		{
			// Reads DtsPipelineComponentAttribute from the runtime (derived) type without
			// inheritance. The attribute must therefore sit on the concrete class itself, or
			// dtsAttrib is null and the next line throws.
			var dtsAttrib =
				(DtsPipelineComponentAttribute)
					Attribute.GetCustomAttribute(GetType(),
						typeof(DtsPipelineComponentAttribute), false);
			ComponentMetaData.Version = dtsAttrib.CurrentVersion;
		}

		protected int GetComponentVersion()
		{
			var dtsAttrib =
				(DtsPipelineComponentAttribute)
					Attribute.GetCustomAttribute(GetType(),
						typeof(DtsPipelineComponentAttribute), false);
			return dtsAttrib.CurrentVersion;
		}

		/// <summary>
		/// Fires information for a dataflow component
		/// </summary>
		/// <param name="informationCode"></param>
		/// <param name="subComponent"></param>
		/// <param name="description"></param>
		protected void FireInformation(int informationCode, string subComponent, string description)
		{
			// Messages are emitted only while DebugMode reads true. Otherwise nothing is fired and
			// FireInformationAgain is reset to false, so callers can use it to skip building
			// further messages.
			bool fireAgain = false;
			if (DebugMode)
			{
				ComponentMetaData.FireInformation(informationCode, subComponent, description,
					string.Empty, 0, ref fireAgain);
			}
			FireInformationAgain = fireAgain;
		}

		/// <summary>
		/// Prevents the component from allowing inputs and outputs to be added or
		/// deleted
		/// </summary>
		protected void PreventInsertInput()
		{
			// Each Prevent helper first logs the error and then throws with the same HRESULT. The
			// throw aborts the designer operation that was being attempted, so these helpers never
			// return normally.
			FireError(-1071611890, string.Empty,
				"Component does not allow input insertion");
			throw new PipelineComponentHResultException(-1071611890);
		}

		protected void PreventInsertOutput()
		{
			FireError(-1071611889, string.Empty,
				"Component does not allow ouput insertion");
			throw new PipelineComponentHResultException(-1071611889);
		}

		public void PreventInsertOutputColumnAt()
		{
			FireError(-1071611879, string.Empty,
				"Component does not support output column insertions");
			throw new PipelineComponentHResultException(-1071611879);
		}

		public void PreventDeleteInput()
		{
			FireError(-1071611888, string.Empty,
				"Component does not support deleting inputs");
			throw new PipelineComponentHResultException(-1071611888);
		}

		public void PreventDeleteOutput()
		{
			FireError(-1071611887, string.Empty,
				"Component does not support deleting outputs");
			throw new PipelineComponentHResultException(-1071611887);
		}

		/// <summary>
		/// Validates the usage type.
		/// </summary>
		/// <param name="inputId">The input id.</param>
		/// <param name="virtualInput">The virtual input.</param>
		/// <param name="lineageId">The lineage id.</param>
		/// <param name="usageType">Type of the usage.</param>
		/// <returns></returns>
		public override IDTSInputColumn100 SetUsageType(int inputId,
			IDTSVirtualInput100 virtualInput, int lineageId,
			DTSUsageType usageType)
		{
			// Made this null safe for Biml compatibility
			if (virtualInput == null)
			{
				// A null virtual input goes straight to the base implementation, so neither
				// ValidateUsageType nor PostProcessInputColumn runs for it.
				return base.SetUsageType(inputId, virtualInput, lineageId, usageType);
			}
			var virtualInputColumn =
				virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(
					lineageId);

			// Validation runs before the base call, so an exception thrown by ValidateUsageType
			// leaves the input column collection unchanged.
			ValidateUsageType(virtualInputColumn, usageType);

			IDTSInputColumn100 currentInputColumn = base.SetUsageType(inputId, virtualInput, lineageId,
				usageType);

			PostProcessInputColumn(currentInputColumn, usageType);

			return currentInputColumn;
		}

		/// <summary>
		/// Setups the input columns from virtual inputs.
		/// </summary>
		/// <param name="inputMain">The input main.</param>
		protected void SetupInputColumnsFromVirtualInput(IDTSInput100 inputMain)
		{
			IDTSVirtualInput100 virtualInput = inputMain.GetVirtualInput();

			foreach (IDTSVirtualInputColumn100 virtualColumn in virtualInput.VirtualInputColumnCollection)
			{
				// Each upstream column is selected read-only through the overridden SetUsageType,
				// so the derived validation and post-processing hooks run for every column.
				SetUsageType(inputMain.ID, virtualInput, virtualColumn.LineageID,
					DTSUsageType.UT_READONLY);
			}
		}

		public sealed override void ProcessInput(int inputId, PipelineBuffer buffer)
		{
			// ProcessBuffer also sees the final buffer, which can still carry rows. The
			// end-of-rowset flag is set only after that, so FinalizeInput runs once the input's
			// last rows have been handled.
			ProcessBuffer(inputId, buffer);
			if (buffer.EndOfRowset)
			{
				InputInfos[inputId].EndOfRowset = true;

				FinalizeInput(inputId);
			}
		}

		public override void PostExecute()
		{
			// Reset the buffer info dictionary
			InputInfos.Clear();
			base.PostExecute();
		}

		/// <summary>
		/// UpgradeComponent receives the version from the class attribute, not the stored one. A
		/// derived upgrade can compare it with ComponentMetaData.Version itself. The stored version
		/// is only ever raised here, never lowered.
		/// </summary>
		public override void PerformUpgrade(int pipelineVersion)
		{
			var thisVersion = GetComponentVersion();
			UpgradeComponent(thisVersion);
			if (ComponentMetaData.Version < thisVersion)
			{
				ComponentMetaData.Version = thisVersion;
			}
		}

		#region Variable helpers

		/// <summary>
		/// Gets a Variable Object by Name
		/// </summary>
		/// <param name="variableName"></param>
		/// <returns></returns>
		protected IDTSVariable100 GetVariable(string variableName)
		{
			IDTSVariables100 variables = null;
			// Only one variable is locked, so the result collection holds it at index 0. The lock
			// is released before the variable object is returned to the caller.
			VariableDispenser.LockForRead(variableName);
			VariableDispenser.GetVariables(out variables);
			var variable = variables[0];
			variables.Unlock();

			return variable;
		}

		/// <summary>
		/// Gets the value of a variable by Name
		/// </summary>
		/// <param name="variableName"></param>
		/// <returns>Object</returns>
		protected object GetVariableValue(string variableName)
		{
			IDTSVariables100 variables = null;
			VariableDispenser.LockForRead(variableName);
			VariableDispenser.GetVariables(out variables);

			object value = variables[0].Value;

			variables.Unlock();
			return value;
		}

		/// <summary>
		///     Get the value of a SSIS Variable
		/// </summary>
		/// <typeparam name="T">Type of the variable</typeparam>
		/// <param name="variableName">Name of the variable</param>
		/// <returns></returns>
		protected T GetVariableValue<T>(string variableName)
		{
			IDTSVariables100 variables = null;
			VariableDispenser.LockForRead(variableName);
			VariableDispenser.GetVariables(out variables);

			object value = variables[0].Value;

			variables.Unlock();
			// Converts the raw value with Convert.ChangeType. For example, an Int32 variable
			// holding 5 read as string gives "5", while an impossible conversion throws after the
			// lock has already been released.
			return (T)Convert.ChangeType(value, typeof(T));
		}

		/// <summary>
		/// Sets a Variable value
		/// </summary>
		/// <param name="variableName"></param>
		/// <param name="objval"></param>
		/// <returns>Object</returns>
		protected void SetVariable(string variableName, object objval)
		{
			IDTSVariables100 variables = null;
			VariableDispenser.LockOneForWrite(variableName, ref variables);

			try
			{
				object newValue;

				try
				{
					// The new value is converted to the runtime type of the variable's current
					// value. For example, "42" written to an Int32 variable is stored as 42. If
					// the conversion throws, the raw value is assigned instead, and the finally
					// block releases the write lock either way.
					newValue = Convert.ChangeType(objval, variables[0].Value.GetType());
				}
				catch (Exception)
				{
					// if the conversion fails, just directly assign the value which will
					// raise an exception from the assignement operator.
					newValue = objval;
				}

				variables[0].Value = newValue;
			}
			finally
			{
				variables.Unlock();
			}
		}

		#endregion
		#region Upstream Column Helpers

		protected static IDTSVirtualInputColumn100 FindUpstreamVirtualInputColumnByName(
			IDTSComponentMetaData100 ComponentMetaData, string colName)
		{
			// Searches only the first input's virtual columns, by exact case-sensitive name, and
			// returns null when no column matches.
			foreach (IDTSVirtualInputColumn100 virtualInputColumn in
				ComponentMetaData.InputCollection[0].GetVirtualInput()
					.VirtualInputColumnCollection)
			{
				if (virtualInputColumn.Name == colName)
				{
					return virtualInputColumn;
				}
			}

			return null;
		}

		#endregion

		protected List<ColumnMapping> CreateColumnMappingsFromMetadata()
		{
			List<ColumnMapping> cols = new List<ColumnMapping>();
			foreach (IDTSInputColumn100 inputColumn in ComponentMetaData.InputCollection[0].InputColumnCollection)
			{
				ColumnMapping map = new ColumnMapping();
				map.InputColumn = inputColumn.Name;
				// Missing properties fall back to defaults: the destination column becomes
				// "<ignore>", and the identity and key flags become false. Every input column of
				// the first input yields one mapping, in collection order.
				map.DestinationColumn =
					GetCustomPropertyValueInCollection<string>(inputColumn.CustomPropertyCollection,
						"DestinationColumn", "<ignore>");
				map.IsDestinationIdentity =
					GetCustomPropertyValueInCollection(inputColumn.CustomPropertyCollection,
						"IsIdentityColumn", false);
				map.IsKey = GetCustomPropertyValueInCollection(inputColumn.CustomPropertyCollection,
						"IsKeyColumn", false);

				cols.Add(map);
			}

			return cols;
		}

		protected IEnumerable<ExternalMetadataColumnCopy> GetDestinationSchemaTableColumns(
			string tableName,
			string connectionManagerName,
			DbConnection connection)
		{
			var cm = GetConnectionManagerFromRuntimeConnection(connectionManagerName, ComponentMetaData);
			var cols = new List<ExternalMetadataColumnCopy>();

			// The "where 1=0" predicate returns no rows. Combined with SchemaOnly and KeyInfo, the
			// reader yields only the column schema, including key and read-only flags. The table
			// name passes through Common.FixTableName before formatting.
			var selectSql = string.Format(CultureInfo.InvariantCulture, "select * from {0} where 1=0",
				Common.FixTableName(tableName));

			var cmd = Common.GetCommand(cm, selectSql, connection,0);

			var reader = cmd.ExecuteReader(CommandBehavior.SchemaOnly | CommandBehavior.KeyInfo);

			var schemaTable = reader.GetSchemaTable();

			reader.Close();

			// Names the schema-table column that holds each column's identity flag. It is read for
			// every row below when setting IsIdentity.
			var identityColumnName = Common.GetIdentityColumnName(schemaTable);

			if (schemaTable != null)
				foreach (DataRow col in schemaTable.Rows)
				{
					DataType dataType = 0;
					int length = 0;
					int precision = 0;
					int scale = 0;
					int codepage = 0;

					try
					{
						// Columns whose type Common.GetDtsTypeFromDataRecord rejects with
						// UnexpectedColumnTypeException are left out of the result without any
						// error.
						Common.GetDtsTypeFromDataRecord(col, false, ref dataType, ref length,
							ref precision,
							ref scale, ref codepage);

						var colCopy = new ExternalMetadataColumnCopy(col["ColumnName"].ToString(), dataType,
							length, precision, scale, codepage, Convert.ToBoolean(col["IsReadOnly"], CultureInfo.InvariantCulture),
							Convert.ToBoolean(col["IsKey"], CultureInfo.InvariantCulture))
						{
							IsIdentity = Convert.ToBoolean(col[identityColumnName])
						};
						cols.Add(colCopy);
					}
					catch (UnexpectedColumnTypeException)
					{
					}
				}

			return cols;
		}

		protected List<ColumnMapping> CreateUpdateMappingsFromMetadata()
		{
			List<ColumnMapping> colmaps = new List<ColumnMapping>();
			try
			{
				foreach (IDTSInputColumn100 inputColumn in ComponentMetaData.InputCollection[0].InputColumnCollection)
				{
					// A column qualifies when UseAsUpdateMatchColumn exists and its value's
					// invariant string form is non-empty. Its DestinationColumn is filled only
					// from a non-empty UpdateMethodDestinationColumn and otherwise stays unset.
					var useAsMatchColProp = GetCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "UseAsUpdateMatchColumn");
					if (useAsMatchColProp != null)
					{
						if (!String.IsNullOrEmpty(Convert.ToString(useAsMatchColProp.Value, CultureInfo.InvariantCulture)))
						{
							ColumnMapping map = new ColumnMapping();
							map.InputColumn = inputColumn.Name;

							var customProp = GetCustomPropertyInCollection(inputColumn.CustomPropertyCollection, "UpdateMethodDestinationColumn");
							if (customProp != null)
							{
								if (!String.IsNullOrEmpty(Convert.ToString(customProp.Value, CultureInfo.InvariantCulture)))
								{
									map.DestinationColumn = Convert.ToString(customProp.Value, CultureInfo.InvariantCulture);
								}
							}

							colmaps.Add(map);
						}
					}
				}
			}
			catch (Exception)
			{
			}

			// An empty result becomes null rather than an empty list, so callers must test for
			// null.
			if (colmaps.Count == 0)
			{
				colmaps = null;
			}

			return colmaps;
		}

		protected string ReplaceVariableValue(string value,
			bool convertDatesToUtc = false)
		{
			// Matches tokens such as "<@User::Name>" or "<@User::Name,false>". Group 1 is the
			// variable name, and group 3 is the optional quoting flag, which must parse as a
			// boolean.
			Regex variableRegex = new Regex("<@([\\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,([a-zA-Z]+))?>");

			//Do Variables first
			foreach (Match variable in variableRegex.Matches(value))
			{
				var variableName = variable.Groups[1].Value;
				IDTSVariable100 variableObj = GetVariable(variableName);

				var variableValue = string.Empty;

				var enquote = true;

				if (variable.Groups.Count > 3)
				{
					if (variable.Groups[3].Value.Length > 0)
					{
						enquote = Convert.ToBoolean(variable.Groups[3].Value, CultureInfo.InvariantCulture);
					}
				}

				if (enquote)
				{
					// With quoting on, which is the default, single quotes are doubled for use
					// inside a SQL string literal. For example, O'Brien becomes O''Brien.
					variableValue = variableObj.Value.ToString().Replace("'", "''");
				}
				else
				{
					variableValue = variableObj.Value.ToString();
				}

				// DateTime variables are re-parsed from their text. They become UTC
				// "yyyy-MM-ddTHH:mm:ssZ" when convertDatesToUtc is set, and otherwise a date-only
				// "yyyy-MM-dd".
				if (variableObj.DataType == TypeCode.DateTime)
				{
					if (convertDatesToUtc)
					{
						var dateValue = Convert.ToDateTime(variableValue);
						dateValue = dateValue.ToUniversalTime();
						variableValue = dateValue.ToString("yyyy-MM-ddTHH:mm:ssZ");
					}
					else
					{
						var dateValue = Convert.ToDateTime(variableValue);
						variableValue = dateValue.ToString("yyyy-MM-dd");
					}
				}

				// "$" is escaped because it is valid in variable names but special in a regex
				// pattern. The evaluator returns the value literally, so "$" in the value is not
				// treated as a substitution. For example, "n = '<@User::Name>'" with Name O'Brien
				// becomes "n = 'O''Brien'".
				value = Regex.Replace(value, variable.Value.Replace("$", "\\$"), match => variableValue);
			}

			return value;
		}

		protected void SetBufferValue(PipelineBuffer buffer, IDTSOutputColumn100 column, int columnIndex, string str)
		{
			// Both null and empty strings are written as a NULL column value, never as an empty
			// string.
			if (String.IsNullOrEmpty(str))
			{
				buffer.SetNull(columnIndex);
			}
			else
			{
				switch (column.DataType)
				{
					case DataType.DT_NUMERIC:
						// NumberStyles.Any with the invariant culture accepts forms such as
						// "1,234.50", which yields 1234.50.
						buffer[columnIndex] = decimal.Parse(str, NumberStyles.Any, CultureInfo.InvariantCulture);
						break;
					case DataType.DT_DBDATE:
					case DataType.DT_DBTIMESTAMP:
						buffer[columnIndex] = Convert.ToDateTime(str, CultureInfo.InvariantCulture);
						break;
					case DataType.DT_IMAGE:
						// DT_IMAGE values are expected as base64 text and stored as the decoded
						// bytes.
						buffer[columnIndex] = Convert.FromBase64String(str);
						break;
					case DataType.DT_DBTIME:
					// DT_DBTIME and every type not listed above receive the string as it is,
					// leaving any conversion to the buffer.
					default:
						buffer[columnIndex] = str;
						break;
				}
			}
		}

		protected bool IsNumeric(string stringToTest)
		{
			int result;
			// Only values that fit in Int32 count as numeric, so "12.5" and "2147483648" both
			// return false. The current culture is used for parsing.
			return int.TryParse(stringToTest, out result);
		}
	}
}
