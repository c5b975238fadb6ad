/*
 * Ties two asset types to their editors through the gatherer base. Each constructor passes the
 * asset's type id, the Queries group and a lambda that builds an editor for a given suite, so
 * editors are only created when a suite is supplied.
 */
namespace App.Validation {
    using System.Diagnostics.CodeAnalysis;
    using System.Windows.Markup;
    using GarbeNix.LegiTest.Core.AssetGatherers;
    using GarbeNix.LegiTest.Core.Assets;
    using GarbeNix.LegiTest.Contracts.Core;
    
    
    /// <summary>
    /// BackupRestoreAssetGatherer
    /// </summary>
    internal class BackupRestoreAssetGatherer : TestAssetGatherer<BackupRestoreAsset> {
        
        /// <summary>
        /// Backup-restore assets share the Queries group with bulk inserts.
        /// </summary>
        public BackupRestoreAssetGatherer() : 
                base(BackupRestoreAsset.UniqueAssetTypeId, CoreAssetGroups.Queries, (suite) => new BackupRestoreAssetEditor(suite)) {
        }
    }
    
    /// <summary>
    /// BulkInsertAssetGatherer
    /// </summary>
    internal class BulkInsertAssetGatherer : TestAssetGatherer<BulkInsertAsset> {
        
        /// <summary>
        /// The suite given to this lambda becomes the editor's owning suite. The editor requests
        /// commits on text changes only once both asset and suite are set.
        /// </summary>
        public BulkInsertAssetGatherer() : 
                base(BulkInsertAsset.UniqueAssetTypeId, CoreAssetGroups.Queries, (suite) => new BulkInsertAssetEditor(suite)) {
        }
    }
}
