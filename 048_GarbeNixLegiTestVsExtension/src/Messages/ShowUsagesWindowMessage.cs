namespace GarbeNix.LegiTest.VsExtension.Messages
{
  using System;
  using System.Collections.Generic;
  using System.Linq;

  using GarbeNix.Common.Helper;
  using GarbeNix.LegiTest.Contracts.Core;
  using GarbeNix.LegiTest.Core.Refactoring;

  /// <summary>
  /// Message used to communicate between a test suite designer view model and the ViewModelLocator, to display a panel tool window.
  /// </summary>
  public class ShowUsagesWindowMessage
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ShowUsagesWindowMessage"/> class.
        /// </summary>
        /// <param name="objectName">Name of the object.</param>
        /// <param name="usagesTree">The usages tree.</param>
        /// <param name="testSuiteDesignerViewModelInstanceId">The test suite designer view model instance identifier.</param>
        /// <exception cref="System.ArgumentNullException">
        /// usagesTree
        /// or
        /// objectName
        /// </exception>
        public ShowUsagesWindowMessage(string objectName,
            IList<TreeItem> usagesTree,
            Guid testSuiteDesignerViewModelInstanceId)
        {
            // An empty list is allowed and gives a total of zero, but null would break the count
            // below.
            if (usagesTree == null)
            {
                throw new ArgumentNullException("usagesTree");
            }

            // Rejecting an empty name keeps ObjectName usable for display.
            if (string.IsNullOrEmpty(objectName))
            {
                throw new ArgumentNullException("objectName");
            }

            this.ObjectName = objectName;
            this.UsagesTree = usagesTree;
            this.TestSuiteDesignerViewModelInstanceId = testSuiteDesignerViewModelInstanceId;

      // The count walks every node at every depth and counts only test elements and assets, so
      // grouping nodes are excluded; for example, a root with two element children gives 2.
      this.TotalUsages =
        this.UsagesTree.SelectMany(
          x => x.Flatten(i => i.Children))
          .Where(x => x.Item is ITestElement || x.Item is ITestAsset)
          .Count();
    }

    /// <summary>
    /// Gets the name of the object.
    /// </summary>
    /// <value>
    /// The name of the object.
    /// </value>
    public string ObjectName { get; private set; }

        /// <summary>
        /// Gets the usages tree.
        /// </summary>
        /// <value>The usages tree.</value>
        public IList<TreeItem> UsagesTree { get; private set; }

        /// <summary>
        /// Gets the test suite designer view model instance identifier.
        /// </summary>
        /// <value>The test suite designer view model instance identifier.</value>
        public Guid TestSuiteDesignerViewModelInstanceId { get; private set; }

        /// <summary>
        /// Gets the total usages.
        /// </summary>
        /// <value>The total usages.</value>
        public int TotalUsages { get; private set; }
    }
}
