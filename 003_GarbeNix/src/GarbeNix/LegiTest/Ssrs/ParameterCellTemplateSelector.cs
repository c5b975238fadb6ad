using System.Windows;
using System.Windows.Controls;
using System.Linq;
using GarbeNix.Common.Providers.Ssrs;

namespace GarbeNix.LegiTest.Ssrs
{
    /// <summary>
    /// Provides a template based on an <see cref="SsrsReportParameterModel"/>.
    /// </summary>
    public class ParameterCellTemplateSelector : DataTemplateSelector
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ParameterCellTemplateSelector"/> class.
        /// </summary>
        public ParameterCellTemplateSelector()
        {
        }

        /// <summary>
        /// Selects a template based on the given item.
        /// </summary>
        /// <param name="item">The item for which to select a template.</param>
        /// <param name="container">The container where this is in use.</param>
        /// <returns>A <see cref="DataTemplate"/>.</returns>
        public override System.Windows.DataTemplate SelectTemplate(object item, System.Windows.DependencyObject container)
        {
            // Anything that is not a parameter model gets no template, leaving the choice to the
            // container's default.
            SsrsReportParameterModel param = item as SsrsReportParameterModel;
            if (param == null)
            {
                return null;
            }

            // Checked before the single-list case because a multi-valued parameter with valid
            // values also satisfies that test; swapping the two would never reach the multi-value
            // list.
            if (param.MultiValued && param.ValidValues != null && param.ValidValues.Any())
            {
                return this.MultiValueList;
            }

            if (param.ValidValues != null && param.ValidValues.Any())
            {
                return this.ValueList;
            }

            // With no valid values, including a null list, free text entry is the fallback.
            return this.ValueBox;
        }

        /// <summary>
        /// Gets or sets a value list.
        /// </summary>
        public DataTemplate ValueList { get; set; }

        /// <summary>
        /// Gets or sets a text box.
        /// </summary>
        public DataTemplate ValueBox { get; set; }

        /// <summary>
        /// Gets or sets a multiple value list.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi", Justification = "Follows the fine example of SSRS.")]
        public DataTemplate MultiValueList { get; set; }
    }
}
