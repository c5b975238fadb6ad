/*
 * Registers data generation solution assets with the gatherer base under their own
 * DataGenerationSolutions group, not Queries.
 */
namespace App.Validation {
    using System.Diagnostics.CodeAnalysis;
    using System.Windows.Markup;
    using GarbeNix.LegiTest.Core.AssetGatherers;
    using GarbeNix.LegiTest.Core.Assets;
    using GarbeNix.LegiTest.Contracts.Core;
    
    
    /// <summary>
    /// DataGenerationSolutionAssetGatherer
    /// </summary>
    internal class DataGenerationSolutionAssetGatherer : TestAssetGatherer<DataGenerationSolutionAsset> {
        
        /// <summary>
        /// The factory's editor loads a .dgsln file chosen by the user and commits that solution to
        /// the asset.
        /// </summary>
        public DataGenerationSolutionAssetGatherer() : 
                base(DataGenerationSolutionAsset.UniqueAssetTypeId, CoreAssetGroups.DataGenerationSolutions, (suite) => new DataGenerationSolutionAssetEditor(suite)) {
        }
    }
}
