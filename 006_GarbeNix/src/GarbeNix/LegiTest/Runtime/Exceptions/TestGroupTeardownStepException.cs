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
    public class TestGroupTeardownStepException : TestGroupException
    {
        /// <summary>
        /// Initializes a new instance of the TestGroupTeardownStepException class.
        /// </summary>
        /// <param name="serializationInfo">The SerializationInfo instance reference.</param>
        /// <param name="context">The StreamingContext instance reference.</param>
        protected TestGroupTeardownStepException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        {
            // StepName is read under the key GetObjectData writes. The group name is restored by
            // the base constructor.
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
        /// <param name="stepName">The name of the Step.</param>
        /// <param name="innerException">The exception that triggered this step exception.</param>
        public TestGroupTeardownStepException(string testGroupName, string stepName, Exception innerException)
            : base(testGroupName, innerException)
        {
            // The value is assigned before validation. A throw discards the instance, so the order
            // has no effect.
            this.StepName = stepName;

            // Null and empty step names both raise ArgumentNullException, after the base checks of
            // group name and inner exception.
            if (string.IsNullOrEmpty(stepName))
            {
                throw new ArgumentNullException("stepName");
            }
        }

        /// <summary>
        /// The base values are stored first, then StepName, matching the keys the deserializing
        /// constructor expects.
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
                // This replaces the base message. Example: group G, step S gives "Group: G" and
                // "Teardown Step: S" between blank lines. The cause is only in InnerException.
                return string.Format(CultureInfo.CurrentCulture, "\n\nGroup: {0}\nTeardown Step: {1}\n\n", this.TestGroupName, this.StepName);
            }
        }

        /// <summary>
        /// Gets the name of the teardown step where the exception occurred.
        /// </summary>
        public string StepName { get; private set; }
    }
}
