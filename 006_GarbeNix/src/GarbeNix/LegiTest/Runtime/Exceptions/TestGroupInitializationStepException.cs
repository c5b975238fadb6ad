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
    public class TestGroupInitializationStepException : TestGroupException
    {
        /// <summary>
        /// Initializes a new instance of the TestGroupInitializationStepException class.
        /// </summary>
        /// <param name="serializationInfo">The SerializationInfo instance reference.</param>
        /// <param name="context">The StreamingContext instance reference.</param>
        protected TestGroupInitializationStepException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        {
            // StepName is written by GetObjectData under the same key. TestGroupName has already
            // been restored by the base constructor.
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
        /// <param name="stepName">The name of the Step.</param>
        /// <param name="innerException">The exception that triggered this step exception.</param>
        public TestGroupInitializationStepException(string testGroupName, string stepName, Exception innerException)
            : base(testGroupName, innerException)
        {
            // The value is assigned before validation. Because a throw discards the instance, the
            // order does not matter.
            this.StepName = stepName;

            // Null and empty step names both raise ArgumentNullException, after the base has
            // already validated the group name and inner exception.
            if (string.IsNullOrEmpty(stepName))
            {
                throw new ArgumentNullException("stepName");
            }
        }

        /// <summary>
        /// The base values are stored first, then StepName, matching what the deserializing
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
                // This replaces the base message. Example: group G, step S gives "Group: G" and
                // "Initialization Step: S" surrounded by blank lines. The cause is available only
                // through InnerException.
                return string.Format(CultureInfo.CurrentCulture, "\n\nGroup: {0}\nInitialization Step: {1}\n\n", this.TestGroupName, this.StepName);
            }
        }

        /// <summary>
        /// Gets the name of the execution step where the exception occurred.
        /// </summary>
        public string StepName { get; private set; }
    }
}
