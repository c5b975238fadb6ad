/*
 * Contracts for editors and options bound to an asset or test element.
 */
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Options
{
    public interface IAssetEditorControl
    {
        ITestAsset Asset { get; }

        /// <summary>
        /// The owning suite is passed with the asset, so the editor has both when the asset is set.
        /// </summary>
        void SetAsset(ITestSuite owningSuite, ITestAsset asset);
    }

    public interface ITestElementOption
    {
        void SetAssociatedTestElement(ITestElement element);
    }

    public interface ITestElementOptionEditor
    {
        void SetAssociatedTestElement(ITestElement element);
    }
}
