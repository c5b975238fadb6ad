namespace GarbeNix.LegiTest.Runtime.Exceptions
{
    using System;
    using System.Globalization;
    using System.Runtime.Serialization;
    using System.Security.Permissions;

    /// <summary>
    /// Thrown when an Initialization step failed and the test could not be executed.
    /// </summary>
    [Serializable]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1032:ImplementStandardExceptionConstructors", Justification = "Not intended for general consumption.")]
    public class TestInitializationStepException : TestException
    {
        /// <summary>
        /// Initializes a new instance of the TestInitializationStepException class.
        /// </summary>
        /// <param name="serializationInfo">The SerializationInfo instance reference.</param>
        /// <param name="context">The StreamingContext instance reference.</param>
        protected TestInitializationStepException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        {
            // StepName uses the same key that GetObjectData writes. The group and test values are
            // restored by the base constructor.
            if (serializationInfo == null)
            {
                throw new ArgumentNullException("serializationInfo");
            }

            this.StepName = serializationInfo.GetString("StepName");
        }

        /// <summary>
        /// Initializes a new instance of the TestInitializationStepException class.
        /// </summary>
        /// <param name="testGroupName">The name of the Test Group.</param>
        /// <param name="testName">The name of the Test.</param>
        /// <param name="stepName">The name of the Step.</param>
        /// <param name="innerException">The exception that triggered this step exception.</param>
        public TestInitializationStepException(string testGroupName, string testName, string stepName, Exception innerException)
            : base(testGroupName, testName, innerException)
        {
            // The value is assigned before validation. A throwing constructor leaves no instance,
            // so this order is harmless.
            this.StepName = stepName;

            // Null and empty names both raise ArgumentNullException, after the base constructor
            // has validated the group and test arguments.
            if (string.IsNullOrEmpty(stepName))
            {
                throw new ArgumentNullException("stepName");
            }
        }

        /// <summary>
        /// The base values are written first, then StepName, under the key the deserializing
        /// constructor reads.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("StepName", this.StepName);
        }

        /// <summary>
        /// Gets the message describing the exception. 
        /// </summary>
        public override string Message
        {
            get
            {
                // This replaces the base message rather than extending it. Example: group G, test
                // T, step S gives "Group: G", "Test: T", "Initialization Step: S" between blank
                // lines. The cause stays in InnerException.
                return string.Format(CultureInfo.CurrentCulture, "\n\nGroup: {0}\nTest: {1}\nInitialization Step: {2}\n\n", this.TestGroupName, this.TestName, this.StepName);
            }
        }

        /// <summary>
        /// Gets the name of the execution step where the exception occurred.
        /// </summary>
        public string StepName { get; private set; }
    }
}
