namespace GarbeNix.LegiTest.VsExtension.Messages
{
  #region Using Directives

  using GarbeNix.LegiTest.Contracts.Core;

  #endregion

  /// <summary>
  /// Sent when drag operation is performed on toolbox item types
  /// </summary>
  public sealed class AddItemToTestSuiteMessage
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AddItemToTestSuiteMessage"/> class.
        /// </summary>
        /// <param name="assertion">The assertion.</param>
        /// <param name="asset">The asset.</param>
        /// <param name="step">The step.</param>
        public AddItemToTestSuiteMessage(
            IElementFactory<ITestAssertion> assertion,
            IElementFactory<ITestAsset> asset,
            IElementFactory<ITestStepAction> step)
        {
            // None of the factories is validated; typically a drag supplies one kind and leaves
            // the others null, so handlers must check each property.
            this.Assertion = assertion;
            this.Asset = asset;
            // These are factories, not elements: the receiver calls Create to obtain a new
            // element, so one message can yield fresh instances.
            this.Step = step;
        }

        /// <summary>
        /// Gets the assertion.
        /// </summary>
        /// <value>
        /// The assertion.
        /// </value>
        public IElementFactory<ITestAssertion> Assertion { get; private set; }

        /// <summary>
        /// Gets the asset.
        /// </summary>
        /// <value>
        /// The asset.
        /// </value>
        public IElementFactory<ITestAsset> Asset { get; private set; }

        /// <summary>
        /// Gets the step.
        /// </summary>
        /// <value>
        /// The step.
        /// </value>
        public IElementFactory<ITestStepAction> Step { get; private set; }
    }
}
