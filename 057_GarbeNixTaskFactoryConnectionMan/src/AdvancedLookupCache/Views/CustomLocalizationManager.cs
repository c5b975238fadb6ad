/*
 * Telerik localization that replaces the grid's always-visible new-row label with "Add New" and
 * passes every other key to the base lookup.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Views
{
    using Telerik.Windows.Controls;

    public class CustomLocalizationManager : LocalizationManager
    {
        public override string GetStringOverride(string key)
        {
            if (key == "GridViewAlwaysVisibleNewRow")
            {
                return "Add New";
            }
            return base.GetStringOverride(key);
        }
    }
}
