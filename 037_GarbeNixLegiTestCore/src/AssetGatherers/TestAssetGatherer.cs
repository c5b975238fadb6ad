using System;

using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    /// <summary>
    /// This class is responsible for creating the user interface that allows
    /// editing an asset of a specific type.
    /// </summary>
    public abstract class TestAssetGatherer : ITestAssetGatherer
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="compatibleAssetTypeUniqueId">The unique id of the adapter asset type.</param>
        /// <param name="assetGroupId">The asset group id for the new adapter.</param>
        protected TestAssetGatherer(Guid compatibleAssetTypeUniqueId, Guid assetGroupId)
        {
            CompatibleAssetTypeUniqueId = compatibleAssetTypeUniqueId;
            AssetGroupId = assetGroupId;
        }

        #region ITestAssetGatherer

        /// <summary>
        /// Gets the unique id of the adapter asset type managed by this gatherer.
        /// </summary>
        public Guid CompatibleAssetTypeUniqueId { get; }

        /// <summary>
        /// Gets the unique id of the asset group of assets created with this gatherer.
        /// </summary>
        public Guid AssetGroupId { get; }

        /// <summary>
        /// Called when the editor is required for this type of adapter assets.
        /// </summary>
        /// <param name="owningSuite">The owning TestSuite of this adapter.</param>
        /// <param name="existingAsset">The existing Asset, may be empty to create a new one.</param>
        /// <returns>An asset editor control to allow editing the TestAdapter.</returns>
        public AssetEditor CreateUserEditorControl(ITestSuite owningSuite, ITestAsset existingAsset)
        {
            // Both arguments are required; a new asset must already exist before an editor is
            // requested.
            if (owningSuite == null)
            {
                throw new ArgumentNullException("owningSuite");
            }

            if (existingAsset == null)
            {
                throw new ArgumentNullException("existingAsset");
            }

            // Content is loaded lazily. It is read here, before the editor is built, so the editor
            // receives the full asset.
            if (!existingAsset.IsContentLoaded)
            {
                // When the owning collection cannot load, the asset is passed on with its content
                // still unloaded.
                if (existingAsset.OwningCollection.CanLoadAssets)
                {
                    existingAsset.OwningCollection.ReadContentFor(existingAsset);
                }
            }

            // Subclasses build the editor for their asset type; this method is the only place
            // where the argument checks and content loading run.
            return CreateEditorControl(owningSuite, existingAsset);
        }

        /// <summary>
        /// Called when the editor is required for this type of adapter assets.
        /// </summary>
        /// <param name="owningSuite">The owning TestSuite of this adapter.</param>
        /// <param name="asset">The existing Asset, may not be null.</param>
        /// <returns>An asset editor control to allow editing the TestAdapter.</returns>
        protected abstract AssetEditor CreateEditorControl(ITestSuite owningSuite, ITestAsset asset);

        #endregion
    }
}
