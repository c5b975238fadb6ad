namespace GarbeNix.LegiTest.Core.Events {
    using System;
    using GarbeNix.LegiTest.Contracts.Core;

    /// <summary>
    /// <see cref="EventArgs"/> for running a <see cref="TestSuite">suite of tests</see>
    /// </summary>
    public sealed class RunTestSuiteTestsEventArgs : EventArgs {

        /// <summary>
        /// Set once by the constructor and never null, so a handler can use TestSuite without
        /// checking it.
        /// </summary>
        private ITestSuite testSuite;

        /// <summary>
        /// Initializes a new instance of the <see cref="RunTestSuiteTestsEventArgs"/> class.
        /// </summary>
        /// <param name="testSuite">The test suite.</param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="testSuite"/> is a null reference.
        /// </exception>
        public RunTestSuiteTestsEventArgs(ITestSuite testSuite) {
            // Checked before assignment so the args can never exist without a suite to run.
            if (testSuite == null) {
                throw new ArgumentNullException("testSuite");
            }
            this.TestSuite = testSuite;
        }

        /// <summary>
        /// Gets the test suite.
        /// </summary>
        /// <value>
        /// The test suite.
        /// </value>
        public ITestSuite TestSuite {
            get { return this.testSuite; }
            private set { this.testSuite = value; }
        }

    }
}
