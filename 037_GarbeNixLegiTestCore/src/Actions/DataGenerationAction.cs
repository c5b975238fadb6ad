/*
 * Builds a test step that, during test suite generation, emits CodeDom statements. Those
 * statements load a connection asset and a data generation solution asset into local variables,
 * copy the connection's connection string onto the solution, and run a GenerateDataEngine over
 * that solution. The two asset ids are stored in the option group built by CreateOptions and are
 * read back through the two Guid properties, so the picker options and the statement generator use
 * the same values. ValidateParameters checks those ids against the available assets,
 * CreateStatements resolves them through the container passed in, and GetUsedAssetUniqueIds
 * reports both.
 */
#region Imports

using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.DataGeneration;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;

#endregion

namespace GarbeNix.LegiTest.Core.Actions
{
    /// <summary>
    /// Represents a test action that can be used to generate data into a table
    /// </summary>
    public class DataGenerationAction : TestStepAction
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="DataGenerationAction"/> class.
        /// </summary>
        public DataGenerationAction() : base(UniqueActionTypeId, CreateOptions())
        {
            // Name, category and icon are set here, after the base constructor has already
            // received the type id and the option group from CreateOptions.
            Name = Strings.DataGenerationAction_DefaultName_Data_Generation;

            TestCategory = DataManagementTestCategory.Instance;

            IconGeometry =
                "M4.9629998,5.2040001 C4.8119998,5.2040001 4.7019999,5.2809998 4.6359999,5.4340001 4.5679998,5.587 4.5339999,5.8709999 4.5339999,6.2859999 4.5339999,6.7050001 4.572,6.9920002 4.645,7.146 4.7199998,7.2989999 4.8269999,7.3760001 4.9679999,7.3760001 5.0599999,7.3760001 5.1409998,7.3430001 5.2089999,7.2789999 5.277,7.213 5.3269999,7.1099998 5.359,6.969 5.392,6.8280002 5.408,6.6089999 5.408,6.311 5.408,5.8740002 5.3709998,5.5800001 5.296,5.43 5.2229998,5.2789999 5.112,5.2040001 4.9629998,5.2040001 z M4.994,4.5959998 C5.2159998,4.5959998 5.398,4.6219999 5.54,4.6770002 5.6819999,4.732 5.7989998,4.8030001 5.8889999,4.89 5.9790001,4.9779998 6.0489998,5.0699998 6.1009998,5.1669999 6.1529999,5.2630001 6.1939998,5.3760001 6.2249999,5.5050002 6.2869997,5.7500001 6.3169999,6.0070001 6.3169999,6.2729999 6.3169999,6.87 6.217,7.3080002 6.0139999,7.5840002 5.8119998,7.8610002 5.464,8.0000001 4.9699998,8.0000001 4.6929998,8.0000001 4.4689999,7.9550001 4.299,7.8690001 4.128,7.7789999 3.987,7.6500002 3.878,7.4790002 3.799,7.357 3.7369999,7.192 3.6929998,6.9810001 3.6489999,6.771 3.6269999,6.5390002 3.627,6.2840001 3.6269999,5.6590001 3.7399999,5.2199999 3.9649999,4.9699999 4.1899998,4.7209998 4.5339999,4.5959998 4.994,4.5959998 z M0.27100003,1.6769999 L0.27100003,3.6820001 1.2319999,3.3909999 1.2319999,3.7629999 C1.1359999,3.7040001 1.0439999,3.6439999 0.96199983,3.5819999 L0.96199983,11.488 C0.96199989,12.119 2.5109999,13.038 4.938,13.038 7.4460001,13.038 8.9809999,12.034 8.9809999,11.488 L8.9809999,3.9899999 C9.013,3.9510001 9.053,3.9109999 9.0809999,3.873 9.4790001,3.328 9.6719999,2.6120001 9.6729999,1.6820001 9.8429995,1.926 9.9440002,2.186 9.9440002,2.462 L9.9440002,11.488 C9.9440002,12.872 7.691,14 4.938,14 2.1229999,14 -1.1920929E-07,12.889 0,11.488 L0,2.462 C-1.1920929E-07,2.183 0.10199988,1.9220001 0.27100003,1.6769999 z M6.8189998,0.60799999 C6.6679997,0.60799999 6.559,0.68500002 6.4909997,0.83800001 6.4239998,0.992 6.3899999,1.276 6.3899999,1.691 6.3899999,2.11 6.427,2.396 6.5009999,2.5489999 6.5759997,2.703 6.6819997,2.7800001 6.8239999,2.7800001 6.9159999,2.7800001 6.9969997,2.748 7.0650001,2.6820001 7.1329999,2.617 7.184,2.5140001 7.2149997,2.373 7.2469997,2.2329999 7.2639999,2.013 7.2639999,1.715 7.2639999,1.278 7.2269998,0.98399998 7.152,0.834 7.079,0.68400003 6.9679999,0.60799999 6.8189998,0.60799999 z M2.9009999,0.028000057 L3.6569999,0.028000057 3.6569999,3.377 2.7329998,3.377 2.7329998,1.1820001 C2.5829999,1.296 2.4369999,1.388 2.2969999,1.4580001 2.1569999,1.5290001 1.9809999,1.596 1.7709999,1.6600001 L1.7709999,0.90999998 C2.0809999,0.81000002 2.3249999,0.69000001 2.4949999,0.54899998 2.6689999,0.40800001 2.8029999,0.23500001 2.9009999,0.028000057 z M6.8499999,0 C7.073,9.3132257E-09 7.2539997,0.02600001 7.3969998,0.081999959 7.5380001,0.13600001 7.6549997,0.20800002 7.744,0.29499988 7.8329997,0.38200001 7.9049997,0.47500001 7.9559999,0.57099999 8.0079999,0.668 8.0489998,0.77999998 8.0809999,0.90899987 8.1419997,1.155 8.1729999,1.411 8.1729999,1.6769999 8.1729999,2.2740001 8.072,2.712 7.869,2.989 7.6669998,3.2659999 7.3199997,3.4039999 6.8259997,3.4039999 6.5489998,3.4039999 6.3259997,3.36 6.1549997,3.272 5.9839997,3.183 5.8429999,3.054 5.734,2.884 5.655,2.762 5.5939999,2.5960001 5.549,2.3860001 5.5049999,2.1750001 5.4829998,1.943 5.4829998,1.689 5.4829998,1.063 5.5949998,0.62500001 5.8210001,0.37399994 6.0469999,0.12500001 6.3889999,9.3132257E-09 6.8499999,0 z";
        }
        #endregion

        #region Constants

        /// <summary>
        /// Represents the unique identifier of this action type.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("07BBCAA6-551B-486F-8862-D7A758D32E76");

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the unique id of the data generation solution.
        /// </summary>
        /// <value>
        /// The unique id of the data generation solution asset.
        /// </value>
        public Guid DataGenerationSolutionAssetUniqueId
        {
            // The indexer key is the same text CreateOptions gives the solution asset picker, and
            // this string is the only link between the two, so renaming one side means renaming
            // the other.
            get { return CreationParameters.ComposedOptions<Guid>()["DataGenerationSolutionAssetUniqueId"]; }
            set { CreationParameters.ComposedOptions<Guid>()["DataGenerationSolutionAssetUniqueId"] = value; }
        }

        /// <summary>
        /// Gets or sets the unique id of the connection to run the solution against.
        /// </summary>
        /// <value>
        /// The unique id of the connection asset.
        /// </value>
        public Guid ConnectionAssetUniqueId
        {
            // As with the solution id, this key must stay identical to the name of the connection
            // picker option in CreateOptions.
            get { return CreationParameters.ComposedOptions<Guid>()["ConnectionAssetUniqueId"]; }
            set { CreationParameters.ComposedOptions<Guid>()["ConnectionAssetUniqueId"] = value; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Returns the statements necessary to execute this action within the given test context.
        /// </summary>
        /// <param name="container">The container that contains this action.</param>
        /// <param name="context">A context within which statements are generated. </param>
        /// <returns>
        /// The statements necessary to execute the action.
        /// </returns>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // This method is an iterator, so these argument checks and the asset lookups below run
            // only when the caller starts enumerating the returned sequence, not when the method
            // is called.
            if (container == null) { throw new ArgumentNullException("container"); }
            if (context == null) { throw new ArgumentNullException("context"); }

            // Unlike ValidateParameters, which looks assets up through this.GetAsset, generation
            // resolves them through the container argument. An id that the container cannot
            // resolve, including an unset Guid.Empty, stops generation with an
            // InvalidOperationException whose message contains the id.
            var connectionAsset = container.GetAsset(ConnectionAssetUniqueId);
            if (connectionAsset == null)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture,
                    Strings.DataGenerationAction_CreateStatements_Cannot_create_data_generation_action_for_connection_asset_not_contained_in_the_test_suite______0___,
                    ConnectionAssetUniqueId));
            }

            var dataGenerationSolutionAsset = container.GetAsset(DataGenerationSolutionAssetUniqueId);
            if (dataGenerationSolutionAsset == null)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture,
                    Strings.DataGenerationAction_CreateStatements_Cannot_create_data_generation_action_for_data_generation_solution_asset_not_contained_in_the_test_suite______0___,
                    DataGenerationSolutionAssetUniqueId));
            }

            // The statements emitted further down refer to variables named "connection" and
            // "solution", the same strings passed to ReadToVariable here. These names must stay in
            // step, and these statements must be yielded before any statement that uses them.
            foreach (var statement in connectionAsset.ReadToVariable("connection"))
            {
                yield return statement;
            }

            foreach (var statement in dataGenerationSolutionAsset.ReadToVariable("solution"))
            {
                yield return statement;
            }

            // ensure that the solution uses the connection string of the selected connection
            yield return new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("solution"), "ConnectionString"),
                new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("connection"), "ConnectionString"));

            // The connection string assignment above is yielded before this construction. As a
            // result, the solution already carries the selected connection when the engine is
            // created and when GenerateData later runs. The engine is constructed with the
            // solution variable as its only argument.
            var engineType = typeof(GenerateDataEngine);
            var engineInstance = new CodeObjectCreateExpression(engineType, new CodeVariableReferenceExpression("solution"));
            yield return new CodeVariableDeclarationStatement(engineType, "engine", engineInstance);

            // In the generated code this amounts to engine.GenerateData(); wrapping it in an
            // expression statement discards any return value.
            var dataGenerationMethod = new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("engine"), "GenerateData");
            yield return new CodeExpressionStatement(dataGenerationMethod);
        }

        /// <summary>
        /// Returns the ids of all assets used by this action.
        /// </summary>
        /// <returns>All asset ids used by this test action.</returns>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            // The connection id is reported first, then the solution id. Both ids are yielded even
            // when unset, so Guid.Empty can appear in the sequence.
            yield return ConnectionAssetUniqueId;
            yield return DataGenerationSolutionAssetUniqueId;
        }

        #endregion

        #region GeneratedTestResources

        /// <summary>
        /// Extended Properties that target test results can supply.
        /// </summary>
        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                // This action supplies no test resources, so callers always receive an empty
                // sequence.
                yield break;
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Creates the options for the instance.
        /// </summary>
        /// <returns>The options for the instance.</returns>
        private static IOptionGroup CreateOptions()
        {
            // The group key is "DataGeneration". The two pickers added below are named exactly as
            // the property indexer keys, and each picker gets its own asset group:
            // DataGenerationSolutions for the solution and Connections for the connection.
            var options = new OptionGroup("DataGeneration", Strings.DataGenerationAction_CreateOptions_Data_Generation, Strings.DataGenerationAction_CreateOptions_Run_a_data_generation_solution_to_generate_data_for_tables_in_a_database);

            options.Add(new TestAssetPickerOption("DataGenerationSolutionAssetUniqueId", Strings.DataGenerationAction_CreateOptions_Data_generation_solution_asset, 
                Strings.DataGenerationAction_CreateOptions_The_asset_containing_the_data_generation_solution_to_run, 
                CoreAssetGroups.DataGenerationSolutions));

            options.Add(new TestAssetPickerOption("ConnectionAssetUniqueId", Strings.DataGenerationAction_CreateOptions_Connection_asset,
                Strings.DataGenerationAction_CreateOptions_The_connection_against_which_to_run_the_data_generation_solution,
                CoreAssetGroups.Connections));

            return options;
        }

        #endregion

        /// <summary>
        /// Validates the parameters.
        /// </summary>
        /// <param name="parameterProvider">The parameter provider.</param>
        /// <returns>The validation result</returns>
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            // Errors are collected into one list. The solution check and the connection check are
            // independent, and each adds at most one message, so a single validation reports zero,
            // one or two errors.
            return ValidationResultFactory.Create(errors =>
            {
                // Guid.Empty stands for "nothing selected" and gets its own message. The asset
                // lookup is attempted only for a non-empty id.
                if (DataGenerationSolutionAssetUniqueId == Guid.Empty)
                {
                    errors.Add(Strings.DataGenerationAction_ValidateParameters_No_data_generation_solution_asset_selected);
                }
                else if (this.GetAsset(DataGenerationSolutionAssetUniqueId) == null)
                {
                    errors.Add(Strings.DataGenerationAction_ValidateParameters_Data_generation_solution_asset_selected_could_not_be_found);
                }

                if (ConnectionAssetUniqueId == Guid.Empty)
                {
                    errors.Add(Strings.DataGenerationAction_ValidateParameters_No_connection_asset_selected);
                }
                else
                {
                    // Because of the "as" cast, an asset that exists but is not a ConnectionAsset
                    // is reported with the same "could not be found" message as a missing one.
                    var asset = this.GetAsset(ConnectionAssetUniqueId) as ConnectionAsset;
                    if (asset == null)
                    {
                        errors.Add(Strings.DataGenerationAction_ValidateParameters_Connection_asset_selected_could_not_be_found);
                    }
                    else
                    {
                        // The provider name is compared ignoring case. For example,
                        // "system.data.sqlclient" passes, while "System.Data.OleDb" adds the
                        // SqlClient-only error. CreateStatements itself does not repeat this
                        // check.
                        if (!string.Equals(asset.ProviderInvariantName, "System.Data.SqlClient", StringComparison.OrdinalIgnoreCase))
                        {
                            errors.Add(Strings.DataGenerationAction_ValidateParameters_Only_SqlClient_Data_Provider_connections_may_be_used_for_data_generation);
                        }
                    }
                }
            });
        }
    }
}
