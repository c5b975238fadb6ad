namespace GarbeNix.LegiTest.VsExtension.Messages
{
  using System;

  using GarbeNix.LegiTest.Contracts.Core;

  /// <summary>
  /// Message sent indicated an item should be added to the test suite
  /// </summary>
  public sealed class AddWizardToTestSuiteMessage
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AddWizardToTestSuiteMessage"/> class.
        /// </summary>
        /// <param name="wizardFactory">The wizard factory.</param>
        /// <exception cref="System.ArgumentNullException">wizardFactory</exception>
        public AddWizardToTestSuiteMessage(ITestSuiteWizardFactory wizardFactory)
        {
            // Unlike the other add messages, the wizard factory is mandatory, so receivers can use
            // it without a null check.
            if (wizardFactory == null)
            {
                throw new ArgumentNullException("wizardFactory");
            }

            this.WizardFactory = wizardFactory;
        }

        /// <summary>
        /// Gets the wizard factory.
        /// </summary>
        /// <value>
        /// The wizard factory.
        /// </value>
        public ITestSuiteWizardFactory WizardFactory { get; private set; }
    }
}
