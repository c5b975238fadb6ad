/*
 * Generates the CodeDom statements for a test check that a grid resource satisfies the rules in a
 * validation manifest asset. The generated code runs a GridValidator over the grid. It then
 * asserts that zero rows failed. It also loops over the aggregation results and asserts that none
 * is NotEqual. Every setting lives in an option group built for the base constructor and is read
 * back through key-indexed properties over CreationParameters. ValidateParameters reports missing
 * or inconsistent settings as error strings, and CreateStatements throws if the manifest asset
 * cannot be found in the container.
 */
#region

using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;

#endregion

namespace GarbeNix.LegiTest.Core.Assertions
{
    /// <summary>
    ///     A grid validation assertion.
    ///     Asserts that a grid conforms to the validation rules outlined in a validation manifest.
    /// </summary>
    public class GridValidationAssertion : TestAssertion
    {
        /// <summary>
        /// Type id passed to the base constructor alongside the option group, so every instance of
        /// this assertion shares the same id.
        /// </summary>
        private static readonly Guid UniqueAssertionTypeId = new Guid("2e8257f1-47d3-4c0a-bca0-066c4022a773");

        /// <summary>
        /// The same localized string is used both as the assertion's display Name and as the option
        /// group's display name.
        /// </summary>
        private static readonly string GridValidationAssertionNameKey = Properties.Strings.GridValidationAssertion_GridValidationAssertionName_Grid_Validation_Assertion;

        /// <summary>
        /// The option keys below are used when the options are created and again by the property
        /// accessors. A mismatch would make a property read or write a different entry than the one
        /// the option defines.
        /// </summary>
        private static readonly string FailureRowLimitKey = "FailureRowLimit";

        private static readonly string ValidationManifestUniqueIdKey = "ValidationManifestUniqueId";

        private static readonly string GridResourceKeyKey = "GridResourceKey";

        /// <summary>
        ///     Initializes a new instance of the <see cref="GridValidationAssertion" /> class.
        /// </summary>
        public GridValidationAssertion() : base(UniqueAssertionTypeId, GridValidationAssertionCreateParameters())
        {
            // The IconGeometry assignment below supplies the assertion's icon as a vector path
            // string.
            Name = GridValidationAssertionNameKey;
            TestCategory = DataManagementTestCategory.Instance;
            IconGeometry = "M72.863999,81.420998 L72.863999,107.999 58.530999,106.221 C59.846001,103.65 61.458001,100.587 63.284001,97.288002 L63.394001,97.302002 63.394001,97.088997 C66.160004,92.101997 69.406998,86.589996 72.863999,81.420998 z M78.050568,37.945381 C79.050515,37.927574 79.960717,38.072186 80.720002,38.384998 84.192002,39.817001 90.257004,43.098 84.945,51.029999 82.654999,54.448002 72.511002,63.976002 64.597001,75.792999 54.144001,91.407997 45.689999,109.655 45.689999,109.655 45.689999,109.655 37.146,101.863 29.404,97.070999 21.662001,92.278999 20.045001,85.361 22.508,81.07 25.359,76.103996 32.793999,78.996002 36.577,83.093002 40.358002,87.190002 44.998002,98.052002 44.998002,98.052002 44.998002,98.052002 48.729001,82.097 54.449002,68.278999 58.949002,57.389999 62.756001,49.134998 66.690003,44.088001 69.763436,40.144253 74.479332,38.008972 78.050568,37.945381 z M72.862999,0 L72.862999,28.653 C69.519997,29.523001 66.247002,31.167 63.394001,33.386002 L63.394001,10.392001 9.4650006,15.364 9.4650006,34.807999 63.155999,33.57 C61.543999,34.853001 60.068001,36.316002 58.803002,37.939999 57.369999,39.777 55.986,41.898998 54.616002,44.290001 L9.4650006,44.624001 9.4650006,61.782001 45.736,63.186001 C45.561001,63.606998 45.386002,64.025002 45.209,64.455002 44.001,67.373001 42.893002,70.358002 41.873002,73.281998 L40.446,73.205002 C36.926999,70.584 32.270001,68.447998 27.226,68.447998 23.414,68.447998 19.98,69.691002 17.284001,71.953003 L9.4650006,71.529999 9.4650006,90.627998 12.339999,90.983002 C13.385001,94.552002 15.432001,98.105003 18.636,101.272 L0,98.959999 0,6.7379994 z";
        }

        /// <summary>
        /// Adds four options with their defaults and ranges. The grid resource has no default. The
        /// manifest picker draws from the ValidationManifests asset group. FailureRowLimit defaults
        /// to 50 within 1..int.MaxValue. TestOutputMessageRowLimit defaults to 10 within 0..50.
        /// </summary>
        private static IOptionGroup GridValidationAssertionCreateParameters()
        {
            var group = new OptionGroup("GridValidationAssertion", GridValidationAssertionNameKey, Properties.Strings.GridValidationAssertion_CreateParameters_Asserts_that_the_contents_of_a_grid_meet_a_set_of_requirements);
            // The resource option is filtered by the IGrid full type name. ValidateParameters
            // compares against the same string when checking the chosen resource.
            group.Add(new TestResourceOption(GridResourceKeyKey, Properties.Strings.GridValidationAssertion_CreateParameters_Grid, Properties.Strings.GridValidationAssertion_CreateParameters_The_grid_resource_to_be_validated, typeof (GarbeNix.Common.Sql.RowStoreGrid.IGrid).FullName));
            group.Add(new TestAssetPickerOption(ValidationManifestUniqueIdKey, Properties.Strings.GridValidationAssertion_CreateParameters_Grid_Validation_Manifest, Properties.Strings.GridValidationAssertion_CreateParameters_Defines_the_grid_validation_rules, Assets.CoreAssetGroups.ValidationManifests));
            group.Add(new Int32Option(FailureRowLimitKey, Properties.Strings.GridValidationAssertion_CreateParameters_Failure_Row_Limit, Properties.Strings.GridValidationAssertion_CreateParameters_Limits_the_number_of_failure_rows_sent_to_LegiTest_Server_when_server_integration_is_enabled_, 50, minValue: 1, maxValue: int.MaxValue));
            // This option's key is a literal rather than a field, and the
            // TestOutputMessageRowLimit property uses the same literal, so both must change
            // together.
            group.Add(new Int32Option("TestOutputMessageRowLimit", "Test output message row limit", "The number of rows that failed validation that will be included in the error message", 10, minValue: 0, maxValue: 50));
            return group;
        }

        /// <summary>
        /// FailureRowLimit is the only property listed as parameterizable.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                yield return PropertyHelper.GetPropertyName(() => FailureRowLimit);
            }
        }

        public int TestOutputMessageRowLimit
        {
            get { return CreationParameters.Int32Options["TestOutputMessageRowLimit"]; }
            set { CreationParameters.Int32Options["TestOutputMessageRowLimit"] = value; }
        }

        /// <summary>
        /// As a C# iterator this method runs lazily, so the missing-manifest exception is raised on
        /// the first enumeration, not when the method is called. The generated variable names
        /// validationManifest, grid, failureRowLimit, gridValidator, validationResult and
        /// aggregationRows are referenced by name in later statements, so renaming one means
        /// renaming every reference.
        /// </summary>
        public override IEnumerable<System.CodeDom.CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            var manifest = container.GetAsset(ValidationManifestUniqueId);

            if (manifest == null)
            {
                throw new System.IO.InvalidDataException("No validation manifest provided");
            }

            // The manifest's own statements declare the validationManifest variable that the
            // GridValidator constructor call below refers to.
            foreach (var statement in manifest.ReadToVariable("validationManifest")) yield return statement;

            // Empty snippet statements act as blank lines between the commented sections of the
            // generated code.
            yield return new System.CodeDom.CodeSnippetStatement();

            yield return new System.CodeDom.CodeCommentStatement(Properties.Strings.GridValidationAssertion_CreateStatements_Get_grid_resource);
            yield return context.TestResources.GetAsType(GridResourceKey, typeof (GarbeNix.Common.Sql.RowStoreGrid.IGrid), "grid");
            yield return new System.CodeDom.CodeSnippetStatement();

            yield return new System.CodeDom.CodeCommentStatement(Properties.Strings.GridValidationAssertion_CreateStatements_Perform_grid_validation);
            // Taking the limit from GetParameterExpression rather than a literal lets the
            // generated code use a parameterized value for FailureRowLimit.
            yield return new System.CodeDom.CodeVariableDeclarationStatement(typeof(int), "failureRowLimit", GetParameterExpression(() => FailureRowLimit));
            yield return new System.CodeDom.CodeVariableDeclarationStatement(typeof(DataComparison.Validation.GridValidator), "gridValidator", new System.CodeDom.CodeObjectCreateExpression(new System.CodeDom.CodeTypeReference(typeof(DataComparison.Validation.GridValidator)), new System.CodeDom.CodeVariableReferenceExpression("validationManifest"), new System.CodeDom.CodeVariableReferenceExpression("grid"), new System.CodeDom.CodeVariableReferenceExpression("failureRowLimit")));
            // Validate is invoked once, and every later check reads from this single
            // validationResult.
            yield return new System.CodeDom.CodeVariableDeclarationStatement(typeof(DataComparison.Validation.ValidationResult), "validationResult", new System.CodeDom.CodeMethodInvokeExpression(new System.CodeDom.CodeVariableReferenceExpression("gridValidator"), "Validate"));
            yield return new System.CodeDom.CodeSnippetStatement();

            yield return new System.CodeDom.CodeCommentStatement(Properties.Strings.GridValidationAssertion_CreateStatements_Get_results);
            yield return new System.CodeDom.CodeVariableDeclarationStatement(typeof (GarbeNix.Common.Sql.RowStoreGrid.IGrid), "failureRows", new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeVariableReferenceExpression("validationResult"), "ValidationFailureRows"));
            // aggregationRows is the list that the generated for loop at the end walks through.
            yield return new System.CodeDom.CodeVariableDeclarationStatement(typeof(IList<DataComparison.Aggregation.AggregationResult>), "aggregationRows", new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeVariableReferenceExpression("validationResult"), "AggregationResults"));
            yield return new System.CodeDom.CodeSnippetStatement();

            yield return new System.CodeDom.CodeCommentStatement(Properties.Strings.GridValidationAssertion_CreateStatements_Assert_validation_results);
            // The count check compares the literal 0 with ActualValidationFailureCount. For
            // example, three failing rows would compare 0 with 3 and fail.
            var actualPropRef = new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeVariableReferenceExpression("validationResult"), "ActualValidationFailureCount");
            var expectedPrimitive = new System.CodeDom.CodePrimitiveExpression(0);
            // The message is formatted at run time with the current culture. Its arguments are the
            // expected 0, the actual count, and the text from validationResult.FormatErrorRows
            // given TestOutputMessageRowLimit.
            var format = new System.CodeDom.CodeMethodInvokeExpression(new System.CodeDom.CodeTypeReferenceExpression(typeof (string)), "Format", new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeTypeReferenceExpression(typeof (System.Globalization.CultureInfo)), "CurrentCulture"), new System.CodeDom.CodePrimitiveExpression(Properties.Strings.GridValidationAssertion_CreateStatements_Expected__0__validation_failures__but_was__1_), expectedPrimitive, actualPropRef, new System.CodeDom.CodeMethodInvokeExpression(new System.CodeDom.CodeVariableReferenceExpression("validationResult"), "FormatErrorRows", GetParameterExpression(() => TestOutputMessageRowLimit)));
            var failureHyperlink = new System.CodeDom.CodePrimitiveExpression(null);
            var validationResultVariableRef = new System.CodeDom.CodeVariableReferenceExpression("validationResult");
            // The result push is emitted ahead of the count assertion, so in the generated code it
            // runs before the failure count is compared.
            foreach (var statement in container.GenerationTarget.AssertEmitter.PushAssertResult(UniqueId, Name, Properties.Strings.GridValidationAssertion_CreateStatements_Validation_Failure_Rows, failureHyperlink, validationResultVariableRef)) yield return statement;
            foreach (var statement in container.GenerationTarget.AssertEmitter.Equal(UniqueId, Name, Properties.Strings.GridValidationAssertion_CreateStatements_Validation_Failure_Row_Count, expectedPrimitive, actualPropRef, format)) yield return statement;

            // Builds for (int i = 0; i < aggregationRows.Count; i = i + 1), because CodeDom has no
            // increment operator. With an empty list the body never runs and no aggregation
            // assertion executes.
            var iterator = new System.CodeDom.CodeIterationStatement(new System.CodeDom.CodeVariableDeclarationStatement(typeof(int), "i", new System.CodeDom.CodePrimitiveExpression(0)), new System.CodeDom.CodeBinaryOperatorExpression(new System.CodeDom.CodeVariableReferenceExpression("i"), System.CodeDom.CodeBinaryOperatorType.LessThan, new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeVariableReferenceExpression("aggregationRows"), "Count")), new System.CodeDom.CodeAssignStatement(new System.CodeDom.CodeVariableReferenceExpression("i"), new System.CodeDom.CodeBinaryOperatorExpression(new System.CodeDom.CodeVariableReferenceExpression("i"), System.CodeDom.CodeBinaryOperatorType.Add, new System.CodeDom.CodePrimitiveExpression(1))));
            iterator.Statements.Add(new System.CodeDom.CodeVariableDeclarationStatement(typeof(DataComparison.Aggregation.AggregationResult), "row", new System.CodeDom.CodeArrayIndexerExpression(new System.CodeDom.CodeVariableReferenceExpression("aggregationRows"), new System.CodeDom.CodeVariableReferenceExpression("i"))));

            var columnIndex = new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeVariableReferenceExpression("row"), "ColumnIndex");
            var aggregationType = new System.CodeDom.CodeMethodInvokeExpression(new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeVariableReferenceExpression("row"), "AggregationType"), "ToString");
            // Equal, WithinTolerance and NotEqual are turned into text at run time only to fill
            // the message. expNotEqual is the enum value itself, used as the comparison target.
            var equal = new System.CodeDom.CodeMethodInvokeExpression(new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeTypeReferenceExpression(typeof(DataComparison.Comparison.ValueComparisonResult)), "Equal"), "ToString");
            var withinTol = new System.CodeDom.CodeMethodInvokeExpression(new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeTypeReferenceExpression(typeof(DataComparison.Comparison.ValueComparisonResult)), "WithinTolerance"), "ToString");
            var notEqual = new System.CodeDom.CodeMethodInvokeExpression(new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeTypeReferenceExpression(typeof(DataComparison.Comparison.ValueComparisonResult)), "NotEqual"), "ToString");
            var expNotEqual = new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeTypeReferenceExpression(typeof(DataComparison.Comparison.ValueComparisonResult)), "NotEqual");
            var actual = new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeVariableReferenceExpression("row"), "Result");
            // For a row with ColumnIndex 2 whose Result is NotEqual, the message combines the
            // row's aggregation type name, column 2, the Equal and WithinTolerance names as the
            // accepted outcomes, and NotEqual.
            var msg = new System.CodeDom.CodeMethodInvokeExpression(new System.CodeDom.CodeTypeReferenceExpression(typeof (string)), "Format", new System.CodeDom.CodePropertyReferenceExpression(new System.CodeDom.CodeTypeReferenceExpression(typeof (System.Globalization.CultureInfo)), "CurrentCulture"), new System.CodeDom.CodePrimitiveExpression(Properties.Strings.GridValidationAssertion_CreateStatements_Expected__0__aggregation_on_column_with_index__1__to_be__2__or__3___but_was__4__), aggregationType, columnIndex, equal, withinTol, notEqual);

            // The NotEqual assertion statements are added to the loop body instead of being
            // yielded. This way the generated code checks every aggregation row, and a row fails
            // when its Result equals NotEqual.
            foreach (var statement in container.GenerationTarget.AssertEmitter.NotEqual(UniqueId, Name, Properties.Strings.GridValidationAssertion_CreateStatements_Aggregation_Equal_Or_Within_Tolerance, expNotEqual, actual, msg)) iterator.Statements.Add(statement);

            yield return new System.CodeDom.CodeSnippetStatement();
            yield return new System.CodeDom.CodeCommentStatement(Properties.Strings.GridValidationAssertion_CreateStatements_Assert_aggregation_results);
            // The aggregation loop is emitted last, after the failure-count assertion.
            yield return iterator;
        }

        /// <summary>
        /// Gathers error strings through the factory's callback, checking the manifest, then the
        /// grid resource, then the failure limit. The if/else chains keep each area to at most one
        /// error. For example, a blank grid key with a FailureRowLimit of 0 yields exactly two
        /// errors.
        /// </summary>
        protected override GarbeNix.Common.Wrappers.IValidationResult ValidateParameters(GarbeNix.LegiTest.Contracts.Core.IParameterProvider parameterProvider)
        {
            return GarbeNix.LegiTest.Core.Helper.ValidationResultFactory.Create(errors =>
            {
                // An empty Guid means nothing was picked. Only a non-empty id is looked up as an
                // asset.
                if (this.ValidationManifestUniqueId == Guid.Empty)
                {
                    errors.Add(GarbeNix.LegiTest.Core.Properties.Strings.GridValidationAssertion_ValidateParameters_No_validation_manifest_selected);
                }
                else if (this.GetAsset(ValidationManifestUniqueId) == null)
                {
                    errors.Add(GarbeNix.LegiTest.Core.Properties.Strings.GridValidationAssertion_ValidateParameters_Selected_validation_manifest_not_found_);
                }

                // Resource availability and type are checked only when the assertion belongs to a
                // test. Without an owning test, a non-blank key passes.
                if (string.IsNullOrWhiteSpace(this.GridResourceKey))
                {
                    errors.Add(GarbeNix.LegiTest.Core.Properties.Strings.GridValidationAssertion_ValidateParameters_No_grid_resource_selected);
                }
                else if (this.OwningTest != null)
                {
                    // Materializing once lets the None check and the First lookup share the same
                    // snapshot of available resources.
                    var resources = this.GetAvailableTestResources().ToList();
                    if (GarbeNix.Common.Helper.EnumerableExtensions.None(resources, x => x.ResourceKey == this.GridResourceKey))
                        errors.Add(GarbeNix.LegiTest.Core.Properties.Strings.GridValidationAssertion_ValidateParameters_Grid_resource_not_created_by_any_previous_test_actions);
                    else if (resources.First(x => x.ResourceKey == this.GridResourceKey).TypeName != typeof (GarbeNix.Common.Sql.RowStoreGrid.IGrid).FullName)
                        errors.Add(GarbeNix.LegiTest.Core.Properties.Strings.GridValidationAssertion_ValidateParameters_Grid_resource_not_of_the_correct_type);
                }

                // Repeats the option's minimum of 1, so a value set directly through the property
                // below 1 is still reported.
                if (this.FailureRowLimit < 1)
                {
                    errors.Add(GarbeNix.LegiTest.Core.Properties.Strings.GridValidationAssertion_ValidateParameters_Failure_row_limit_must_be_greater_than_0_);
                }
            });
        }

        /// <summary>
        /// The manifest id is reported unconditionally, including when it is Guid.Empty.
        /// </summary>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield return ValidationManifestUniqueId;
        }

        /// <summary>
        /// The selected grid resource key is the single resource this assertion reads.
        /// </summary>
        public override IEnumerable<string> InspectedResourceKeys
        {
            get
            {
                yield return GridResourceKey;
            }
        }

        /// <summary>
        /// yield break makes this an empty sequence: the assertion exposes no assert values.
        /// </summary>
        public override IEnumerable<ITestAssertValue> EmittedAssertValues
        {
            get { yield break; }
        }

        /// <summary>
        /// Reads and writes the string entry stored under GridResourceKeyKey in the composed
        /// options. Its value is what the generated GetAsType call and the validation checks use.
        /// </summary>
        public string GridResourceKey
        {
            get { return CreationParameters.ComposedOptions<string>()[GridResourceKeyKey]; }
            set { CreationParameters.ComposedOptions<string>()[GridResourceKeyKey] = value; }
        }

        /// <summary>
        /// Guid entry stored under ValidationManifestUniqueIdKey. It resolves the asset in
        /// CreateStatements, ValidateParameters and GetUsedAssetUniqueIds.
        /// </summary>
        public Guid ValidationManifestUniqueId
        {
            get { return CreationParameters.ComposedOptions<Guid>()[ValidationManifestUniqueIdKey]; }
            set { CreationParameters.ComposedOptions<Guid>()[ValidationManifestUniqueIdKey] = value; }
        }

        /// <summary>
        /// The stored value is passed to GridValidator in the generated code through
        /// GetParameterExpression.
        /// </summary>
        public int FailureRowLimit
        {
            get { return CreationParameters.Int32Options[FailureRowLimitKey]; }
            set { CreationParameters.Int32Options[FailureRowLimitKey] = value; }
        }
    }
}
