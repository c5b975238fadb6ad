/*
 * Defines a test step that loads a result-set grid from a query run against a connection and
 * stores one result set in the test resources under a chosen key. The static option group declares
 * the settings, and the properties read and write them by the same names. Validation checks that
 * the picked assets exist. CreateStatements emits CodeDom statements that read both assets into
 * locals, load the grid collection, optionally assert the result-set count, and store the chosen
 * grid. GetColumns runs the same load directly through GridCollectionLoader.LoadColumns to report
 * the columns at design time.
 */
using GarbeNix.Common;
using GarbeNix.Common.Options;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.DataComparison.Helper;
using System;
using System.Collections.Generic;
using System.CodeDom;
using System.Globalization;
using System.Linq;

namespace GarbeNix.LegiTest.Core.Actions
{
	public class ExecuteQueryGridAction : TestStepAction, IGridColumnProvider
	{
        #region Internal Constants

        internal const string DisplayName = "Execute Query (Grid)";

        #endregion Internal Constants

        #region Constructor(s)

        /// <summary>
        /// The fixed type id and the option group from CreateOptions are handed to the base class,
        /// so every instance shares the same option layout.
        /// </summary>
        public ExecuteQueryGridAction() : base(UniqueActionTypeId, CreateOptions())
		{
			Name = DisplayName;
			TestCategory = DataManagementTestCategory.Instance;
            IconGeometry = "M7.895,11.336 L7.895,12.732 11.833,13.218 11.833,11.55 z M11.833,9.3419998 L7.895,9.3719997 7.895,10.626 11.833,10.778 z M11.833,6.872 L7.895,7.2359998 7.895,8.6559999 11.833,8.5639999 z M12.524,6.1129998 L12.524,14 7.203,13.34 7.203,6.6049999 z M6.187,1.7849998 C8.5930001,1.7849998 10.515,2.721 10.515,3.9139998 L10.515,5.0379997 5.947,5.4589999 5.947,5.8399999 C4.8500001,5.8029999 3.865,5.5329999 3.1740003,5.1549999 L3.1729999,7.8099997 3.1729999,11.706 C3.253,11.96 4.1920002,12.566 5.947,12.621 L5.947,13.88 C3.635,13.817 1.915,12.889 1.915,11.718 L1.915,5.2739998 4.4850001,2.7049999 3.8930001,2.1139998 C4.5550001,1.9070001 5.3380001,1.7849998 6.187,1.7849998 z M0,0 L2.7070003,2.7059999 0,5.4129998 z";
		}

        #endregion Constructor(s)

        #region Public Constants

        /// <summary>
        /// Unique type id
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("5CC010DF-35AB-47CC-8960-3C1B68233E01");

        #endregion Public Constants

        #region Private Static Methods

        private static IOptionGroup CreateOptions()
        {
            // Each option is keyed by nameof of its property, and the properties below look up
            // CreationParameters with matching string literals, so renaming a property means
            // updating its literal too.
            var group = new OptionGroup(
                "ExecuteSqlAction",
                Strings.ExecuteQueryGridAction_CreateOptions_Execute_Query__Grid_,
                Strings.ExecuteQueryGridAction_CreateOptions_Configure_the_parameters_to_load_a_grid_from_a_data_source_into_the_test_resources);

            group.Add(new TestAssetPickerOption(
                nameof(QueryAssetUniqueId),
                Strings.ExecuteQueryGridAction_CreateOptions_Query_asset,
                Strings.ExecuteQueryGridAction_CreateOptions_The_asset_containing_the_query_to_run_against_the_specified_connection,
                    CoreAssetGroups.Queries));

            group.Add(new TestAssetPickerOption(
                nameof(ConnectionAssetUniqueId),
                Strings.ExecuteQueryGridAction_CreateOptions_Connection_asset,
                Strings.ExecuteQueryGridAction_CreateOptions_The_connection_against_which_to_run_the_query,
                    CoreAssetGroups.Connections));

            // The resource key option feeds TargetResourceKey, which is used both for the store
            // call in CreateStatements and for the resource advertised by GeneratedTestResources.
            group.Add(new GeneratedResourceKeyOption(
                nameof(TargetResourceKey),
                Strings.ExecuteQueryGridAction_CreateOptions_Resource_key,
                Strings.ExecuteQueryGridAction_CreateOptions_The_key_to_give_to_the_grid_placed_in_the_test_resources,
                    false));

            group.Add(new Int32Option(
                nameof(ResultSetIndex),
                Strings.ExecuteQueryGridAction_CreateOptions_Result_set_index,
                Strings.ExecuteQueryGridAction_CreateOptions_The_zero_based_index_of_the_result_set_to_save,
                0,
                0,
                1024));

            // DiskBased is written into the generated code as a literal, so it cannot be
            // overridden through parameters.
            group.Add(new BoolOption(
                nameof(DiskBased),
                Strings.ExecuteQueryGridAction_CreateOptions_Low_memory_mode,
                Strings.ExecuteQueryGridAction_CreateOptions_True_if_the_grid_should_be_a_disk_based_grid__rather_than_in_memory__for_larger_grids_,
                    false));

            group.Add(new Int32Option(
                nameof(Timeout),
                Strings.ExecuteQueryGridAction_CreateOptions_Timeout,
                Strings.ExecuteQueryGridAction_CreateOptions_The_timeout_to_use_with_the_query,
                30,
                0,
                int.MaxValue));

            return group;
        }

        #endregion Private Static Methods

        #region Public Properties

        /// <summary>
        /// Only Timeout is exposed for parameterisation, which matches CreateStatements emitting it
        /// through GetParameterExpression and GetColumns resolving it with the step's own id, while
        /// the other settings are baked in as literals.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                yield return PropertyHelper.GetPropertyName(() => Timeout);
            }
        }

        #endregion Public Properties

        #region Protected Methods

		protected override IValidationResult ValidateParameters(Contracts.Core.IParameterProvider parameterProvider)
		{
			// Every check adds to the same error list, so a step missing both assets and the key
			// reports all five possible problems together rather than stopping at the first.
			return ValidationResultFactory.Create(errors =>
			{
				// An empty Guid means nothing was picked, while a non-empty id that GetAsset
				// cannot resolve means the picked asset is gone, so the two cases get different
				// messages.
				if (QueryAssetUniqueId == Guid.Empty)
				{
					errors.Add("No query asset selected");
				}
				else if (this.GetAsset(QueryAssetUniqueId) == null)
				{
					errors.Add("Query asset selected could not be found");
				}
				if (ConnectionAssetUniqueId == Guid.Empty)
				{
					errors.Add("No connection asset selected");
				}
				else if (this.GetAsset(ConnectionAssetUniqueId) == null)
				{
					errors.Add("Connection asset selected could not be found");
				}
				if (string.IsNullOrWhiteSpace(TargetResourceKey))
				{
					errors.Add("No target resource key selected");
				}
			});
		}

        #endregion Protected Methods

        #region Public Properties

        public Guid ConnectionAssetUniqueId
		{
			get { return CreationParameters.ComposedOptions<Guid>()["ConnectionAssetUniqueId"]; }
			set { CreationParameters.ComposedOptions<Guid>()["ConnectionAssetUniqueId"] = value; }
		}

		public Guid QueryAssetUniqueId
		{
			get { return CreationParameters.ComposedOptions<Guid>()["QueryAssetUniqueId"]; }
			set { CreationParameters.ComposedOptions<Guid>()["QueryAssetUniqueId"] = value; }
		}

        public int ResultSetIndex
        {
            get { return CreationParameters.Int32Options["ResultSetIndex"]; }
            set { CreationParameters.Int32Options["ResultSetIndex"] = value; }
        }

        public bool DiskBased
        {
            get { return CreationParameters.BoolOptions["DiskBased"]; }
            set { CreationParameters.BoolOptions["DiskBased"] = value; }
        }

		public string TargetResourceKey
		{
			get { return CreationParameters.StringOptions["TargetResourceKey"]; }
			set { CreationParameters.StringOptions["TargetResourceKey"] = value; }
		}

        public int Timeout
        {
            get { return CreationParameters.Int32Options["Timeout"]; }
            set { CreationParameters.Int32Options["Timeout"] = value; }
        }

        #endregion Public Properties

        #region Public Methods

		/// <summary>
		/// Because this is an iterator, the null checks and asset lookups run only when the caller
		/// starts enumerating, not when the method is called.
		/// </summary>
		public override IEnumerable<CodeStatement> 
            CreateStatements(ITestSuiteContainer container, IGenerationContext context)
		{
			if (container == null)
				throw new ArgumentNullException(nameof(container));
			if (context == null)
				throw new ArgumentNullException(nameof(context));

			ITestAsset connectionAsset = container.GetAsset(ConnectionAssetUniqueId);
			if (connectionAsset == null)
				throw new InvalidOperationException(
                    string.Format(CultureInfo.InvariantCulture, 
                    "Cannot create store grid from query action for connection asset not contained in the test suite  - '{0}'.", 
                    ConnectionAssetUniqueId));

			var queryAsset = container.GetAsset(QueryAssetUniqueId);
			if (queryAsset == null)
				throw new InvalidOperationException(
                    string.Format(CultureInfo.InvariantCulture, 
                    "Cannot create store grid from query action for query asset not contained in the test suite  - '{0}'.", 
                    QueryAssetUniqueId));

			// The asset reads must come first, since the grid load emitted below refers to the
			// generated locals by the literal names "connection" and "query".
			foreach (var code in connectionAsset.ReadToVariable("connection"))
			{
                yield return code;
			}

			foreach (var code in queryAsset.ReadToVariable("query"))
			{
                yield return code;
			}

            // The emitted declaration calls GridCollectionLoader.LoadGrid with the connection's
            // provider invariant name and connection string, the query text, the DiskBased flag
            // and the timeout expression, and the result is named "gridCollection" for the assert
            // and indexer that follow.
            yield return new CodeVariableDeclarationStatement(
                typeof(GridCollection),
                "gridCollection",
                new CodeMethodInvokeExpression(
                    new CodeMethodReferenceExpression(
                        new CodeTypeReferenceExpression(
                            typeof(GridCollectionLoader)),
                            "LoadGrid"),
                    new CodePropertyReferenceExpression(
                        new CodeVariableReferenceExpression("connection"),
                        "ProviderInvariantName"),
                    new CodePropertyReferenceExpression(
                        new CodeVariableReferenceExpression("connection"),
                        "ConnectionString"),
                    new CodeVariableReferenceExpression("query"),
                    new CodePrimitiveExpression(DiskBased),
                    GetParameterExpression(() => Timeout)));

            // One expression object serves both as the assert's lower bound and as the indexer
            // argument, so both always use the same index.
            var resultSetIndexExpression = new CodePrimitiveExpression(ResultSetIndex);

            // When the context cannot assert, no count check is emitted, and an index beyond the
            // returned result sets is caught only by the indexer at run time.
            if (context.CanAssert)
            {
                var gridCountExpression = new CodePropertyReferenceExpression(
                    new CodeVariableReferenceExpression("gridCollection"),
                    "Count");

                // The emitted check is Count greater than ResultSetIndex; for example, index 2
                // needs at least 3 result sets, which is why the message is formatted with
                // ResultSetIndex + 1.
                foreach (var code in container.GenerationTarget.AssertEmitter.GreaterThan(
                    UniqueId, 
                    Name, 
                    Strings.ExecuteQueryGridAction_CreateStatements_Grid_Count, 
                    gridCountExpression,
                    resultSetIndexExpression,
                    string.Format(
                        CultureInfo.CurrentCulture,
                        Strings.StoreGridFromQueryAction_Expected_a_result_set_collection_with_at_least__0__result_sets_,
                        ResultSetIndex + 1)))
                {
                    yield return code;
                }
            }

            var targetGridExpression = new CodeIndexerExpression(
                new CodeVariableReferenceExpression("gridCollection"),
                resultSetIndexExpression);

            // The stored value is gridCollection[ResultSetIndex], saved under TargetResourceKey,
            // so later steps read this one grid and not the whole collection.
            yield return context.TestResources.Store(TargetResourceKey, targetGridExpression);
		}

		/// <summary>
		/// Both ids are yielded as they stand, including Guid.Empty when an asset has not been
		/// picked.
		/// </summary>
		public override IEnumerable<Guid> GetUsedAssetUniqueIds()
		{
			yield return ConnectionAssetUniqueId;
			yield return QueryAssetUniqueId;
		}

		public override IEnumerable<ITestResource> GeneratedTestResources
		{
			get
			{
				// Exactly one resource is advertised, keyed by TargetResourceKey and typed by
				// IGrid's full name, matching the Store call in CreateStatements.
				yield return new TestResource(this, TargetResourceKey, typeof(IGrid).FullName, "Grid");
			}
		}

        #endregion Public Methods

        #region IGridColumnProvider implementation

        /// <summary>
        /// Returns a list of columns that the step will store
        /// </summary>
        /// <param name="suite">The test suite in which the step sits</param>
        public IList<GridColumn> GetColumns(ITestSuite suite)
        {
            #region ArgumentChecking

            if (suite == null) throw new ArgumentNullException(nameof(suite));

            #endregion ArgumentChecking

            // The parameter provider is created for the owning test so that any parameter values
            // set for the assets or the step replace the stored values here, as they would at run
            // time.
            var parameterProvider = suite.CreateParameterProvider(this.OwningTest);
            
            // The cast means an asset that exists but is not a ConnectionAsset gets the same "not
            // contained" exception as a missing one.
            var connectionAsset = this.GetAsset(this.ConnectionAssetUniqueId) as ConnectionAsset;
            if (connectionAsset == null)
                throw new InvalidOperationException(
                    string.Format(
                        CultureInfo.InvariantCulture,
                        "Cannot create store grid from query action for connection asset not contained in the test suite  - '{0}'.",
                        this.ConnectionAssetUniqueId));

            // The query must be a StringAsset because its Value is read as the query text; any
            // other asset type falls into the exception below.
            var queryAsset = this.GetAsset(this.QueryAssetUniqueId) as StringAsset;

            if (queryAsset == null)
                throw new InvalidOperationException(
                    string.Format(
                        CultureInfo.InvariantCulture,
                        "Cannot create store grid from query action for query asset not contained in the test suite  - '{0}'.",
                        this.QueryAssetUniqueId));
            

            // Each value is looked up by the owning asset's id together with a property selector,
            // so the connection and query values are resolved against their own assets while
            // Timeout is resolved against this step.
            var providerInvariantName = parameterProvider.GetTypedParameter<string>(connectionAsset.UniqueId, () => connectionAsset.ProviderInvariantName);
            var connectionString = parameterProvider.GetTypedParameter<string>(connectionAsset.UniqueId, () => connectionAsset.ConnectionString);
            var query = parameterProvider.GetTypedParameter<string>(queryAsset.UniqueId, () => queryAsset.Value);
            var timeout = parameterProvider.GetTypedParameter(this.UniqueId, () => this.Timeout);

            // Unlike CreateStatements, this runs against the data source immediately, so calling
            // it needs a reachable connection and can take up to the resolved timeout.
            return GridCollectionLoader.LoadColumns(providerInvariantName, connectionString, query, timeout);
        }

        #endregion // IGridColumnProvider implementation
    }
}
