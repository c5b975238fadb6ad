/*
 * Adds a test step that filters a grid resource created by an earlier step, and writes code that
 * replaces that resource with the filtered grid. The option group holds three settings: the grid
 * key, a disk-based flag and the filter text. The properties read and write these settings through
 * CreationParameters. Validation checks that the key names an earlier resource whose type is
 * IGrid. CreateStatements emits CodeDOM statements that load the resource as "source", build
 * "filter" from FilterFactory.Create and store filter.Apply(source) back under the same key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Filtering;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using System.CodeDom;
using GarbeNix.LegiTest.Contracts.Generation;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class GridFilterAction : TestStepAction
    {
        /// <summary>
        /// Passed to the base constructor together with the option group; it is the only type id
        /// this class supplies.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("376D476E-919F-4914-9E34-377C8D9DED43");

        internal static string DefaultName = Properties.Strings.GridFilterAction_DefaultName_Filter_Grid;

        /// <summary>
        /// The option keys created here are the same strings the properties below use to index
        /// CreationParameters, so renaming one means renaming both.
        /// </summary>
        private static IOptionGroup CreateOptions()
        {
            var options = new OptionGroup("GridFilterAction", Properties.Strings.GridFilterAction_CreateOptions_Filter_Grid, Properties.Strings.GridFilterAction_CreateOptions_Configure_the_parameters_to_filter_a_grid);           
            // The final argument is IGrid's full name, the same type string ValidateParameters
            // later compares a resource's TypeName against.
            options.Add(new TestResourceOption("GridResourceKey", Properties.Strings.GridFilterAction_CreateOptions_Grid, Properties.Strings.GridFilterAction_CreateOptions_The_grid_resource_that_the_filter_should_apply_to, typeof(IGrid).FullName));
            options.Add(new GarbeNix.Common.Options.BoolOption("DiskBased", Properties.Strings.ExecuteQueryGridAction_CreateOptions_Low_memory_mode, Properties.Strings.ExecuteQueryGridAction_CreateOptions_True_if_the_grid_should_be_a_disk_based_grid__rather_than_in_memory__for_larger_grids_, false));
            // The filter text defaults to the empty string and is the only value listed in
            // ParameterizablePropertyNames.
            options.Add(new GarbeNix.Common.Options.StringOption("FilterExpression", Properties.Strings.GridFilterAction_CreateOptions_Filter_text, Properties.Strings.GridFilterAction_CreateOptions_The_filter_specification_used_to_filter_the_grid, String.Empty));           
            return options;
        }

        public GridFilterAction()
            : base(UniqueActionTypeId, CreateOptions())
        {
            Name = DefaultName;
            TestCategory = DataManagementTestCategory.Instance;
            IconGeometry = "M1.0,5.0L28.5,5.0 17.9,17.4 17.9,28.5 11.9,28.5 11.9,17.1z M0.6,0L28.9,0C29.2,0,29.5,0.3,29.5,0.6L29.5,1.4C29.5,1.8,29.2,2.1,28.9,2.1L0.6,2.1C0.2,2.1,-1.2E-07,1.8,0,1.4L0,0.6C-1.2E-07,0.3,0.2,0,0.6,0z";
        }

        public override ElementEditor CreateUserEditorControl()
        {
            return new GridFilterActionEditor(this);
        }

        /// <summary>
        /// CreateStatements wraps only FilterExpression in GetParameterExpression, which matches
        /// this list; the grid key is emitted as a plain string.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                yield return "FilterExpression";
            }
        }

        protected override GarbeNix.Common.Wrappers.IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(errors =>
                {
                    // Materialized once so the None and First lookups below enumerate the same
                    // snapshot of earlier resources.
                    var availablePipeTestResources = GetAvailableTestResources().ToList();

                    // If no such name for the pipe exists, it will always fail validation.
                    if (availablePipeTestResources.None(x => x.ResourceKey == GridResourceKey))
                    {
                        errors.Add(Properties.Strings.GridFilterAction_ValidateParameters_Grid_resource_not_created_by_any_previous_test_actions);
                        return;
                    }

                    // It may not be of the correct type, although unlikely.
                    if (availablePipeTestResources.First(x => x.ResourceKey == GridResourceKey).TypeName != typeof(IGrid).FullName)
                    {
                        errors.Add(Properties.Strings.GridFilterAction_ValidateParameters_Grid_resource_not_of_the_correct_type);
                    }
                });
        }

        /// <summary>
        /// Declares no assets and no new resources, because the filtered grid replaces the source
        /// under its existing key (see CreateStatements).
        /// </summary>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield break;
        }

        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                yield break;
            }
        }

        /// <summary>
        /// The action has no backing field of its own; every read and write goes to
        /// CreationParameters, and the editor view model writes through these setters.
        /// </summary>
        public string GridResourceKey
        {
            get
            {
                return CreationParameters.ComposedOptions<string>()["GridResourceKey"];
            }

            set
            {
                CreationParameters.ComposedOptions<string>()["GridResourceKey"] = value;
            }
        }

        public bool DiskBased
        {
            get
            {
                return CreationParameters.BoolOptions["DiskBased"];
            }

            set
            {
                CreationParameters.BoolOptions["DiskBased"] = value;
            }
        }

        public string FilterExpression
        {
            get
            {
                return CreationParameters.StringOptions["FilterExpression"];
            }

            set
            {
                CreationParameters.StringOptions["FilterExpression"] = value;
            }
        }

        /// <summary>
        /// Because this method is an iterator, the null checks below run on the first enumeration,
        /// not when the method is called.
        /// </summary>
        public override System.Collections.Generic.IEnumerable<CodeStatement> CreateStatements(GarbeNix.LegiTest.Contracts.Generation.ITestSuiteContainer container, GarbeNix.LegiTest.Contracts.Generation.IGenerationContext context)
        {
            if (container == null)
            {
                throw new ArgumentNullException("container");
            }

            if (context == null)
            {
                throw new ArgumentNullException("context");
            }

            // The local is named "source", and the Apply call built below refers to it by that
            // literal name, so the two strings must stay in step.
            yield return context.TestResources.GetAsType(this.GridResourceKey, typeof(IGrid), "source");

            var filterTypeRef = new CodeTypeReferenceExpression(typeof(FilterFactory));

            var filterExpressionVariable = new CodeMethodReferenceExpression(filterTypeRef, "Create");

            // Emits the equivalent of Filter filter = FilterFactory.Create(<expr>), where <expr>
            // is the expression GetParameterExpression builds for FilterExpression.
            yield return new CodeVariableDeclarationStatement(typeof(Filter), "filter", new CodeMethodInvokeExpression(filterExpressionVariable, GetParameterExpression(() => FilterExpression)));

            // Store filter applied to grid to a test resource
            var innerExp = new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodeVariableReferenceExpression("filter"), "Apply"), new CodeVariableReferenceExpression("source"));

            // Stores under the same key that was read, so later steps that look up GridResourceKey
            // get the filtered grid instead of the original.
            yield return context.TestResources.Store(this.GridResourceKey, innerExp);
        }
    }
}
