/*
 * Loads one grid from a grid-collection test asset into the test resources. The asset id, grid
 * index and resource key live in the creation options built by CreateCreationOptions and are read
 * and written through the matching properties. ValidateParameters checks those values before use.
 * CreateStatements emits code that reads the asset into a local collection and stores the indexed
 * grid under the resource key, which GeneratedTestResources advertises as an IGrid. GetColumns
 * reports the selected grid's columns, loading the collection from its source when the asset holds
 * none.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Globalization;
using System.Linq;
using GarbeNix.Common.Options;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.DataComparison.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class LoadGridFromCollectionAssetAction : TestStepAction, IGridColumnProvider
    {
        /// <summary>
        /// The unique id for this action
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("A3B6187A-6311-440E-8D54-00282153A852");

        internal const string DisplayName = "Load Grid from Asset";

        public LoadGridFromCollectionAssetAction() :
            base(UniqueActionTypeId, CreateCreationOptions())
        {
            Name = DisplayName;
            TestCategory = DataManagementTestCategory.Instance;

            IconGeometry = "M3.49,9.5599999 L3.49,11.562 10.078,12.376 10.078,9.9120001 z M11.357,0.16400008 L11.357,13.83 2.21,12.699 2.21,7.0669999 3.49,7.0669999 3.49,8.3469996 10.078,8.6159997 10.078,5.651 6.3450003,5.6719999 7.6139998,4.4029998 10.078,4.3980002 10.078,1.5989999 5.652,1.9790001 4.9490001,1.2749998 4.7309999,1.2749998 4.7309999,0.77000013 z M1.8720001,0 L3.2319999,0 3.2319999,0.94500008 1.8720001,0.94500008 C1.2920001,0.94500002 0.94599998,1.643 0.94599998,2.322 0.94599998,3.0009999 1.276,3.6990001 1.8720001,3.6990001 L3.714,3.6990001 2.7880001,2.7750001 4.3280001,2.7750001 5.724,4.1719999 4.3280001,5.5669999 2.7880001,5.5669999 3.714,4.645 1.8720001,4.645 C0.11400008,4.645 0,3.2680001 0,2.3559999 0,1.443 0.11400008,0 1.8720001,0 z";
        }

        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // GridIndex is the only property listed here, and CreateStatements likewise reads
                // it through GetParameterExpression, while the asset id and resource key are used
                // as stored values.
                yield return PropertyHelper.GetPropertyName(() => GridIndex);
            }
        }

        private static IOptionGroup CreateCreationOptions()
        {
            var group = new OptionGroup("LoadGridFromCollectionAsset", "Load Grid From Collection Asset",
                "Configure the parameters to load a grid from an asset into the test resources");

            // Each option is registered under nameof of its property, so the property getters and
            // setters below address the same entries; renaming a property keeps them aligned.
            group.Add(new TestAssetPickerOption(nameof(AssetUniqueId), "Asset", "The asset from which to load the grid", new[]{CoreAssetGroups.GridCollections}));
            // The index is zero based, so the value 0 selects the first grid in the collection.
            group.Add(new Int32Option(nameof(GridIndex), "Grid index", "The zero based index of the individual grid to load", 0, 0, 1024));
            group.Add(new GeneratedResourceKeyOption(nameof(TargetResourceKey), "Resource key", "The key to give to the grid placed in the test resources", false));

            return group;
        }

        protected override GarbeNix.Common.Wrappers.IValidationResult ValidateParameters(GarbeNix.LegiTest.Contracts.Core.IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(errors =>
            {
                // The empty id is checked first so no lookup runs for an unset asset; all failures
                // are collected, so a missing asset and a missing key are both reported together.
                if (AssetUniqueId == Guid.Empty)
                {
                    errors.Add("No grid asset selected");
                }
                else if (this.GetAsset(AssetUniqueId) == null)
                {
                    errors.Add("Grid asset selected could not be found");
                }

                if (string.IsNullOrWhiteSpace(TargetResourceKey))
                {
                    errors.Add("No target resource key selected");
                }
            });
        }

        /// <summary>
        /// Gets or Sets the Unique Id of the target asset to load.
        /// </summary>
        public Guid AssetUniqueId
        {
            get { return CreationParameters.ComposedOptions<Guid>()[nameof(AssetUniqueId)]; }
            set { CreationParameters.ComposedOptions<Guid>()[nameof(AssetUniqueId)] = value; }
        }

        /// <summary>
        /// Gets or Sets the index of sub grid to load from the asset.
        /// </summary>
        /// <remarks>
        /// This is the zero based index of the grid in the <see cref="GridCollection"/> wholly loaded from the asset,
        /// If applicable - if the asset only loads one grid then this should be zero.
        /// </remarks>
        public int GridIndex
        {
            get { return CreationParameters.Int32Options[nameof(GridIndex)]; }
            set { CreationParameters.Int32Options[nameof(GridIndex)] = value; }
        }

        /// <summary>
        /// Gets or Sets the name of the resource storing the new grid object.
        /// </summary>
        /// <remarks>
        /// This is the key that the loaded grid will be stored under to be accessible by other actions via <see cref="ITestResourceProvider.GetTypedResource{T}(string,bool)"/> from an <see cref="ITestResourceProvider"/>
        /// </remarks>
        public string TargetResourceKey
        {
            get { return CreationParameters.StringOptions[nameof(TargetResourceKey)]; }
            set { CreationParameters.StringOptions[nameof(TargetResourceKey)] = value; }
        }

        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // This lookup goes through the container passed in, whereas validation and GetColumns
            // use this.GetAsset on the action itself.
            var asset = container.GetAsset(AssetUniqueId);

            if (asset == null)
            {
                // Generation cannot continue without the asset, so it fails outright; the message
                // is formatted with the invariant culture so the id renders the same everywhere.
                throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture, "Cannot create load grid from collection asset action for asset not contained in the test suite  - '{0}'.", AssetUniqueId));
            }

            // The statements from ReadToVariable target a variable named "gridCollection", which
            // must match the variable reference built on the final statement, or the generated
            // code will not compile.
            foreach (var statement in asset.ReadToVariable("gridCollection"))
            {
                yield return statement;
            }

            // The stored value is gridCollection[GridIndex] in the generated code; the index is
            // not range checked here, unlike in GetColumns.
            yield return context.TestResources.Store(TargetResourceKey, new CodeIndexerExpression(new CodeVariableReferenceExpression("gridCollection"), GetParameterExpression(() => GridIndex)));
        }

        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield return AssetUniqueId;
        }

        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                // The key and type name here describe the resource that CreateStatements stores,
                // so other actions can discover it as an IGrid under TargetResourceKey.
                yield return new TestResource(this, TargetResourceKey, typeof(IGrid).FullName, "Grid");
            }
        }

        public IList<GridColumn> GetColumns(ITestSuite suite)
        {
            if (suite == null)
            {
                throw new ArgumentNullException("suite");
            }

            var gridColumns = new List<GridColumn>();
            // A missing asset or one that is not a GridCollectionAsset yields an empty column list
            // rather than an error.
            var gridAsset = this.GetAsset(AssetUniqueId) as GridCollectionAsset;

            if (gridAsset == null)
            {
                return gridColumns;
            }

            // Each source value is resolved through a parameter provider for the owning test,
            // keyed by the asset's unique id, with the lambda naming the asset property to use.
            var parameterProvider = suite.CreateParameterProvider(OwningTest);

            var providerInvariantName = parameterProvider.GetTypedParameter<string>(gridAsset.UniqueId, () => gridAsset.ProviderInvariantName);
            var connectionString = parameterProvider.GetTypedParameter<string>(gridAsset.UniqueId, () => gridAsset.ConnectionString);
            var query = parameterProvider.GetTypedParameter<string>(gridAsset.UniqueId, () => gridAsset.Query);

            var gridCollection = gridAsset.Grids;

            // Grids already held by the asset are used as is; only when there are none is the
            // collection loaded from the provider, connection string and query resolved above.
            if (gridCollection == null)
            {
                gridCollection = GridCollectionLoader.LoadGrid(providerInvariantName, connectionString, query, gridAsset.IsDiskBased, 30);
            }

            if (gridCollection != null)
            {
                // Columns are listed only when the index is in range; for example, with a Count of
                // 2, an index of 1 reads the second grid, while an index of 2 leaves the list
                // empty.
                if (gridCollection.Count > GridIndex)
                {
                    var grid = gridCollection[GridIndex];

                    for (int i = 0; i < grid.ColumnCount; i++)
                    {
                        // Each column is recorded with its zero-based position, its name and its
                        // type rendered as a string.
                        gridColumns.Add(new GridColumn(i, grid.ColumnName(i), grid.ColumnType(i).ToString()));
                    }
                }
            }

            return gridColumns;
        }
    }
}
