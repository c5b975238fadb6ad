namespace GarbeNix.LegiTest.VsExtension.Messages
{
  using GarbeNix.LegiTest.Contracts.Core;

  /// <summary>
  /// Message sent indicating that an item should be added to the test suite
  /// </summary>
  public sealed class AddElementToTestSuiteMessage
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AddElementToTestSuiteMessage"/> class.
        /// </summary>
        /// <param name="assertion">The assertion.</param>
        /// <param name="asset">The asset.</param>
        /// <param name="step">The step.</param>
        public AddElementToTestSuiteMessage(ITestAssertion assertion, ITestAsset asset, ITestStepAction step)
        {
            // No argument is checked; any or all of the three may be null, so receivers must test
            // each before use.
            this.Assertion = assertion;
            this.Asset = asset;
            this.Step = step;
        }

        /// <summary>
        /// Gets the assertion.
        /// </summary>
        /// <value>The assertion.</value>
        public ITestAssertion Assertion { get; private set; }

        /// <summary>
        /// Gets the asset.
        /// </summary>
        /// <value>The asset.</value>
        public ITestAsset Asset { get; private set; }

        /// <summary>
        /// Gets the step.
        /// </summary>
        /// <value>The step.</value>
        public ITestStepAction Step { get; private set; }
    }
}
