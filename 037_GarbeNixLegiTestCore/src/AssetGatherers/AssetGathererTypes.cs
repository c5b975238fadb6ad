/*
 * Page enumerations for two asset editors, plus two provider interfaces. One lets a caller pick a
 * test element through a predicate, and the other supplies grid columns for a suite.
 */
using System;
using System.Collections.Generic;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    public enum ComparisonManifestEditorPage
    {
        GatherMetadata = 0,
        MainEdit = 1,
        AddKeyColumn = 2,
        AddComparisonColumn = 3,
        AddAggregateColumn = 4,
    }

    public enum DelimitedFileReferenceAssetEditorPage
    {
        SelectFile = 0,
        MainPage = 1,
        GridPreview = 2,
    }

    public interface IAssetPickerProvider
    {
        /// <summary>
        /// The selector decides which elements are offered for picking. optionName identifies the
        /// option being filled.
        /// </summary>
        ITestElement ShowAssetPicker(Func<ITestElement, bool> selector, string optionName);
    }

    public interface IGridColumnProvider
    {
        /// <summary>
        /// Columns are produced per suite, so different suites can yield different column lists.
        /// </summary>
        IList<GridColumn> GetColumns(ITestSuite suite);
    }
}
