/*
 * Stores an ADO.NET provider name and connection string as a test asset, and uses them to run
 * queries that return data grids. The two values are kept in XML metadata, where the connection
 * string is encrypted, and in a byte array built from a Helper.Connection. They are also emitted
 * as CodeDom statements that rebuild the connection in generated test code. At run time the
 * Effective properties apply parameter overrides before a connection is handed out or a grid is
 * loaded. The grid-provider methods create and configure ExecuteQueryGridAction and QueryAsset
 * objects that point back at this asset by its UniqueId.
 */
using DotLiquid;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.DataComparison.Helper;
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
namespace GarbeNix.LegiTest.Core.Assets
{
    /// <summary>
    /// Acts as the asset, the connection provider and the grid data provider at once, so one
    /// instance answers all three interfaces with the same two stored values.
    /// </summary>
    public class ConnectionAsset :
        BinaryAsset,
        IConnectionProvider,
        IGridDataProvider,
        IConnection
    {
        /// <summary>
        /// Attribute names shared by ReadAssetMetadata and WriteAssetMetadata; renaming either one
        /// stops previously written metadata from being read back.
        /// </summary>
        private const string ProviderName = "provider";
        private const string ConnectionStringName = "connectionString";

        internal const string AssetName = "ADO.NET Connection";

        /// <summary>
        /// Fixed type id handed to the base constructor along with AssetName and the Connections
        /// group.
        /// </summary>
        public static readonly Guid UniqueAssetTypeId = new Guid("829B5100-8A1A-46EC-B733-9EA62FA7DC39");

        public ConnectionAsset()
          : base(AssetName, UniqueAssetTypeId, CoreAssetGroups.Connections)
        {
            TestCategory = DataManagementTestCategory.Instance;
            IconGeometry = "M13.313,11.997 L14,11.997 14,12.913 13.313,12.913 z M0,11.997 L0.68799995,11.997 0.68799995,12.913 0,12.913 z M6.9999999,11.957 C6.9310002,11.957 6.8649997,11.971 6.8060002,11.997 6.6269998,12.071 6.5019998,12.249 6.5019998,12.455 6.5019998,12.659 6.6269998,12.837 6.8049998,12.913 6.8649997,12.939 6.9310002,12.953 6.9999999,12.953 7.0700001,12.953 7.1350002,12.939 7.196,12.913 7.374,12.837 7.499,12.659 7.499,12.455 7.499,12.249 7.374,12.071 7.1950001,11.997 7.1350002,11.971 7.0700001,11.957" + Environment.NewLine + "6.9999999,11.957 z M4.321,2.9689999 L4.321,5.3069997 4.321,8.7389998 C4.394,8.9729998 5.2870001,9.5549998 6.9749998,9.5549998 8.6490001,9.5549998 9.5909995,8.9529998 9.6780004,8.7509997 L9.6839999,2.9889994 C9.038,3.3509998 8.0810003,3.585 6.9749998,3.585 5.9219999,3.585 4.9749998,3.3269997 4.321,2.9689999 z M6.9749998,0 C9.0950002,0 10.787,0.82499981 10.787,1.8769999 L10.787,8.7509997 C10.787,9.7229998 9.3249997,10.517 7.459,10.639 L7.459,11.121 C7.8689999,11.265 8.196,11.587 8.3369998,11.997 L12.634,11.997 12.634,12.913 8.3330001,12.913 C8.1420001,13.467 7.6199998,13.869 6.9999999,13.869 6.38,13.869 5.8590001,13.467 5.6680001,12.913 L1.3660001,12.913 1.3660001,11.997 5.664,11.997 C5.8060002,11.587 6.131,11.265 6.5419997,11.121 L6.5419997,10.641 C4.6189999,10.535 3.213,9.7429998 3.213,8.7509997 L3.213,1.8769999 C3.213,0.81400013 4.8829998,0 6.9749998,0 z";
            // New assets start with the SqlClient provider, so only the connection string has to
            // be filled in.
            ProviderInvariantName = "System.Data.SqlClient";
        }

        public override Type RuntimeType
        {
            get { return typeof(Helper.Connection); }
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exceptions unknown")]
        protected override void ReadAssetMetadata(System.Xml.Linq.XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // A "Value" child element takes priority: its text becomes the connection string
            // unchanged, the provider is forced to SqlClient, and the attributes are not read at
            // all.
            var connectionStringElement = element.Elements("Value").FirstOrDefault();
            if (connectionStringElement != null)
            {
                ProviderInvariantName = "System.Data.SqlClient";
                ConnectionString = connectionStringElement.Value;
                return;
            }
            else
            {
                ProviderInvariantName = element.GetChildAttributeValue(ProviderName);
            }
            string cs = element.GetChildAttributeValue(ConnectionStringName);
            try
            {
                // WriteAssetMetadata always stores the encrypted form, but if decryption throws,
                // the value read from the attribute is kept exactly as it was read.
                cs = StringEncrypt.Decrypt(cs);
            }
            catch
            {
            }
            ConnectionString = cs;
        }

        protected override void WriteAssetMetadata(System.Xml.Linq.XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            element.Add(ProviderInvariantName.ToXAttribute(ProviderName));
            // Only the attribute form is written, so a round trip through ReadAssetMetadata takes
            // the decrypting branch.
            element.Add(StringEncrypt.Encrypt(ConnectionString).ToXAttribute(ConnectionStringName));
        }

        protected override GarbeNix.Common.Wrappers.IValidationResult Validate(IParameterProvider parameterProvider)
        {
            var validationResult = ValidationResultFactory.Create(errors =>
                                                                  {
                                                                      // Both values are looked up through the parameter
                                                                      // provider by this asset's UniqueId, so validation
                                                                      // checks what parameters supply rather than only the
                                                                      // stored properties.
                                                                      var connectionString = parameterProvider.GetTypedParameter(UniqueId, () => ConnectionString);
                                                                      var providerName = parameterProvider.GetTypedParameter(UniqueId, () => ProviderInvariantName);
                                                                      // Emptiness is tested before format, so a blank
                                                                      // string yields only "No connection string entered".
                                                                      // The provider checks run independently, so one call
                                                                      // can report up to two errors.
                                                                      if (string.IsNullOrWhiteSpace(connectionString))
                                                                      {
                                                                          errors.Add("No connection string entered");
                                                                      }
                                                                      else if (!ConnectionStringValidator.IsValid(connectionString))
                                                                      {
                                                                          errors.Add("Connection string not valid");
                                                                      }
                                                                      if (string.IsNullOrWhiteSpace(providerName))
                                                                      {
                                                                          errors.Add("No provider entered");
                                                                      }
                                                                      else if (!ConnectionStringValidator.IsValidProvider(providerName))
                                                                      {
                                                                          errors.Add("Provider not valid");
                                                                      }
                                                                  });
            return validationResult;
        }

        #region Factory Methods

        protected override CodeExpression ConvertFromStorageType(CodeExpression storageRetriever)
        {
            // Emits a call to Helper.Connection.ReadFromByteArray on the stored bytes, which
            // mirrors WriteValue's serialisation.
            return new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(Helper.Connection)), "ReadFromByteArray", new[] { storageRetriever });
        }

        public override IEnumerable<CodeStatement> ReadToVariable(string variableName)
        {
            // The base statements come first so the variable exists before the two reassignments
            // below overwrite its properties with parameter values.
            foreach (var statement in base.ReadToVariable(variableName))
            {
                yield return statement;
            }
            yield return GetParameterReassignmentExpression(variableName, () => ConnectionString);
            yield return GetParameterReassignmentExpression(variableName, () => ProviderInvariantName);
        }
        #endregion

        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // These two names must match the properties that ReadToVariable reassigns and that
                // the Effective getters resolve.
                yield return PropertyHelper.GetPropertyName(() => ConnectionString);
                yield return PropertyHelper.GetPropertyName(() => ProviderInvariantName);
            }
        }

        public string ConnectionString { get; set; }

        public string ProviderInvariantName { get; set; }

        public string EffectiveConnectionString
        {
            get { return GetParameterizedValue(() => ConnectionString); }
        }
        public string EffectiveProviderInvariantName
        {
            get { return GetParameterizedValue(() => ProviderInvariantName); }
        }
        #region Database Access

        protected override byte[] WriteValue()
        {
            // Serialises the raw stored values, not the Effective ones, so parameter overrides are
            // never persisted.
            var connection = new Helper.Connection {ConnectionString = ConnectionString, ProviderInvariantName = ProviderInvariantName};
            return connection.WriteToByteArray();
        }

        protected override void ReadValue(byte[] array)
        {
            Helper.Connection conn = Helper.Connection.ReadFromByteArray(array);
            ConnectionString = conn.ConnectionString;
            ProviderInvariantName = conn.ProviderInvariantName;
        }
        #endregion

        #region IConnectionProvider Members

        public IEnumerable<IConnection> ReadConnections()
        {
            // The check is made on the stored values, but the connection returned is built from
            // the Effective values. A blank stored field gives an empty sequence even if a
            // parameter would supply it.
            if (string.IsNullOrWhiteSpace(ConnectionString) || string.IsNullOrWhiteSpace(ProviderInvariantName))
            {
                return Enumerable.Empty<IConnection>();
            }

            return new List<IConnection> { new Helper.Connection { ConnectionString = EffectiveConnectionString, ProviderInvariantName = EffectiveProviderInvariantName } };
        }
        #endregion

        #region IGridDataProvider Members

        public ITestStepAction CreateExecuteGridAction()
        {
            // Links the new action to this asset; the query id, timeout and disk flag stay at the
            // action's defaults until ApplyExecuteGridActionProperties is called.
            return new ExecuteQueryGridAction() {ConnectionAssetUniqueId = UniqueId};
        }

        public void ApplyExecuteGridActionProperties(ITestStepAction action, Guid connectionAssetId, Guid queryAssetId, int timeout, bool diskBased, string targetResourceKey)
        {
            // Any action that is not an ExecuteQueryGridAction is left unchanged without an error.
            var executeQueryGridAction = action as ExecuteQueryGridAction;
            if (executeQueryGridAction != null)
            {
                executeQueryGridAction.ConnectionAssetUniqueId = connectionAssetId;
                executeQueryGridAction.QueryAssetUniqueId = queryAssetId;
                executeQueryGridAction.DiskBased = diskBased;
                executeQueryGridAction.Timeout = timeout;
                executeQueryGridAction.TargetResourceKey = targetResourceKey;
            }
        }

        public void PrepareActionForEdit(ITestStepAction action)
        {
        }

        public bool RequiresQuery
        {
            // Always true, because Execute and CreateExecuteCodeStatements both need query text to
            // load a grid.
            get { return true; }
        }

        public GarbeNix.Common.Sql.RowStoreGrid.IGrid Execute(string query, ITestStepAction executeAction, int timeout, bool diskBased)
        {
            // Uses the parameter-resolved provider and connection string. Only the first grid of
            // the collection is returned, or null when LoadGrid yields none.
            return GridCollectionLoader.LoadGrid(EffectiveProviderInvariantName, EffectiveConnectionString, query, diskBased, timeout).FirstOrDefault();
        }

        public IEnumerable<CodeStatement> CreateExecuteCodeStatements(string query, ITestStepAction executeAction)
        {
            // The generated code declares a local named "connection", which the LoadGrid call
            // below refers to by that exact name.
            foreach (var statement in ReadToVariable("connection"))
            {
                yield return statement;
            }
            // The query is embedded as a literal, with diskBased fixed to false and timeout to
            // 900, in the same argument order as in Execute.
            yield return new CodeVariableDeclarationStatement(typeof(GarbeNix.Common.Sql.RowStoreGrid.GridCollection),
                "gridCollection",
                new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof(GridCollectionLoader)), "LoadGrid"),
                                               new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("connection"), "ProviderInvariantName"),
                                               new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("connection"), "ConnectionString"),
                                               new CodePrimitiveExpression(query),
                                               new CodePrimitiveExpression(false),
                                               new CodePrimitiveExpression(900)));
            // The generated method returns the grid at index 0 of the collection.
            yield return new CodeMethodReturnStatement(
                new CodeIndexerExpression(new CodeVariableReferenceExpression("gridCollection"), new CodePrimitiveExpression(0)));
        }

        public void ApplyQuery(string query, ITestAsset asset)
        {
            // Only a QueryAsset receives the text; any other asset is ignored.
            var queryAsset = asset as QueryAsset;

            if (queryAsset != null)
            {
                queryAsset.Query = query;
            }
        }

        public ITestAsset CreateQuery(string query)
        {
            return new QueryAsset {Query = query};
        }

        public Guid GetQueryUniqueId(ITestStepAction action)
        {
            // Gives Guid.Empty when the action is null or of another type.
            return (action as ExecuteQueryGridAction)?.QueryAssetUniqueId ?? Guid.Empty;
        }

        public bool GetIsDiskBased(ITestStepAction action)
        {
            var adoGridAction = action as ExecuteQueryGridAction;
            // False for null or any action that is not an ExecuteQueryGridAction.
            return adoGridAction != null && adoGridAction.DiskBased;
        }

        public int GetTimeout(ITestStepAction action)
        {
            // Falls back to 30 when the action is not an ExecuteQueryGridAction; for example,
            // passing null gives 30.
            return (action as ExecuteQueryGridAction)?.Timeout ?? 30;
        }
        #endregion
    }
}
