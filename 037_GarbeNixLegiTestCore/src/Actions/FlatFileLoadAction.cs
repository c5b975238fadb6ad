/*
 * Defines a test step that loads a delimited or fixed-width flat file into a grid and stores it in
 * the test resources under a chosen key. Its settings live in an option group built once per
 * instance, and the typed properties read and write those options by name. At generation time,
 * CreateStatements emits code that reads the file asset into a variable, loads it with the loader
 * matching the asset type, and stores the grid under TargetResourceKey. GetColumns does a similar
 * load at design time so editors can list the file's columns.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Linq.Expressions;
using GarbeNix.Common.Options;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;

namespace GarbeNix.LegiTest.Core.Actions
{
    /// <summary>
    /// Also acts as a column provider, so later steps can learn the grid's columns before any test
    /// runs.
    /// </summary>
    public class FlatFileLoadAction : TestStepAction, IGridColumnProvider
    {
        public static readonly Guid UniqueActionTypeId = new Guid("B4146E02-9E24-41E4-821A-39D1D5C53631");

        internal static string DefaultActionName = Properties.Strings.DelimitedFileLoadAction_DefaultName_Load_Delimited_Data;

        /// <summary>
        /// The option keys given here are the same strings the properties below use to index
        /// CreationParameters, so renaming one side alone breaks the lookup. Filter text and
        /// excluded columns both default to the empty string.
        /// </summary>
        private static IOptionGroup CreateOptions()
        {
            OptionGroup optionGroup = new OptionGroup("DelimitedFileLoadAction", Properties.Strings.DelimitedFileLoadAction_CreateOptions_Load_Delimited_File,
                        Properties.Strings.DelimitedFileLoadAction_CreateOptions_Configure_the_parameters_to_load_a_grid_from_a_delimited_file_into_the_test_resources);

            optionGroup.Add(new TestAssetPickerOption("FileReferenceAssetUniqueId", Properties.Strings.DelimitedFileLoadAction_CreateOptions_File_reference_asset,
                Properties.Strings.DelimitedFileLoadAction_CreateOptions_The_file_reference_specifying_the_file_to_load, CoreAssetGroups.FlatFiles));

            optionGroup.Add(new GeneratedResourceKeyOption("TargetResourceKey", Properties.Strings.DelimitedFileLoadAction_CreateOptions_Resource_key,
                Properties.Strings.DelimitedFileLoadAction_CreateOptions_The_key_to_give_to_the_grid_placed_in_the_test_resources, false));

            optionGroup.Add(new BoolOption("DiskBased", Properties.Strings.DelimitedFileLoadAction_CreateOptions_Disk_based,
                Properties.Strings.DelimitedFileLoadAction_CreateOptions_True_if_the_grid_should_be_a_disk_based_grid__rather_than_in_memory__for_larger_grids_, false));

            optionGroup.Add(new StringOption("FilterExpression", Properties.Strings.GridFilterAction_CreateOptions_Filter_text, 
                Properties.Strings.GridFilterAction_CreateOptions_The_filter_specification_used_to_filter_the_grid, string.Empty, true));

            optionGroup.Add(new StringOption("ExcludedColumns", Properties.Strings.FlatFileLoadAction_CreateOptions_Excluded_columns,
                Properties.Strings.FlatFileLoadAction_CreateOptions_The_columns_to_exclude, string.Empty, true));


            return optionGroup;
        }

        /// <summary>
        /// Every instance gets its own option group from CreateOptions, so settings are not shared
        /// between actions.
        /// </summary>
        public FlatFileLoadAction() : base(UniqueActionTypeId, CreateOptions())
        {
            Name = DefaultActionName;
            TestCategory = DataManagementTestCategory.Instance;
            IconGeometry = "M5.9,19.9L12.9,19.9C13.5,19.9 13.9,20.4 13.9,20.9 13.9,21.5 13.5,21.9 12.9,21.9L5.9,21.9C5.4,21.9 4.9,21.5 4.9,20.9 4.9,20.4 5.4,19.9 5.9,19.9z M6,16L15,16C15.5,16 16,16.4 16,17 16,17.5 15.5,18 15,18L6,18C5.4,18 5.0,17.5 5,17 5.0,16.4 5.4,16 6,16z M6,12L18,12C18.5,12 19,12.4 19,13 19,13.5 18.5,14 18,14L6,14C5.4,14 5.0,13.5 5,13 5.0,12.4 5.4,12 6,12z M17,3.4L17,7.0 20.6,7.0z M2,2L2,30 22.0,30 22.0,9.0 15,9.0 15,2z M2,0L16.4,0 24.0,7.5 24.0,30C24.0,31.1,23.1,32,22.0,32L2,32C0.8,32,0,31.1,0,30L0,2C0,0.8,0.8,0,2,0z";
        }

        public override ElementEditor CreateUserEditorControl()
        {
            return new FlatFileLoadActionEditor(this);
        }

        public bool HasImplicitConnection { get; set; }

        public bool HasImplicitResourceKey { get; set; }

        /// <summary>
        /// Only FilterExpression is offered for parameterization.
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
                    // The asset lookup runs only when an id is set, so an empty id reports one
                    // error rather than two. The resource key check is independent, so a single
                    // validation can return both an asset error and a key error.
                    if(FileReferenceAssetUniqueId == Guid.Empty)
                        errors.Add(Properties.Strings.DelimitedFileLoadAction_ValidateParameters_No_delimited_file_reference_asset_selected);
                    else if (this.GetAsset(FileReferenceAssetUniqueId) == null)
                        errors.Add(Properties.Strings.DelimitedFileLoadAction_ValidateParameters_Delimited_file_reference_asset_selected_could_not_be_found);

                    if(String.IsNullOrWhiteSpace(TargetResourceKey))
                        errors.Add(Properties.Strings.DelimitedFileLoadAction_ValidateParameters_No_target_resource_key_selected);
                });
        }

        /// <summary>
        /// The setters for this property, DiskBased and TargetResourceKey raise no change
        /// notification, unlike FilterExpression and ExcludedColumns.
        /// </summary>
        public Guid FileReferenceAssetUniqueId
        {
            get { return CreationParameters.ComposedOptions<Guid>()["FileReferenceAssetUniqueId"]; }
            set { CreationParameters.ComposedOptions<Guid>()["FileReferenceAssetUniqueId"] = value; }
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

        /// <summary>
        /// Setting this raises a property change so bound editors refresh.
        /// </summary>
        public string FilterExpression
        {
            get { return CreationParameters.StringOptions["FilterExpression"]; }
            set
            {
                CreationParameters.StringOptions["FilterExpression"] = value;
                RaisePropertyChanged("FilterExpression");
            }
        }

        public string ExcludedColumns
        {
            get { return CreationParameters.StringOptions["ExcludedColumns"]; }
            set
            {
                CreationParameters.StringOptions["ExcludedColumns"] = value;
                RaisePropertyChanged("ExcludedColumns");
            }
        }

        /// <summary>
        /// Because this is an iterator, the argument checks and the missing-asset exception occur
        /// when the result is first enumerated, not when the method is called.
        /// </summary>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            if (container == null)
                throw new ArgumentNullException("container");
            if (context == null)
                throw new ArgumentNullException("context");
            ITestAsset sourceFile = container.GetAsset(FileReferenceAssetUniqueId);
            // The asset is resolved through the container passed in, so generation fails if the
            // suite being generated does not hold the referenced file.
            if (sourceFile == null)
                throw new InvalidOperationException(String.Format(CultureInfo.InvariantCulture, Properties.Strings.DelimitedFileLoadAction_CreateStatements_Cannot_create_load_flat_file_action_for_file_reference_asset_not_contained_in_the_test_suite______0___, FileReferenceAssetUniqueId));
            // These statements must come first, since the grid declaration below refers to the
            // "fileReference" variable they declare.
            foreach (CodeStatement result in sourceFile.ReadToVariable("fileReference"))
            {
                yield return result;

            }

            // A DelimitedDataAsset selects the delimited loader; any other asset type falls
            // through to the fixed-width loader. The generated call passes the file reference, the
            // DiskBased flag, 0, and the filter and excluded-columns values built by
            // GetParameterExpression.
            yield return new CodeVariableDeclarationStatement(typeof(IGrid), "grid",
                new CodeMethodInvokeExpression(
                    sourceFile is DelimitedDataAsset
                        ? new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof(DelimitedFileSourceLoader)), "LoadGrid")
                        : new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof(FixedWidthFileSourceLoader)), "LoadGrid"),
                    new CodeVariableReferenceExpression("fileReference"),
                    new CodePrimitiveExpression(DiskBased),
                    new CodePrimitiveExpression(0),
                    GetParameterExpression<String>(() => FilterExpression),
                    GetParameterExpression<String>(() => ExcludedColumns)));

            // Stores under the same key that GeneratedTestResources reports, so later steps can
            // find the grid.
            yield return context.TestResources.Store(TargetResourceKey, new CodeVariableReferenceExpression("grid"));

        }

        /// <summary>
        /// Reports the configured file id, whether or not it is set.
        /// </summary>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield return FileReferenceAssetUniqueId;
        }

        /// <summary>
        /// Announces a single IGrid resource keyed by TargetResourceKey, matching what
        /// CreateStatements stores.
        /// </summary>
        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get { yield return new TestResource(this, TargetResourceKey, typeof(IGrid).FullName, Properties.Strings.DelimitedFileLoadAction_GeneratedTestResources_Grid); }
        }


        /// <summary>
        /// Returns an empty list, not null, when the asset is missing or is neither a delimited nor
        /// a fixed-width asset.
        /// </summary>
        public IList<GridColumn> GetColumns(ITestSuite suite)
        {
            ITestAsset asset = this.GetAsset(FileReferenceAssetUniqueId);
            if (asset == null)
                return new List<GridColumn>();

            // Content is read on demand; when the asset has no owning collection nothing is read
            // and the loader gets whatever FileInformation holds.
            if (!asset.IsContentLoaded)
                asset.OwningCollection?.ReadContentFor(asset);

            IGrid grid = null;
            DelimitedDataAsset delimited = asset as DelimitedDataAsset;
            // Unlike the generated code, the design-time load always runs in memory and passes 1
            // rather than 0, and it uses no filter or excluded columns.
            if (delimited != null)
                grid = DelimitedFileSourceLoader.LoadGrid(delimited.FileInformation, false, 1);
            else
            {
                FixedWidthDataAsset fixedWidth = asset as FixedWidthDataAsset;
                if (fixedWidth != null)
                    grid = FixedWidthFileSourceLoader.LoadGrid(fixedWidth.FileInformation, false, 1);
            }
            if (grid == null)
                return new List<GridColumn>();

            // One GridColumn per type handler, carrying its index, name and the full name of its
            // CLR type.
            return grid.TypeHandlers.Select(c => new GridColumn(c.ColumnIndex, c.ColumnName, c.ColumnType.FullName)).ToList();
        }

    }
}
