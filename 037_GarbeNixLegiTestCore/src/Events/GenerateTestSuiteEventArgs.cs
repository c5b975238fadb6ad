namespace GarbeNix.LegiTest.Core.Events {
    using System;

    using GarbeNix.LegiTest.Contracts.Core;

    /// <summary>
    /// Contains information about a generate operation.
    /// </summary>
    public class GenerateTestSuiteEventArgs : EventArgs {

        /// <summary>
        /// Backing fields are written only by the constructor, so these args stay fixed once the
        /// event is raised.
        /// </summary>
        private ITestSuite testSuite;
        private string testSuiteFilePath;

        /// <summary>
        /// Initializes a new instance of the <see cref="GenerateTestSuiteEventArgs"/> class.
        /// </summary>
        /// <param name="testSuite">The test suite.</param>
        /// <param name="testSuiteFilePath">The test suite file path.</param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="testSuite"/> is a null reference.
        /// <para>- or -</para>
        /// <paramref name="testSuiteFilePath"/> is a null reference.
        /// </exception>
        public GenerateTestSuiteEventArgs(ITestSuite testSuite, string testSuiteFilePath) {
            if (testSuite == null) {
                throw new ArgumentNullException("testSuite");
            }
            // Whitespace-only paths are rejected too, and an empty or blank path also raises
            // ArgumentNullException, not ArgumentException.
            if (string.IsNullOrWhiteSpace(testSuiteFilePath)) {
                throw new ArgumentNullException("testSuiteFilePath");
            }

            // Both values are set only here through private setters, so handlers always receive a
            // non-null suite and a non-blank path.
            this.TestSuite = testSuite;
            this.TestSuiteFilePath = testSuiteFilePath;
        }

        /// <summary>
        /// Gets the test suite.
        /// </summary>
        /// <value>
        /// The test suite.
        /// </value>
        public ITestSuite TestSuite {
            get {
                return this.testSuite;
            }
            private set {
                this.testSuite = value;
            }
        }
        
        /// <summary>
        /// Gets the test suite file path.
        /// </summary>
        /// <value>
        /// The test suite file path.
        /// </value>
        public string TestSuiteFilePath {
            get {
                return this.testSuiteFilePath;
            }
            private set {
                this.testSuiteFilePath = value;
            }
        }
    }
}
