using System.Windows;
using System.Windows.Controls;
using GarbeNix.TaskFactory.Components.Transforms.AddressVerification;

namespace GarbeNix.TaskFactory.AddressVerification.UI.ViewModels
{
    /// <summary>
    /// Picks the cell template for an output column from its Behavior, so the grid shows a
    /// different editor for added, replaced and omitted columns.
    /// </summary>
    public class ColumnNameTemplateSelector:DataTemplateSelector
    {
        public DataTemplate AddNewColumnTemplate { get; set; }
        public DataTemplate ReplaceColumnTemplate { get; set; }
        public DataTemplate DoNotOutputColumnTemplate { get; set; }

        /// <summary>
        /// When overridden in a derived class, returns a <see cref="T:System.Windows.DataTemplate"/> based on custom logic.
        /// </summary>
        /// <returns>
        /// Returns a <see cref="T:System.Windows.DataTemplate"/> or null. The default value is null.
        ///   </returns>
        /// <param name="item">The data object for which to select the template.</param><param name="container">The data-bound object.</param>
        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            var outColumn = item as VerificationOutputColumn;
            if (outColumn != null)
            {
                // Any Behavior other than ReplaceColumn or DoNotOutputColumn falls through to
                // AddNewColumnTemplate, so a new enum value gets that template unless a branch is
                // added here.
                if (outColumn.Behavior == ColumnBehavior.ReplaceColumn)
                {
                    return ReplaceColumnTemplate;
                }
                if (outColumn.Behavior == ColumnBehavior.DoNotOutputColumn)
                {
                    return DoNotOutputColumnTemplate;
                }
                return AddNewColumnTemplate;
            }

            // Items that are not VerificationOutputColumn, including null, are left to the base
            // selector.
            return base.SelectTemplate(item, container);
        }
    }
}
