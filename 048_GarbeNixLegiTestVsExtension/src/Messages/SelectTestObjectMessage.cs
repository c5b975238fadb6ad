namespace GarbeNix.LegiTest.VsExtension.Messages
{
  using GarbeNix.LegiTest.Contracts.Core;

  /// <summary>
  /// Message indicating a test object has been selected in the GUI
  /// </summary>
  public sealed class SelectTestObjectMessage
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SelectTestObjectMessage"/> class.
        /// </summary>
        /// <param name="testObject">The test object.</param>
        public SelectTestObjectMessage(ITestObject testObject)
        {
            // The test object is not checked and the setter is public, so receivers may see null
            // and the value can be replaced after sending.
            this.TestObject = testObject;
        }

        /// <summary>
        /// Gets or sets the test object.
        /// </summary>
        /// <value>The test object.</value>
        public ITestObject TestObject { get; set; }
    }
}
