namespace GarbeNix.LegiTest.Runtime.Exceptions
{
    using System;
    using System.Globalization;
    using System.Runtime.Serialization;
    using System.Security.Permissions;

    /// <summary>
    /// Thrown when a teardown step encounters an exception.
    /// </summary>
    [Serializable]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1032:ImplementStandardExceptionConstructors", Justification = "Not intended for general consumption.")]
    public class TestTeardownStepException : TestException
    {
        /// <summary>
        /// Initializes a new instance of the TestGroupTeardownStepException class.
        /// </summary>
        /// <param name="serializationInfo">The SerializationInfo instance reference.</param>
        /// <param name="context">The StreamingContext instance reference.</param>
        protected TestTeardownStepException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        {
            // StepName is read under the key GetObjectData writes. The group and test values are
            // restored by the base constructor.
            if (serializationInfo == null)
            {
                throw new ArgumentNullException("serializationInfo");
            }

            this.StepName = serializationInfo.GetString("StepName");
        }
        
        /// <summary>
        /// Initializes a new instance of the TestGroupTeardownStepException class.
        /// </summary>
        /// <param name="testGroupName">The name of the Test Group.</param>
        /// <param name="testName">The name of the Test.</param>
        /// <param name="stepName">The name of the Step.</param>
        /// <param name="innerException">The exception that triggered this step exception.</param>
        public TestTeardownStepException(string testGroupName, string testName, string stepName, Exception innerException)
            : base(testGroupName, testName, innerException)
        {
            // The value is assigned before validation. A throwing constructor yields no instance,
            // so the order is irrelevant.
            this.StepName = stepName;

            // Null and empty step names both raise ArgumentNullException, after the base
            // constructor's checks.
            if (string.IsNullOrEmpty(stepName))
            {
                throw new ArgumentNullException("stepName");
            }
        }

        /// <summary>
        /// The base values are written first, then StepName, under the key the deserializing
        /// constructor reads back.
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
                // This replaces the base message. Example: group G, test T, step S gives "Group:
                // G", "Test: T", "Teardown Step: S" between blank lines. The cause stays in
                // InnerException.
                return string.Format(CultureInfo.CurrentCulture, "\n\nGroup: {0}\nTest: {1}\nTeardown Step: {2}\n\n", this.TestGroupName, this.TestName, this.StepName);
            }
        }

        /// <summary>
        /// Gets the name of the teardown step where the exception occurred.
        /// </summary>
        public string StepName { get; private set; }
    }
}
