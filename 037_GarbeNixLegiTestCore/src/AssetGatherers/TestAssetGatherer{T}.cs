namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Core.Assets;

    /// <summary>
    /// A helper base class for creating an asset editor.
    /// </summary>
    /// <typeparam name="T">The type of the asset that is handled by this asset editor.</typeparam>
    [SuppressMessage(
        "StyleCop.CSharp.MaintainabilityRules",
        "SA1402:FileMayOnlyContainASingleClass",
        Justification = "Reviewed.")]
    public abstract class TestAssetGatherer<T> : TestAssetGatherer
        where T : class, ITestAsset
    {
        /// <summary>
        /// Called once per opened asset, so every asset gets its own editor instance rather than a
        /// shared one.
        /// </summary>
        private readonly Func<ITestSuite, AssetEditor<T>> editorFactory;

        /// <summary>
        /// Initializes a new instance of the <see cref="TestAssetGatherer{T}"/> class.
        /// </summary>
        /// <param name="compatibleAssetTypeUniqueId">The unique id of the asset type handled by this editor.</param>
        /// <param name="assetGroupId">The test asset group id handled in this editor. We use this to only
        /// allow associations between compatible asset types and asset groups.</param>
        /// <param name="editorFactory">A method that will create your editor user control.</param>
        [SuppressMessage(
            "Microsoft.Design",
            "CA1006:DoNotNestGenericTypesInMemberSignatures",
            Justification = "Is correct.")]
        protected TestAssetGatherer(Guid compatibleAssetTypeUniqueId, Guid assetGroupId, Func<ITestSuite, AssetEditor<T>> editorFactory)
            : base(compatibleAssetTypeUniqueId, assetGroupId)
        {
            // Stored unchecked; a null factory only fails later, when an asset of type T is first
            // opened.
            this.editorFactory = editorFactory;
        }

        /// <summary>
        /// Gets the <see cref="AssetEditor"/> associated with the given <see cref="ITestAsset"/>.
        /// </summary>
        /// <param name="owningSuite">The owning suite.</param>
        /// <param name="asset">The test asset.</param>
        /// <returns>An asset editor for the test asset.</returns>
        protected sealed override AssetEditor CreateEditorControl(ITestSuite owningSuite, ITestAsset asset)
        {
            // Assets of any other type yield null instead of an editor, so a gatherer never loads
            // a foreign asset into its control.
            if (asset as T != null)
            {
                // The owning suite goes to the factory, not to the asset, so the editor is built
                // before it knows which asset it shows.
                AssetEditor editor = this.editorFactory(owningSuite);
                // The asset is loaded only after construction; the factory must not depend on it
                // being set.
                editor.SetEditableAsset(asset);
                return editor;
            }

            return null;
        }
    }
}
