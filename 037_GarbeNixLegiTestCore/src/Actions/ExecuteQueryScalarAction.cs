/*
 * Configures and generates a test step that runs a query asset against a connection asset and
 * keeps the single value it returns as a test resource. Every setting lives in the
 * CreationParameters option dictionaries under string keys that match the options built in
 * CreateOptionGroup. ValidateParameters checks those settings at design time. CreateStatements
 * then emits CodeDom statements in a fixed order: load both assets into variables, call
 * GridCollectionLoader.ExecuteScalar, assert the result's type and store it. GetUsedAssetUniqueIds
 * and GeneratedTestResources report the assets the step depends on and the resource it produces.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using System.Globalization;
using System.Linq;
using System.Linq.Expressions;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.DataComparison.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    /// <summary>
    /// Executes a query against a database
    /// </summary>
    /// <remarks>
    /// <para>
    /// This action will execute a query against a database and retrieve the first column of the first row as the result
    /// <br />
    /// The result will be available as a parameter in the test resources
    /// </para>
    /// </remarks>
    public class ExecuteQueryScalarAction : TestStepAction
    {   
        /// <summary>
        /// Serves both as the step's display name, set in the constructor, and as the title of the
        /// option group.
        /// </summary>
        internal const string ActionName = "Execute Query (Scalar)";
        /// <summary>
        /// Fixed identifier for this action type, passed to the base constructor; changing it would
        /// make the step a different action type.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("0111AF06-FFE7-40B8-894E-8FA5D567DDDC");

        /// <summary>
        /// Gets or sets the connection to execute the query against
        /// </summary>
        public Guid ConnectionAssetUniqueId
        {
            // There is no backing field: the value is read and written through the option
            // dictionary, and the key must match the TestAssetPickerOption key declared in
            // CreateOptionGroup.
            get { return CreationParameters.ComposedOptions<Guid>()["ConnectionAssetUniqueId"]; }
            set { CreationParameters.ComposedOptions<Guid>()["ConnectionAssetUniqueId"] = value; }
        }

        /// <summary>
        /// Gets or sets the query asset to execute against the selected connection
        /// </summary>
        public Guid QueryAssetUniqueId
        {
            // The key "QueryAssetUniqueId" must match its TestAssetPickerOption in
            // CreateOptionGroup, or reads and writes miss the configured option.
            get { return CreationParameters.ComposedOptions<Guid>()["QueryAssetUniqueId"]; }
            set { CreationParameters.ComposedOptions<Guid>()["QueryAssetUniqueId"] = value; }
        }

        /// <summary>
        /// Gets or sets the resource key for the scalar value in the test resources
        /// </summary>
        public string TargetResourceKey
        {
            // The key matches the GeneratedResourceKeyOption, so the text entered there becomes
            // the key used by Store and by GeneratedTestResources.
            get { return CreationParameters.StringOptions["TargetResourceKey"]; }
            set { CreationParameters.StringOptions["TargetResourceKey"] = value; }
        }

        /// <summary>
        /// Gets or sets the timeout to execute the query with
        /// </summary>
        public int Timeout
        {
            // Backed by an Int32Option declared with the values 30, 0 and Int32.MaxValue.
            get { return CreationParameters.Int32Options["Timeout"]; }
            set { CreationParameters.Int32Options["Timeout"] = value; }
        }

        /// <summary>
        /// Gets or sets the type of the expected output
        /// </summary>
        public Type ExpectedType
        {
            // The drop-down holds ExecuteQueryScalarActionType wrappers, so the getter unwraps the
            // Type and the setter wraps the given Type in a new instance.
            get { return CreationParameters.DropDownListOptions<ExecuteQueryScalarActionType>()["ExpectedType"].Type; }
            set { CreationParameters.DropDownListOptions<ExecuteQueryScalarActionType>()["ExpectedType"] = new ExecuteQueryScalarActionType(value); }
        }
        /// <summary>
        /// Each instance gets its own option group from CreateOptionGroup, together with the fixed
        /// type id.
        /// </summary>
        public ExecuteQueryScalarAction() : base(UniqueActionTypeId, CreateOptionGroup())
        {
            Name = ActionName;
            TestCategory = DataManagementTestCategory.Instance;
            IconGeometry = @"M7.8940001,11.336 L7.8940001,12.73 11.832,13.219 11.832,11.549 z M7.2030001,10.606 L12.523,10.815 12.523,14 7.2030001,13.341 z M6.1859999,1.8569999 C8.5920001,1.857 10.514,2.7939999 10.514,3.987 L10.514,9.4759998 9.2559996,9.427 9.2600003,5.25 C8.5290003,5.6630001 7.441,5.927 6.1859999,5.927 4.9910002,5.927 3.9159999,5.6339998 3.1730001,5.2290001 L3.172,7.8829999 3.172,11.779 C3.2520001,12.032 4.191,12.641 5.9470001,12.695 L5.9470001,13.953 C3.6340001,13.89 1.915,12.962 1.915,11.792 L1.915,5.2750001 4.4840003,2.7030001 3.951,2.1719999 C4.6009999,1.975 5.3610001,1.857 6.1859999,1.8569999 z M0,0 L2.7060001,2.7049999 0,5.4130001 z";
        }

        /// <summary>
        /// Builds the five options whose keys back the properties above; renaming a key here
        /// requires the same change in the matching property.
        /// </summary>
        private static IOptionGroup CreateOptionGroup()
        {
            // The twelve types offered for ExpectedType; the drop-down defaults to int.
            var expectedTypes = new[]
                                    {
                                        new ExecuteQueryScalarActionType(typeof (bool)), new ExecuteQueryScalarActionType(typeof (byte[])), new ExecuteQueryScalarActionType(typeof (byte)),
                                        new ExecuteQueryScalarActionType(typeof (short)), new ExecuteQueryScalarActionType(typeof (int)), new ExecuteQueryScalarActionType(typeof (long)),
                                        new ExecuteQueryScalarActionType(typeof (DateTime)), new ExecuteQueryScalarActionType(typeof (Guid)),
                                        new ExecuteQueryScalarActionType(typeof (float)), new ExecuteQueryScalarActionType(typeof (double)), new ExecuteQueryScalarActionType(typeof (decimal)),
                                        new ExecuteQueryScalarActionType(typeof (string))
                                    };
            // The group key "ExecuteSqlAction" differs from ActionName, which is used only as the
            // group's title.
            return new OptionGroup("ExecuteSqlAction", ActionName, "Configure the parameters to load a single value from a data source into the test resources")
                       {
                           new TestAssetPickerOption("QueryAssetUniqueId", "Query asset", "The asset containing the query to run against the specified connection", new[]{CoreAssetGroups.Queries}),
                           new TestAssetPickerOption("ConnectionAssetUniqueId", "Connection asset", "The connection against which to run the query", new[]{CoreAssetGroups.Connections}),
                           new GeneratedResourceKeyOption("TargetResourceKey", "Resource key", "The key to give to the scalar value placed in the test resources", false),
                           new Int32Option("Timeout", "Timeout", "The timeout to use with the query", 30, 0, Int32.MaxValue),
                           new DropDownListOption<ExecuteQueryScalarActionType>("ExpectedType", "Expected type", "The type expected from the scalar query", new ExecuteQueryScalarActionType(typeof(int)), expectedTypes)
                       };
        }

        /// <summary>
        /// Only Timeout is reported as parameterizable, which matches CreateStatements reading it
        /// through GetParameterExpression while the other settings are used as fixed values.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // The lambda resolves the property's name, so the reported name changes along with
                // the property if it is renamed.
                yield return PropertyHelper.GetPropertyName(() => Timeout);
            }
        }

        /// <summary>
        /// Collects every problem in one pass instead of stopping at the first. For example, two
        /// empty asset ids and a blank key yield three errors. An asset lookup runs only for a
        /// non-empty id, so an empty id gives only the "No ... selected" message.
        /// </summary>
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(errors =>
                                                      {
                                                          if (QueryAssetUniqueId == Guid.Empty)
                                                          {
                                                              errors.Add("No query asset selected");
                                                          }
                                                          else
                                                          {
                                                              if (this.GetAsset(QueryAssetUniqueId) == null)
                                                              {
                                                                  errors.Add("Query asset selected could not be found");
                                                              }
                                                          }
                                                          if (ConnectionAssetUniqueId == Guid.Empty)
                                                          {
                                                              errors.Add("No connection asset selected");
                                                          }
                                                          else
                                                          {
                                                              if (this.GetAsset(ConnectionAssetUniqueId) == null)
                                                              {
                                                                  errors.Add("Connection asset selected could not be found");
                                                              }
                                                          }
                                                          // A key of only whitespace counts as missing;
                                                          // Timeout and ExpectedType are not checked here.
                                                          if (String.IsNullOrWhiteSpace(TargetResourceKey))
                                                          {
                                                              errors.Add("No target resource key selected");
                                                          }
                                                      });
        }

        /// <summary>
        /// Because this is an iterator, the null checks and asset lookups run only when the result
        /// is first enumerated, not when the method is called.
        /// </summary>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            if (container == null) throw new ArgumentNullException("container");
            if (context == null) throw new ArgumentNullException("context");

            // Assets are resolved through the container here, and an unknown id throws instead of
            // adding a validation error.
            var connection = container.GetAsset(ConnectionAssetUniqueId);
            if (connection == null)
            {
                throw new InvalidOperationException(String.Format(CultureInfo.InvariantCulture,
                                                                  "Cannot create execute query action for connection asset not contained in the test suite  - '{0}'.",
                                                                  ConnectionAssetUniqueId));
            }
            var query = container.GetAsset(QueryAssetUniqueId);
            if (query == null)
            {
                throw new InvalidOperationException(String.Format(CultureInfo.InvariantCulture,
                                                                  "Cannot create store scalar from query action for query asset not contained in the test suite  - '{0}'.",
                                                                  QueryAssetUniqueId));
            }
            // The connection and query variables must be emitted first, because the statements
            // built below refer to them only by the names "connection" and "query".
            foreach (var statement in connection.ReadToVariable("connection"))
            {
                yield return statement;
            }
            foreach (var statement in query.ReadToVariable("query"))
            {
                yield return statement;
            }
            var execution = new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof (GridCollectionLoader)), "ExecuteScalar");
            // ProviderInvariantName and ConnectionString are read from the generated connection
            // variable when the test runs, not from the asset now.
            var providerName = new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("connection"), "ProviderInvariantName");
            var connectionString = new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("connection"), "ConnectionString");
            // Timeout goes through GetParameterExpression because it is listed in
            // ParameterizablePropertyNames.
            var method = new CodeMethodInvokeExpression(execution, providerName, connectionString, new CodeVariableReferenceExpression("query"), this.GetParameterExpression(() => Timeout));
            // The result is declared as object so that any of the offered types can be held before
            // the type assertion runs.
            yield return new CodeVariableDeclarationStatement(typeof(Object), "scalarResult", method);

            // The message is formatted now with CurrentCulture, so the expected type's name is
            // fixed into the generated code.
            var checkMessage = String.Format(CultureInfo.CurrentCulture, Strings.ExecuteQueryScalarAction_CreateStatements_The_scalar_result_was_expected_to_be_of_type___0__, ExpectedType);
            var variable = new CodeVariableReferenceExpression("scalarResult");
            // The type assertion comes from the generation target's AssertEmitter and sits between
            // the declaration and the store, so the later Store statement comes after the check.
            foreach (var statement in container.GenerationTarget.AssertEmitter.IsOfType(UniqueId, Name, Strings.ExecuteQueryScalarAction_CreateStatements_Expected_Type, ExpectedType, variable, checkMessage))
            {
                yield return statement;
            }
            // Stores the checked value under TargetResourceKey, the same key
            // GeneratedTestResources reports.
            yield return context.TestResources.Store(TargetResourceKey, variable);
        }

        /// <summary>
        /// Both ids are returned without filtering, even when one of them is Guid.Empty.
        /// </summary>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield return ConnectionAssetUniqueId;
            yield return QueryAssetUniqueId;
        }

        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            // The resource is reported with ExpectedType's full name; with the default int this is
            // "System.Int32".
            get { yield return new TestResource(this, TargetResourceKey, ExpectedType.FullName, "Scalar Value"); }
        }
    }
}
