using GarbeNix.UI.PagedContainers;

namespace GarbeNix.UI.Extensibility.PagedContainers
{
    /// <summary>
    /// Implementation of a TabControl that is used for showing features and activities.
    /// </summary>
    public class FeatureTabControl : TabControlCore<FeatureTabPage>
    {
        public FeatureTabControl()
        {
            // Feature and activity tabs show their plain images inverted.
            InvertPlainImages = true;
        }
    }
}
