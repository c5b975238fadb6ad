/*
 * Gives SSIS pipeline components a shared base that builds design-time metadata, caches each
 * input's column layout for execution and passes every buffer to derived classes.
 * ProvideComponentProperties resets the metadata before calling SetupComponent; PreExecute fills
 * InputInfos from attached inputs before SetupForExecute; ProcessInput sends each buffer to
 * ProcessBuffer and calls FinalizeInput at end of rowset; PostExecute empties the cache. Helpers
 * turn runtime connection managers into open DbConnections with a SQL Server major-version check,
 * read and write package variables under dispenser locks, replace <@Namespace::Name> tokens in
 * text and build ColumnMapping lists from column custom properties.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components{
    /// <summary>
    /// Derived classes fill in the abstract hooks; the sealed overrides fix the order in which SSIS
    /// reaches them.
    /// </summary>
    public abstract class ComponentBase : PipelineComponent{
// ReSharper disable once InconsistentNaming
        private const byte MIN_SQL_VERSION = 9;

        /// <summary>
        /// Error codes passed to PipelineComponentHResultException and FireError by the connection
        /// and Prevent helpers below.
        /// </summary>
        private const int DTS_E_CANTINSERTINPUT = -1071611890;
        private const int DTS_E_CANTINSERTOUTPUT = -1071611889;
        private const int DTS_E_CANTREMOVEINPUTS = -1071611888;
        private const int DTS_E_CANTREMOVEOUTPUTS = -1071611887;
        private const int DTS_E_CANTINSERTCOLUMN = -1071611879;
        private const int DTS_E_CONNECTIONMANAGERNOTFOUND = -1071611878;
        private const int DTS_E_CANNOTACQUIRECONNECTION = -1071611876;
        private const int DTS_E_OLEDBDESTINATIONNOTSQLSERVER = -1073573608;


        /// <summary>
        /// Keyed by input ID; filled in PreExecute for attached inputs only and emptied in
        /// PostExecute, so ProcessInput depends on that order.
        /// </summary>
        private readonly IDictionary<int, InputInfo> _inputInfos = new Dictionary<int, InputInfo>();
        private bool mDebugMode;


 

        /// <summary>
        ///     This method is called only when the component is unchecked out to execute. Additional setup must
        ///     be called here.
        ///     Headless components should implement this event.
        /// </summary>
        protected abstract void SetupForExecute();

        /// <summary>
        ///     Set the name of the component. This value is only applied the first time the component is created
        /// </summary>
        protected abstract string InitialName { get; }

        /// <summary>
        ///     Set the description of the component. This value is only applied the first time the component is created
        /// </summary>
        protected abstract string InitialDescription { get; }

        /// <summary>
        ///     Called when the component is created. Add inputs, outputs, and addition properties to the
        ///     ComponentMetaData property here
        /// </summary>
        protected abstract void SetupComponent();

        /// <summary>
        ///     Called when an input column has been set. This method can modify the input column to customize the behavior
        ///     when the usagetype of the input column is set.
        /// </summary>
        /// <param name="currentInputColumn">input column</param>
        protected abstract void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType);

        /// <summary>
        ///     Called when an input column's usage type type has been set.  This method can prevent the input column from being
        ///     set by throwing an exception.
        /// </summary>
        /// <param name="virtualInputColumn">virutal input column</param>
        /// <param name="usageType">usage type set</param>
        protected abstract void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType);
        /// <summary>
        /// Called for every buffer, including the final one that carries EndOfRowset.
        /// </summary>
        protected abstract void ProcessBuffer(int inputId, PipelineBuffer buffer);
        /// <summary>
        /// Called once per input, after ProcessBuffer has handled that input's end-of-rowset buffer
        /// and EndOfRowset is set in InputInfos.
        /// </summary>
        protected abstract void FinalizeInput(int inputId);

        /// <summary>
        ///     Called when the component version is older than the current version. CInally the component version must be
        ///     explicitly set
        /// </summary>
        /// <param name="version"></param>
        protected abstract void UpgradeComponent(int version);


        internal IDictionary<int, InputInfo> InputInfos
        {
            get { return _inputInfos; }
        }

        // If inputs have to be reanalyzed again when the component gets called.
        protected bool FireInformationAgain { get; set; }

        protected bool DebugMode
        {
            get
            {
                // Reads the DebugMode custom property on every access and overwrites the field, so
                // the value depends on the property created in ProvideComponentProperties.
                mDebugMode = Convert.ToBoolean(GetCustomPropertyInCollection(
                    ComponentMetaData.CustomPropertyCollection, "DebugMode").Value, CultureInfo.InvariantCulture);

                return mDebugMode;
            }
            private set
            {
                mDebugMode = value;
            }
        }

        /// <summary>
        /// Sealed so the reset, naming and version stamping always run before the derived
        /// SetupComponent.
        /// </summary>
        public sealed override void ProvideComponentProperties(){



            // Remove all old properties if they exist
            RemoveAllInputsOutputsAndCustomProperties();
            // Runtime connections are cleared too, so SetupComponent starts from an empty
            // component.
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll();

            ComponentMetaData.Name = InitialName;
            ComponentMetaData.Description = InitialDescription;
            ComponentMetaData.ContactInfo = InitialName + "; " + "GarbeNix, Inc" + 
                "; " + "Task Factory (c) 2009 - 2016 GarbeNix, Inc" +
                "; " + "http://www.vendor.example" +
                ";support@vendor.example";

            // Added before SetupComponent so derived setup and the DebugMode getter can count on
            // this property being present.
            var customProperty = ComponentMetaData.CustomPropertyCollection.New();
            customProperty.Name = "DebugMode";
            customProperty.Value = false;

            // Stamps the CurrentVersion from the concrete class's DtsPipelineComponentAttribute,
            // which PerformUpgrade later compares against.
            SetComponentVersion();
            SetupComponent();
        }



        public sealed override void PreExecute(){

            // The comparison ignores case, so a name such as "Load--debug" also assigns true
            // through the private setter.
            if (ComponentMetaData.Name.EndsWith("--DEBUG", StringComparison.OrdinalIgnoreCase))
            {
                DebugMode = true;
            }
            foreach (IDTSInput100 input in ComponentMetaData.InputCollection){
                // Detached inputs get no InputInfo, so ProcessInput must only be reached for
                // attached ones.
                if (input.IsAttached){
                    var inputInfo = new InputInfo(input.ID, input.Name);

                    foreach (IDTSInputColumn100 inputCol in input.InputColumnCollection){
                        // The buffer index comes from matching the column's lineage ID in the
                        // input's buffer, which is how ProcessBuffer can address the column in a
                        // PipelineBuffer.
                        var columnInfo = new ColumnInfo(inputCol.ID, inputCol.Name,
                            BufferManager.FindColumnByLineageID(input.Buffer, inputCol.LineageID), inputCol.DataType, inputCol.LineageID);
                        columnInfo.SortKeyPosition = inputCol.SortKeyPosition;

                        foreach (IDTSCustomProperty100 col in inputCol.CustomPropertyCollection){
                            columnInfo.CustomProperties.Add(col.Name, col.Value);
                        }

                        inputInfo.ColumnInfos.Add(inputCol.ID, columnInfo);
                    }
                    // Add throws on a duplicate input ID, which is why PostExecute clears the
                    // dictionary before the next run.
                    InputInfos.Add(input.ID, inputInfo);
                }
            }

            // Runs last, so derived setup can read the fully built InputInfos.
            SetupForExecute();
        }


        public IDTSCustomProperty100 CreateCustomProperty<T>(
            string customPropertyName
            , string description
            , T defaultValue
            , string typeConverter
            , bool showInExpressionList
        )
        {
            return CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection
                , customPropertyName, description, defaultValue, typeConverter, showInExpressionList);
        }


        /// <summary>
        ///     Retrieve the a custom propery from the givin collection by name
        /// </summary>
        /// <param name="customPropertyCollection"></param>
        /// <param name="customPropertyName"></param>
        /// <returns>The custom property if found; null if not found</returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope"
            , Justification = "Properties are disposed by SSIS")]
        public static IDTSCustomProperty100 GetCustomPropertyInCollection(
            IDTSCustomPropertyCollection100 customPropertyCollection, string customPropertyName)
        {
            // Compares names with ==, so the match is case-sensitive; the first matching property
            // wins and null comes back when none matches.
            return customPropertyCollection.Cast<IDTSCustomProperty100>()
                .FirstOrDefault(prop => prop.Name == customPropertyName);
        }

        /// <summary>
        ///     Retrieve the value of a custom property from the given collection.
        /// </summary>
        /// <typeparam name="T">Type of property</typeparam>
        /// <param name="CustomPropertyCollection"></param>
        /// <param name="customPropertyName"></param>
        /// <param name="defaultValueIfNotFound">If the value cannot be found this value will be returned</param>
        /// <returns></returns>
        public static T GetCustomPropertyValueInCollection<T>
            (
            IDTSCustomPropertyCollection100 CustomPropertyCollection,
            string customPropertyName,
            T defaultValueIfNotFound
            )
        {
            return MetadataHelpers.GetCustomPropertyValueInCollection(CustomPropertyCollection, customPropertyName,
                defaultValueIfNotFound);
        }

        public static object GetCustomPropertyValueInCollection
            (
            IDTSCustomPropertyCollection100 CustomPropertyCollection,
            string customPropertyName,
            object defaultValueIfNotFound
            )
        {
            return MetadataHelpers.GetCustomPropertyValueInCollection(CustomPropertyCollection, customPropertyName,
                defaultValueIfNotFound);
        }


        /// <summary>
        ///     Helper method to help creating custom properties
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="customPropertyName">name for custom property</param>
        /// <param name="description">description for custom property</param>
        /// <param name="defaultValue">the initial value</param>
        /// <param name="typeConverter">type converter to use</param>
        /// <param name="supportsExpression">
        ///     If this property can use expressions. This is ignored for some types that do not support expressions
        /// </param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope"
            , Justification = "Properties are disposed by SSIS")]
        public static IDTSCustomProperty100 CreateCustomPropertyInCollection<T>(
            IDTSCustomPropertyCollection100 customPropertyCollection
            , string customPropertyName
            , string description
            , T defaultValue
            , string typeConverter
            , bool supportsExpression
        )
        {
            return MetadataHelpers.CreateCustomPropertyInCollection(customPropertyCollection, customPropertyName,
                description, defaultValue, typeConverter, supportsExpression);
        }


        // ReSharper disable once InconsistentNaming
#pragma warning disable 1591
        protected DbConnection GetConnection(object tx, string destinationConnectionManagerProperty,
            string connectionNameProperty, bool checkSqlVersion = true)
#pragma warning restore 1591
        {
            // An unset or empty connection-manager property means no connection is configured, and
            // null is returned without looking up a manager.
            if (ComponentMetaData.CustomPropertyCollection[destinationConnectionManagerProperty].Value == null ||
                ComponentMetaData.CustomPropertyCollection[destinationConnectionManagerProperty].Value.ToString()
                    .Length == 0)
            {
                return null;
            }

            ConnectionManager manager = GetConnectionManager(connectionNameProperty);
            return GetConnectionFromConnectionManager(tx, manager, checkSqlVersion);
        }

        /// <summary>
        /// Returns false only when the product version's major part, the text before the first dot,
        /// is below minVersion; a null result counts as passing.
        /// </summary>
        protected bool CheckSqlServerVersion(int minVersion, IDbConnection sqlConnection)
        {
            if (sqlConnection == null)
            {
                throw new ArgumentNullException("sqlConnection");
            }

            IDbCommand cmd = DbFunctions.GetCommand(sqlConnection, "select SERVERPROPERTY('productversion') as ProductVersion");

// ReSharper disable once SwitchStatementMissingSomeCases
            switch (sqlConnection.State)
            {
                case ConnectionState.Closed:
                    // A closed connection is opened here and left open for the caller.
                    sqlConnection.Open();
                    break;
            }

            object val = cmd.ExecuteScalar();
            // Example: "8.00.2039" gives "8", and 8 below a minVersion of 9 returns false.
            if (val != null && Convert.ToByte(val.ToString().Substring(0, val.ToString().IndexOf('.')),
                        CultureInfo.InvariantCulture) < minVersion)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns null when the manager's connection string is empty or reading it throws; other
        /// failures come from GetConnectionFromConnectionManager.
        /// </summary>
        protected DbConnection GetConnection(object tx, string connectionNameProperty, bool checkSqlVersion = true)
        {
            ConnectionManager manager = GetConnectionManager(connectionNameProperty);

            try
            {
                if (String.IsNullOrEmpty(manager.ConnectionString))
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
        /// Throws with DTS_E_CONNECTIONMANAGERNOTFOUND when the runtime connection is absent,
        /// before asking for its manager.
        /// </summary>
        protected ConnectionManager GetConnectionManager(object connectionIndex)
        {
            if (ComponentMetaData.RuntimeConnectionCollection[connectionIndex] == null)
            {
                throw new PipelineComponentHResultException(DTS_E_CONNECTIONMANAGERNOTFOUND);
            }

            return GetConnectionManagerFromRuntimeConnection(connectionIndex, ComponentMetaData);
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Bal")]
        public static ConnectionManager GetConnectionManagerFromRuntimeConnection(object runtimeConnectionName,
            IDTSComponentMetaData100 metaData)
        {
            // Wraps the runtime connection's connection manager with DtsConvert.GetWrapper so
            // managed callers can use it as a ConnectionManager.
            if (metaData.RuntimeConnectionCollection[runtimeConnectionName] != null)
            {
                return
                    DtsConvert.GetWrapper(
                        metaData.RuntimeConnectionCollection[runtimeConnectionName].ConnectionManager);
            }
            throw new PipelineComponentHResultException(DTS_E_CONNECTIONMANAGERNOTFOUND);
        }

        [SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities")]
        protected DbConnection GetConnectionFromConnectionManager(object tx, ConnectionManager manager,
            bool checkSqlVersion = true)
        {
            // A null manager yields null instead of an exception.
            if (manager == null)
            {
                return null;
            }

            DbConnection connection = null;
            var wrapper = manager.InnerObject as ConnectionManagerAdoNet;
            // OLEDB connections need to be treated a little differently here
            if (manager.CreationName.Contains("ADO") | manager.CreationName.Equals("SQLMOBILE", StringComparison.Ordinal))
            {
                try
                {
                    connection = wrapper.AcquireConnection(tx) as DbConnection;
                }
                catch (COMException cex)
                {
                    // COM errors whose message lacks this text are swallowed, leaving connection
                    // null so the check below throws the generic open failure.
                    if (cex.Message.Contains("0x80131904"))
                    {
                        throw new PipelineComponentHResultException(string.Format(CultureInfo.InvariantCulture,
                            "Could not login to selected server for connection manager {0}", manager.Name),
                            DTS_E_CANNOTACQUIRECONNECTION);
                    }
                }
            }
            else
            {
                var connectionParameters = manager.InnerObject as
                    IDTSConnectionManagerDatabaseParameters100;
                // Get OLEDB connection using helper method from ManagedConnections
                // OLEDB Connections need to use a helper method to get the connection
                connection = (OleDbConnection)connectionParameters.GetConnectionForSchema();
            }

            if (connection == null)
            {
                throw new PipelineComponentHResultException(string.Format(CultureInfo.InvariantCulture,
                    "Could not open connection using the {0} connection manager", manager.Name),
                    DTS_E_CANNOTACQUIRECONNECTION);
            }

            // Callers that pass false get the acquired connection without opening it or querying
            // its version.
            if (!checkSqlVersion)
            {
                return connection;
            }


            // The command is built through Common.GetCommand, which is handed the manager together
            // with the connection, so the query runs over this connection.
            DbCommand cmd = Common.GetCommand(manager, "select SERVERPROPERTY('productversion') as ProductVersion",
                connection);
// ReSharper disable once SwitchStatementMissingSomeCases
            switch (connection.State)
            {
                case ConnectionState.Closed:
                    connection.Open();
                    break;
            }

            // A null version result skips the check and returns the connection as it is.
            object val = cmd.ExecuteScalar();
            if (val == null)
            {
                return connection;
            }
            string version = val.ToString();
            int dotIndex = version.IndexOf('.');
            // With no dot the whole string is parsed; example: "15.0.2000.5" gives 15, which
            // passes, while "8.00.194" gives 8 and throws because MIN_SQL_VERSION is 9.
            if (Convert.ToByte(dotIndex >= 0 ? version.Substring(0, dotIndex) : version,
                    CultureInfo.InvariantCulture) < MIN_SQL_VERSION)
            {
                throw new PipelineComponentHResultException(
                    "The minimum version of SQL Server required to run this component is SQL Server 2005.",
                    DTS_E_OLEDBDESTINATIONNOTSQLSERVER);
            }

            return connection;
        }

        protected void FireError(int errorCode, string subcomponent, string description)
        {
            bool cancel;
            // The cancel flag returned by SSIS is read into a local and not used.
            ComponentMetaData.FireError(errorCode, subcomponent, description, string.Empty, 0, out cancel);
        }

        protected void FireWarning(string message)
        {
            // Warnings always use code 0 and the component's own name as the subcomponent.
            ComponentMetaData.FireWarning(0, ComponentMetaData.Name, message, "", 0);
        }

        private void SetComponentVersion()
        {
            // Reads the attribute from the runtime type, not inherited, so the concrete derived
            // class must carry DtsPipelineComponentAttribute.
            var attributes =
                (DtsPipelineComponentAttribute)
                Attribute.GetCustomAttribute(GetType(), typeof (DtsPipelineComponentAttribute), false);

            ComponentMetaData.Version = attributes.CurrentVersion;
        }

        protected int GetComponentVersion()
        {
            var attributes =
                (DtsPipelineComponentAttribute)
                    Attribute.GetCustomAttribute(GetType(), typeof(DtsPipelineComponentAttribute), false);
            return attributes.CurrentVersion; 
        }

        /// <summary>
        /// Messages are only raised while DebugMode is true; otherwise FireInformationAgain is
        /// reset to false.
        /// </summary>
        protected void FireInformation(int informationCode, string subComponent, string description)
        {
            bool wasFired = false;
            if (DebugMode)
            {
                ComponentMetaData.FireInformation(informationCode, subComponent, description, string.Empty, 0,
                    ref wasFired);
            }
            // Records whether SSIS asked for the message to be fired again.
            FireInformationAgain = wasFired;
        }

        /// <summary>
        /// Each Prevent method reports its error to SSIS first and then throws the same code, so
        /// the designer shows a message and the operation is rejected.
        /// </summary>
        protected void PreventInsertInput()
        {
            FireError(DTS_E_CANTINSERTINPUT, string.Empty,
                "Component does not allow input insertion");
            throw new PipelineComponentHResultException(DTS_E_CANTINSERTINPUT);
        }

        protected void PreventInsertOutput()
        {
            FireError(DTS_E_CANTINSERTOUTPUT, string.Empty,
                "Component does not allow ouput insertion");
            throw new PipelineComponentHResultException(DTS_E_CANTINSERTOUTPUT);
        }

        public void PreventInsertOutputColumnAt()
        {
            FireError(DTS_E_CANTINSERTCOLUMN, string.Empty,
                "Component does not support output column insertions");
            throw new PipelineComponentHResultException(DTS_E_CANTINSERTCOLUMN);
        }

        public void PreventDeleteInput()
        {
            FireError(DTS_E_CANTREMOVEINPUTS, string.Empty,
                "Component does not support deleting inputs");
            throw new PipelineComponentHResultException(DTS_E_CANTREMOVEINPUTS);
        }

        public void PreventDeleteOutput()
        {
            FireError(DTS_E_CANTREMOVEOUTPUTS, string.Empty,
                "Component does not support deleting outputs");
            throw new PipelineComponentHResultException(DTS_E_CANTREMOVEOUTPUTS);
        }

        /// <summary>
        /// Wraps the base call with ValidateUsageType before it, which can reject the change by
        /// throwing, and PostProcessInputColumn after it, which can adjust the created input
        /// column.
        /// </summary>
        public override IDTSInputColumn100 SetUsageType(int inputId, IDTSVirtualInput100 virtualInput, int lineageId,
            DTSUsageType usageType){
            if (virtualInput == null){
                // A null virtual input skips both hooks and goes straight to the base
                // implementation.
                return base.SetUsageType(inputId, null, lineageId, usageType);
            }
            IDTSVirtualInputColumn100 vCol = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(lineageId);

            ValidateUsageType(vCol, usageType);
            IDTSInputColumn100 inputCol = base.SetUsageType(inputId, virtualInput, lineageId, usageType);
            PostProcessInputColumn(inputCol, usageType);

            return inputCol;
        }

        /// <summary>
        /// Marks every upstream column as read-only through SetUsageType, so the validation and
        /// post-processing hooks run for each one.
        /// </summary>
        protected void SetupInputColumnsFromVirtualInput(IDTSInput100 inputMain){
            IDTSVirtualInput100 vInput = inputMain.GetVirtualInput();

            foreach (IDTSVirtualInputColumn100 virtualCol in vInput.VirtualInputColumnCollection){
                SetUsageType(inputMain.ID, vInput, virtualCol.LineageID, DTSUsageType.UT_READONLY);
            }
        }


        /// <summary>
        /// Sealed so end-of-rowset bookkeeping always follows ProcessBuffer for the same buffer.
        /// </summary>
        public sealed override void ProcessInput(int inputId, PipelineBuffer buffer)
        {
            ProcessBuffer(inputId, buffer);

            if (buffer.EndOfRowset)
            {
                // Indexing InputInfos requires PreExecute to have registered this input ID.
                InputInfos[inputId].EndOfRowset = true;
                FinalizeInput(inputId);
            }
        }

        public override void PostExecute()
        {
            // Clearing here lets the next PreExecute add the same input IDs again without a
            // duplicate-key error.
            InputInfos.Clear();
            base.PostExecute();
        }

        /// <summary>
        /// The derived class gets the attribute's current version and does its own upgrade; the
        /// stored version is only ever raised, never lowered.
        /// </summary>
        public override void PerformUpgrade(int pipelineVersion)
        {
            int curVersion = GetComponentVersion();
            UpgradeComponent(curVersion);
            if (ComponentMetaData.Version < curVersion)
            {
                ComponentMetaData.Version = curVersion;
            }
        }


        /// <summary>
        /// Locks the single named variable for reading, fetches it as the only element and unlocks
        /// before returning the variable object.
        /// </summary>
        protected IDTSVariable100 GetVariable(string variableName)
        {
            IDTSVariables100 vars = null;

            VariableDispenser.LockForRead(variableName);
            VariableDispenser.GetVariables(out vars);
            IDTSVariable100 var = vars[0];
            vars.Unlock();

            return var;
        }

        protected object GetVariableValue(string variableName)
        {
            IDTSVariables100 vars = null;

            VariableDispenser.LockForRead(variableName);
            VariableDispenser.GetVariables(out vars);
            object returnValue = vars[0].Value;
            vars.Unlock();

            return returnValue;
        }

        /// <summary>
        /// Converts the value with Convert.ChangeType; example: a String variable holding "42" read
        /// as int gives 42.
        /// </summary>
        protected T GetVariableValue<T>(string variableName)
        {
            IDTSVariables100 vars = null;

            VariableDispenser.LockForRead(variableName);
            VariableDispenser.GetVariables(out vars);
            object returnValue = vars[0].Value;
            vars.Unlock();
            return (T)Convert.ChangeType(returnValue, typeof(T));
        }

        /// <summary>
        /// Locks one variable for writing, and the finally block releases the lock even when the
        /// assignment fails.
        /// </summary>
        protected void SetVariable(string variableName, object objval)
        {
            IDTSVariables100 vars = null;

            VariableDispenser.LockOneForWrite(variableName, ref vars);

            try
            {
                object var;

                try
                {
                    // Converts to the variable's current value type; example: "42" becomes 42 for
                    // an Int32 variable.
                    var = Convert.ChangeType(objval, vars[0].Value.GetType());
                }

                catch (Exception)
                {
                    
                    // When conversion throws, the raw value is stored unconverted.
                    var = objval;
                }
                vars[0].Value = var;
            }
            finally
            {
                vars.Unlock();
            }
        }


        /// <summary>
        /// Searches only the first input's upstream columns, compares names case-sensitively and
        /// returns null when none match.
        /// </summary>
        protected static IDTSVirtualInputColumn100 FindUpstreamVirtualInputColumnByName(IDTSComponentMetaData100 ComponentMetaData, string colName) {
            foreach (IDTSVirtualInputColumn100 col in ComponentMetaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection) {
                if (col.Name == colName) return col;
            }
            return null;
        }

        /// <summary>
        /// Builds one mapping per column of the first input; defaults are "&lt;ignore&gt;" for the
        /// destination and false for the identity and key flags when the properties are missing.
        /// </summary>
        protected List<ColumnMapping> CreateColumnMappingsFromMetadata() {
            var columns = new List<ColumnMapping>();
            foreach (IDTSInputColumn100 col in ComponentMetaData.InputCollection[0].InputColumnCollection) {
                var mapping = new ColumnMapping();
                mapping.InputColumn = col.Name;
                mapping.DestinationColumn = GetCustomPropertyValueInCollection<string>(col.CustomPropertyCollection, "DestinationColumn", "<ignore>");
                mapping.IsDestinationIdentity = GetCustomPropertyValueInCollection<bool>(col.CustomPropertyCollection, "IsIdentityColumn", false);
                mapping.IsKey = GetCustomPropertyValueInCollection<bool>(col.CustomPropertyCollection, "IsKeyColumn", false);
                columns.Add(mapping);
            }

            return columns;
        }


        /// <summary>
        /// Runs "select * from &lt;table&gt; where 1=0" with SchemaOnly and KeyInfo so the reader
        /// returns column schema without rows; the named manager builds the command and the passed
        /// connection runs it.
        /// </summary>
        protected IEnumerable<ExternalMetadataColumnCopy> GetDestinationSchemaTableColumns(string tableName, string connectionManagerName, DbConnection connection) {
            var connection2 = GetConnectionManagerFromRuntimeConnection(connectionManagerName, ComponentMetaData);

            var columns = new List<ExternalMetadataColumnCopy>();
            var cmd = Common.GetCommand(connection2, string.Format(CultureInfo.InvariantCulture, "select * from {0} where 1=0", DbFunctions.FixTableName(tableName)), connection);
            var dr = cmd.ExecuteReader(CommandBehavior.SchemaOnly | CommandBehavior.KeyInfo);
            var dt = dr.GetSchemaTable();
            dr.Close();

            // The identity column's name is looked up from the schema table once, then read on
            // each row to set IsIdentity.
            string identityName = Common.GetIdentityColumnName(dt);

            if (dt != null) {
                foreach (DataRow row in dt.Rows) {
                    var dataType = DataType.DT_EMPTY;
                    int precision = 0;
                    int scale = 0;
                    int length = 0;
                    int codePage = 0;
                    // Fills data type, precision, scale, length and code page by reference from
                    // the schema row, starting from DT_EMPTY and zeros.
                    Common.GetDtsTypeFromDataRecord(row, false, ref dataType, ref precision, ref scale, ref length, ref codePage);

                    var valcol = new ExternalMetadataColumnCopy(row["ColumnName"].ToString(), dataType, precision, scale, length, codePage, Convert.ToBoolean(row["IsReadOnly"],CultureInfo.InvariantCulture), Convert.ToBoolean(row["IsKey"],CultureInfo.InvariantCulture)) {
                        IsIdentity = Convert.ToBoolean(row[identityName])
                    };

                    columns.Add(valcol);
                }
            }

            return columns;
        }


        /// <summary>
        /// Includes only columns whose UseAsUpdateMatchColumn property exists and is non-empty;
        /// DestinationColumn is set only when UpdateMethodDestinationColumn is non-empty.
        /// </summary>
        protected List<ColumnMapping> CreateUpdateMappingsFromMetadata() {
            List<ColumnMapping> columns = new List<ColumnMapping>();
            try {
                foreach (IDTSInputColumn100 col in ComponentMetaData.InputCollection[0].InputColumnCollection) {
                    IDTSCustomProperty100 userprop = GetCustomPropertyInCollection(col.CustomPropertyCollection, "UseAsUpdateMatchColumn");
                    if (userprop != null && !string.IsNullOrEmpty(Convert.ToString(userprop.Value,CultureInfo.InvariantCulture))) {
                        ColumnMapping mapping = new ColumnMapping();
                        mapping.InputColumn = col.Name;
                        IDTSCustomProperty100 destprop = GetCustomPropertyInCollection(col.CustomPropertyCollection, "UpdateMethodDestinationColumn");
                        if (destprop != null && !string.IsNullOrEmpty(Convert.ToString(destprop.Value, CultureInfo.InvariantCulture))) {
                            mapping.DestinationColumn = Convert.ToString(destprop.Value, CultureInfo.InvariantCulture);
                        }
                        columns.Add(mapping);
                    }
                }
            }
// ReSharper disable once EmptyGeneralCatchClause
            catch (Exception) {
            }

            // Callers receive null, not an empty list, when no column qualifies.
            if (columns.Count == 0) columns = null;
            return columns;
        }

        protected string ReplaceVariableValue(string value, bool convertDatesToUtc = false) {
            // Tokens look like <@User::Name> or <@User::Name,false>: group 1 is the namespaced
            // variable name and group 3 the optional quote-escaping flag.
            Regex expression = new Regex("<@([\\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,([a-zA-Z]+))?>");

            foreach (Match m in expression.Matches(value)) {
                string varName = m.Groups[1].Value;
                IDTSVariable100 var = GetVariable(varName);
                string val = string.Empty;

                bool escapeSqlQuote = true;

                if (m.Groups.Count > 3 && m.Groups[3].Value.Length > 0) {
                    // The flag must be text Convert.ToBoolean accepts, such as true or false;
                    // without it escaping stays on.
                    escapeSqlQuote = Convert.ToBoolean(m.Groups[3].Value, CultureInfo.InvariantCulture);
                }

                if (escapeSqlQuote) {
                    // Escaping doubles single quotes, so O'Brien becomes O''Brien.
                    val = var.Value.ToString().Replace("'", "''");
                }
                else {
                    val = var.Value.ToString();
                }

                // Date variables are reformatted after escaping: ISO UTC with a trailing Z when
                // convertDatesToUtc is set, otherwise just yyyy-MM-dd.
                if (var.DataType == (int)TypeCode.DateTime) {
                    if (convertDatesToUtc) {
                        DateTime converted = Convert.ToDateTime(val);

                        converted = converted.ToUniversalTime();

                        val = converted.ToString("yyyy-MM-ddTHH:mm:ssZ");
                    }
                    else {
                        DateTime dt = Convert.ToDateTime(val);
                        val = dt.ToString("yyyy-MM-dd");
                    }
                }
                // Only $ needs escaping because the token pattern allows no other regex
                // metacharacters, and the evaluator returns val as-is so a $ in the value is not
                // read as a substitution.
                value = Regex.Replace(value, m.Value.Replace("$", "\\$"), match => val);
    
            }

            return value;
        }


        protected void SetBufferValue(PipelineBuffer buffer, IDTSOutputColumn100 column, int columnIndex, string str) {
            // Null or empty text writes a database null rather than a value.
            if (string.IsNullOrEmpty(str)) {
                buffer.SetNull(columnIndex);
                return;
            }

            switch (column.DataType) {
                    //number
                case DataType.DT_NUMERIC:
                    // NumberStyles.Any with the invariant culture accepts input such as
                    // "1,234.50", giving 1234.50.
                    buffer[columnIndex] = decimal.Parse(str, NumberStyles.Any,CultureInfo.InvariantCulture);
                    break;
                case DataType.DT_DBDATE:
                case DataType.DT_DBTIMESTAMP:
                    buffer[columnIndex] = Convert.ToDateTime(str,CultureInfo.InvariantCulture);
                    break;
                case DataType.DT_IMAGE:
                    // Image columns expect Base64 text and receive the decoded bytes.
                    buffer[columnIndex] = Convert.FromBase64String(str);
                    break;
                default:
                    // Every other data type receives the text as-is, and the buffer's setter
                    // handles it for that column.
                    buffer[columnIndex] = str;
                    break;
            }
        }

        protected bool IsNumeric(string stringToTest){
            int result;
            // Only whole numbers that fit an int pass; "3.5" and "2147483648" both return false.
            bool returnVal = int.TryParse(stringToTest, out result);
            return returnVal;
        }


      
    }
}
