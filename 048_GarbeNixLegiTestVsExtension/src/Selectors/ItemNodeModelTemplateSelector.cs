namespace GarbeNix.LegiTest.VsExtension.Selectors
{
  using System.Runtime.InteropServices;
  using System.Windows;
  using System.Windows.Controls;

  using GarbeNix.LegiTest.Contracts.Core;
  using GarbeNix.LegiTest.Core.Helper;

  /// <summary>
  /// Template selector that selects the template for a tree node item
  /// </summary>
  [ComVisible(false)]
  public class ItemNodeModelTemplateSelector : DataTemplateSelector
    {
        /// <summary>
        /// Gets or sets the suite template.
        /// </summary>
        /// <value>The suite template.</value>
        public DataTemplate SuiteTemplate { get; set; }

        /// <summary>
        /// Gets or sets the node template.
        /// </summary>
        /// <value>The node template.</value>
        public DataTemplate NodeTemplate { get; set; }

        /// <summary>
        /// Gets or sets the group template.
        /// </summary>
        /// <value>The group template.</value>
        public DataTemplate GroupTemplate { get; set; }

        /// <summary>
        /// Gets or sets the test template.
        /// </summary>
        /// <value>The test template.</value>
        public DataTemplate TestTemplate { get; set; }

        /// <summary>
        /// Selects the template.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <param name="container">The container.</param>
        /// <returns>A data template.</returns>
        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            // Order matters if an item implements more than one of these interfaces: the first
            // matching check wins, so a suite is tested before groups and tests.
            if (item is ITestSuite)
            {
                return this.SuiteTemplate;
            }
          
            if (item is ITestGroup)
              return this.GroupTemplate;

            if (item is ITest)
              return this.TestTemplate;

            // Supplemental nodes such as parameters or coverage containers share one template,
            // whatever their concrete subclass.
            if (item is TestSuiteSupplementalNode)
              return this.NodeTemplate;


            // Any other item, including null, gets no template from this selector, and WPF falls
            // back to its default handling.
            return null;
        }
    }
}
