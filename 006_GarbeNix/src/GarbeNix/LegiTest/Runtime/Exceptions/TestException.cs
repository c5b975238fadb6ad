namespace GarbeNix.LegiTest.Runtime.Exceptions
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// A test exception is the base exception type for any exception that occurs in a test of a test group.
    /// </summary>
    [Serializable]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1032:ImplementStandardExceptionConstructors", Justification = "Not intended for general consumption.")]
    public abstract class TestException : TestGroupException
    {
        /// <summary>
        /// Initializes a new instance of the TestException class.
        /// </summary>
        /// <param name="serializationInfo">The SerializationInfo instance reference.</param>
        /// <param name="context">The StreamingContext instance reference.</param>
        protected TestException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        {
            this.TestName = serializationInfo.GetString("TestName");
        }

        /// <summary>
        /// Initializes a new instance of the TestException class.
        /// </summary>
        /// <param name="testGroupName">The name of the Test Group.</param>
        /// <param name="testName">The name of the Test.</param>
        /// <param name="innerException">The exception that triggered this test exception.</param>
        protected TestException(string testGroupName, string testName, Exception innerException)
            : base(testGroupName, innerException)
        {
            if (string.IsNullOrEmpty(testName))
            {
                throw new ArgumentNullException("testName");
            }

            this.TestName = testName;
        }

        /// <summary>
        /// Writes the base values, then TestName.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("TestName", this.TestName);
        }

        /// <summary>
        /// Gets the name of the Test that caused this exception.
        /// </summary>
        public string TestName { get; private set; }
    }
}
