namespace GarbeNix.LegiTest.VsExtension.Messages
{
  using System;
  using System.Collections.Generic;

  using GarbeNix.LegiTest.Core.Wrappers;

  /// <summary>
  /// Message used to indicate that sources information should be displayed
  /// </summary>
  public class ShowSourcesWindowMessage
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ShowSourcesWindowMessage"/> class.
        /// </summary>
        /// <param name="objectName">Name of the object.</param>
        /// <param name="sources">The sources.</param>
        /// <param name="testSuiteDesignerViewModelInstanceId">The test suite designer view model instance identifier.</param>
        /// <exception cref="System.ArgumentNullException">
        /// sources
        /// or
        /// objectName
        /// </exception>
        public ShowSourcesWindowMessage(
            string objectName,
            IList<TestElementSourceItem> sources,
            Guid testSuiteDesignerViewModelInstanceId)
        {
            // Sources may be empty but not null, so receivers can enumerate it without a check.
            if (sources == null)
            {
                throw new ArgumentNullException("sources");
            }

            // The object name must be non-empty, most likely because it titles the displayed
            // window.
            if (string.IsNullOrEmpty(objectName))
            {
                throw new ArgumentNullException("objectName");
            }

            this.ObjectName = objectName;
            this.Sources = sources;
            // The instance identifier ties the window to one designer view model; it is not
            // validated, and the public setter allows it to change after construction.
            this.TestSuiteDesignerViewModelInstanceId = testSuiteDesignerViewModelInstanceId;
        }

        /// <summary>
        /// Gets the name of the object.
        /// </summary>
        /// <value>The name of the object.</value>
        public string ObjectName { get; private set; }

        /// <summary>
        /// Gets the sources.
        /// </summary>
        /// <value>The sources.</value>
        public IList<TestElementSourceItem> Sources { get; private set; }

        /// <summary>
        /// Gets or sets the test suite designer view model instance identifier.
        /// </summary>
        /// <value>The test suite designer view model instance identifier.</value>
        public Guid TestSuiteDesignerViewModelInstanceId { get; set; }
    }
}
