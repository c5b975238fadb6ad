namespace GarbeNix.LegiTest.Runtime.Exceptions
{
    using System;
    using System.Globalization;
    using System.Runtime.Serialization;
    using System.Security.Permissions;

    /// <summary>
    /// Thrown when an Assertion is encountered in a list of steps.
    /// </summary>
    [Serializable]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1032:ImplementStandardExceptionConstructors", Justification = "Not intended for general consumption.")]
    public class TestExecutionStepException : TestException
    {
        /// <summary>
        /// Initializes a new instance of the TestExecutionStepException class.
        /// </summary>
        /// <param name="serializationInfo">The SerializationInfo instance reference.</param>
        /// <param name="context">The StreamingContext reference.</param>
        protected TestExecutionStepException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        {
            // The keys read here must match the names written in GetObjectData, or deserialization
            // fails.
            if (serializationInfo == null)
            {
                throw new ArgumentNullException("serializationInfo");
            }

            this.StepName = serializationInfo.GetString("StepName");
            // ExecutionTrackNumber is read as Int32, matching the int stored by GetObjectData.
            this.ExecutionTrackNumber = serializationInfo.GetInt32("ExecutionTrackNumber");
        }

        /// <summary>
        /// Initializes a new instance of the TestExecutionStepException class.
        /// </summary>
        /// <param name="testGroupName">The name of the Test Group.</param>
        /// <param name="testName">The name of the Test.</param>
        /// <param name="stepName">The name of the step.</param>
        /// <param name="executionTrackNumber">The track number for the track on which the exception occurred.</param>
        /// <param name="innerException">The exception that triggered this step exception.</param>
        public TestExecutionStepException(string testGroupName, string testName, string stepName, int executionTrackNumber, Exception innerException)
            : base(testGroupName, testName, innerException)
        {
            // Both properties are set before the check. A throwing constructor yields no instance,
            // so this order has no visible effect.
            this.ExecutionTrackNumber = executionTrackNumber;
            this.StepName = stepName;

            // Null and empty step names are both reported as ArgumentNullException.
            if (string.IsNullOrEmpty(stepName))
            {
                throw new ArgumentNullException("stepName");
            }
        }

        /// <summary>
        /// The base data is written first, so the group and test values travel with StepName and
        /// ExecutionTrackNumber.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("StepName", this.StepName);
            info.AddValue("ExecutionTrackNumber", this.ExecutionTrackNumber);
        }

        /// <summary>
        /// Gets the message that describes the current exception.
        /// </summary>
        public override string Message
        {
            get
            {
                // This replaces the base message entirely, and the cause is reachable only through
                // InnerException. Example: group G, test T, track 2, step S gives blank lines
                // around "Group: G", "Test: T", "Execution Track: 2", "Execution Step: S".
                return string.Format(CultureInfo.CurrentCulture, "\n\nGroup: {0}\nTest: {1}\nExecution Track: {2}\nExecution Step: {3}\n\n", this.TestGroupName, this.TestName, this.ExecutionTrackNumber, this.StepName);
            }
        }

        /// <summary>
        /// Gets the name of the execution step where the exception occurred.
        /// </summary>
        public string StepName { get; private set; }

        /// <summary>
        /// Gets the number of the track where the test execution step exception occurred.
        /// </summary>
        public int ExecutionTrackNumber { get; private set; }
    }
}
