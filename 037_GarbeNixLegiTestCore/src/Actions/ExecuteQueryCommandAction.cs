/*
 * Defines a test step that generates code to run a query asset against a connection asset. Its
 * settings (query asset id, connection asset id and an integer timeout) live in the option group
 * built by CreateCreationParametersDescriptor, and the properties read and write that group by
 * option key. ValidateParameters checks the two asset ids before use. CreateStatements then emits
 * statements that load both assets into local variables, followed by a call to
 * GridCollectionLoader.ExecuteCommand that uses those variables.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Globalization;
using System.Linq.Expressions;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.DataComparison.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class ExecuteQueryCommandAction : TestStepAction
    {
        #region Constants

        /// <summary>
        /// Used both as the step's Name and as the display name of its option group.
        /// </summary>
        internal const string CommandDisplayName = "Execute Query (Command)";

        #endregion

        #region Constructors

        /// <summary>
        /// The base class receives the type id and a newly built option group, so each instance has
        /// its own option storage.
        /// </summary>
        public ExecuteQueryCommandAction()
            : base(UniqueActionTypeId, CreateCreationParametersDescriptor())
        {
            Name = CommandDisplayName;
            TestCategory = DataManagementTestCategory.Instance;
            IconGeometry = "M6.65,12.907 L8.7150001,12.907 8.8900002,12.907 11.188,12.907 C11.251,13.356 11.52,13.734 11.835,14 L7.808,14 C7.4910001,14 6.781,13.551 6.65,12.907 z M12.405,7.3920002 C12.828,7.5630002 13.005999,8.0249996 13.075,8.309 L12.012999,8.309 C12.033,8.0290003 12.064999,7.9819999 12.143,7.7919998 12.221,7.6009998 12.405,7.3920002 12.405,7.3920002 z M7.9,7.3210001 L11.423,7.3210001 C11.168,7.71 11.144,8.2229996 11.144,8.5159998 11.144,9.4499998 11.663,10.233 12.168,10.99 12.623999,11.672 13.054,12.315 13.054,13.003 13.054,13.211 12.965,13.467 12.778,13.669 12.778,13.669 12.307,13.302 12.091,12.912 11.898,12.562 11.935,12.048 11.935,12.048 L8.6339997,12.048 C8.4329995,11.559 8.137,11.073 7.847,10.599 7.3979997,9.8730001 6.9759997,9.1829996 6.9759997,8.6199999 6.9759997,7.71 7.2519998,7.3210001 7.9,7.3210001 z M6.156,1.77 C8.5489997,1.77 10.461,2.701 10.461,3.888 L10.461,6.0710001 9.2119998,6.0710001 9.2130002,5.145 C8.486,5.5549998 7.4039997,5.8189998 6.156,5.8189998 4.9669999,5.8189998 3.8959998,5.527 3.1579999,5.1230001 L3.1579999,7.763 3.1579999,11.639 C3.2249998,11.852 3.9089998,12.319 5.1769999,12.491 5.2369999,12.784 5.3449997,13.142 5.544,13.554 5.5869998,13.643 5.6409997,13.707 5.6880001,13.789 3.505,13.674 1.9059999,12.776 1.9059999,11.653 L1.9059999,5.2480001 4.4629997,2.691 3.8689999,2.098 C4.5289997,1.892 5.3089999,1.77 6.156,1.77 z M0,0 L2.6939999,2.6919999 0,5.3860002 z";
        }

        #endregion

        #region Static Fields

        /// <summary>
        /// Identifies this action type to the base class; it must stay constant so the type can be
        /// recognised again.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("7404459F-7106-4E91-8ADD-E984A9240D60");

        #endregion

        #region Static Methods

        /// <summary>
        /// The option keys registered here are the same strings the properties below use as
        /// indexers, so renaming one side alone breaks the link.
        /// </summary>
        private static IOptionGroup CreateCreationParametersDescriptor()
        {
            var description = new OptionGroup("ExecuteSqlAction", CommandDisplayName, "Configure the parameters to execute a command against a data source");

            description.Add(new TestAssetPickerOption("QueryAssetUniqueId", "Query asset", "The asset containing the query to run against the specified connection", new[] { CoreAssetGroups.Queries }));
            description.Add(new TestAssetPickerOption("ConnectionAssetUniqueId", "Connection asset", "The connection against which to run the query", new[] { CoreAssetGroups.Connections }));
            // Default 30, and the allowed range is 0 to Int32.MaxValue, so negative timeouts fall
            // outside the option's bounds.
            description.Add(new Int32Option("Timeout", "Timeout", "The timeout to use with the query", 30, 0, Int32.MaxValue));

            return description;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Only Timeout is named here, and it is the one argument CreateStatements builds through
        /// GetParameterExpression.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames { get { yield return PropertyHelper.GetPropertyName<int>(() => Timeout); } }

        /// <summary>
        /// Each asset is checked on its own, so up to two errors can come back, one per asset.
        /// Guid.Empty counts as "not selected" and skips the lookup.
        /// </summary>
        protected override GarbeNix.Common.Wrappers.IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(errors =>
            {
                if (this.QueryAssetUniqueId == Guid.Empty)
                {
                    errors.Add("No query asset selected");
                }
                else if (this.GetAsset(this.QueryAssetUniqueId) == null)
                {
                    errors.Add("Query asset selected could not be found");
                }

                if (this.ConnectionAssetUniqueId == Guid.Empty)
                {
                    errors.Add("No connection asset selected");
                }
                else if (this.GetAsset(this.ConnectionAssetUniqueId) == null)
                {
                    errors.Add("Connection asset selected could not be found");
                }
            });
        }

        #region Public Properties

        /// <summary>
        /// Stored in the composed Guid options of CreationParameters rather than in a field, so it
        /// stays in step with the option group.
        /// </summary>
        public Guid ConnectionAssetUniqueId
        {
            get { return this.CreationParameters.ComposedOptions<Guid>()["ConnectionAssetUniqueId"]; }
            set { this.CreationParameters.ComposedOptions<Guid>()["ConnectionAssetUniqueId"] = value; }
        }

        public Guid QueryAssetUniqueId
        {
            get { return this.CreationParameters.ComposedOptions<Guid>()["QueryAssetUniqueId"]; }
            set { this.CreationParameters.ComposedOptions<Guid>()["QueryAssetUniqueId"] = value; }
        }

        /// <summary>
        /// Read from the Int32 options under the "Timeout" key registered in the descriptor.
        /// </summary>
        public int Timeout
        {
            get { return this.CreationParameters.Int32Options["Timeout"]; }
            set { this.CreationParameters.Int32Options["Timeout"] = value; }
        }

        #endregion

        #endregion

        #region Methods

        /// <summary>
        /// Because this is an iterator, the null checks and asset lookups run only once enumeration
        /// starts, not when the method is called.
        /// </summary>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            if (container == null)
                throw new ArgumentNullException("container");

            if (context == null)
                throw new ArgumentNullException("context");

            // Assets are looked up in the supplied container, which may differ from the one used
            // by ValidateParameters, so a missing asset is caught again here.
            var connection = container.GetAsset(ConnectionAssetUniqueId);
            if (connection == null)
                throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture, "Cannot create execute query action for connection asset not contained in the test suite  - '{0}'.", ConnectionAssetUniqueId));

            var query = container.GetAsset(QueryAssetUniqueId);
            if (query == null)
                throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture, "Cannot create execute query action for query asset not contained in the test suite  - '{0}'.", QueryAssetUniqueId));

            // The loading statements must come before the call statement, because the call refers
            // to the local variables "connection" and "query" by name. These names must match the
            // strings used below.
            foreach (var statement in connection.ReadToVariable("connection"))
                yield return statement;

            foreach (var statement in query.ReadToVariable("query"))
                yield return statement;

            // Builds GridCollectionLoader.ExecuteCommand(connection.ProviderInvariantName,
            // connection.ConnectionString, query, timeout) as a code expression. The provider and
            // connection string come from properties of the loaded connection variable.
            var method = new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof(GridCollectionLoader)), "ExecuteCommand");
            var providerName = new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("connection"), "ProviderInvariantName");
            var connectionString = new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("connection"), "ConnectionString");
            var methodInvoke = new CodeMethodInvokeExpression(method,
                providerName,
                connectionString,
                new CodeVariableReferenceExpression("query"),
                GetParameterExpression(() => Timeout));

            // The call result is not stored, since the step only executes the command.
            yield return new CodeExpressionStatement(methodInvoke);
        }

        #endregion

        #region IGeneratedTestComponentContainer

        /// <summary>
        /// Connection comes first, then query. Both ids are yielded even when one is Guid.Empty,
        /// because nothing here checks them.
        /// </summary>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield return ConnectionAssetUniqueId;
            yield return QueryAssetUniqueId;
        }

        /// <summary>
        /// Yields nothing, because this step needs no generated resources of its own.
        /// </summary>
        public override IEnumerable<ITestResource> GeneratedTestResources { get { yield break; } }

        #endregion
    }
}
