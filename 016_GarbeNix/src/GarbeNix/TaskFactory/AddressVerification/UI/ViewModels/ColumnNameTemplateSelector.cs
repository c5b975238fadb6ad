namespace GarbeNix.TaskFactory.AddressVerification.UI.ViewModels
{
    using GarbeNix.TaskFactory.Components.Transforms.AddressVerification;

    using System.Windows;
    using System.Windows.Controls;

    /// <summary>
    /// Class for selecting the column template for the output columns dgv.
    /// </summary>
    public class ColumnNameTemplateSelector : DataTemplateSelector
    {
        /// <summary>
        /// Gets or sets the add new column template.
        /// </summary>
        public DataTemplate AddNewColumnTemplate { get; set; }
        
        /// <summary>
        /// Gets or sets the replace column template.
        /// </summary>
        public DataTemplate ReplaceColumnTemplate { get; set; }
        
        /// <summary>
        /// Gets or sets the do not output column template.
        /// </summary>
        public DataTemplate DoNotOutputColumnTemplate { get; set; }
        
        /// <summary>
        /// Select a template for selecting an output column.
        /// </summary>
        /// <param name="item">The output column.</param>
        /// <param name="container">The dataGridView.</param>
        /// <returns>Template to be used.</returns>
        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            // Items that are not output columns fall through to the base selector, which returns
            // no template, so those cells keep default rendering.
            if (item is VerificationOutputColumn column)
            {
                // Replace is tested first; the XAML shows these names in italics.
                if (column.Behavior == ColumnBehavior.ReplaceColumn)
                {
                    return this.ReplaceColumnTemplate;
                }
                
                // Do-not-output names are shown grayed out.
                if (column.Behavior == ColumnBehavior.DoNotOutput)
                {
                    return this.DoNotOutputColumnTemplate;
                }

                // Any other behavior value, including ones added later, falls back to the add-new
                // template.
                return this.AddNewColumnTemplate;
            }
            
            return base.SelectTemplate(item, container);
        }
    }
}
