/*
 * Supplies a Telerik localization manager that shows "Add New" for the grid's always-visible new
 * row and passes every other key to the base manager. It also defines a plain holder that pairs a
 * property name with a data template.
 */
using System.Windows;
using Telerik.Windows.Controls;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Views
{
    /// <summary>
    /// Custom Localization Manager for radgridview.
    /// </summary>
    public class CustomLocalizationManager: LocalizationManager
    {
        public override string GetStringOverride(string key)
        {
            if (key == "GridViewAlwaysVisibleNewRow") return "Add New";
            return base.GetStringOverride(key);
        }
    }

    /// <summary>
    /// Editor Template Rule.
    /// </summary>
    public class EditorTemplateRule
    {
        private string propertyName;
        private DataTemplate dataTemplate;

        public string PropertyName
        {
            get { return this.propertyName; }
            set { this.propertyName = value; }
        }

        public DataTemplate DataTemplate
        {
            get { return this.dataTemplate; }
            set { this.dataTemplate = value; }
        }
    }
}
