using System.Windows.Controls;

using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Assets;

namespace App.Validation
{
    /// <summary>
    /// Query asset gatherer.
    /// </summary>
    internal class QueryAssetGatherer : TestAssetGatherer<QueryAsset>
    {
        /// <summary>
        /// Constructor.
        /// Initializes the base type with the required data.
        /// </summary>
        public QueryAssetGatherer() :
            base(QueryAsset.UniqueAssetTypeId, CoreAssetGroups.Queries,
                owningSuite => new QueryAssetEditor(owningSuite))
        {
        }
    }
}
