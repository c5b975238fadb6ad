namespace GarbeNix.LegiTest.Runtime.Exceptions
{
    using System;
    using System.Globalization;
    using System.Runtime.Serialization;
    using System.Security.Permissions;

    /// <summary>
    /// Thrown when an assertion is encountered
    /// </summary>
    [Serializable]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1032:ImplementStandardExceptionConstructors", Justification = "Not intended for general consumption.")]
    public class TestAssertionException : TestException
    {
        /// <summary>
        /// Initializes a new instance of the TestAssertionException class.
        /// </summary>
        /// <param name="serializationInfo">The SerializationInfo instance reference.</param>
        /// <param name="context">The StreamingContext reference.</param>
        protected TestAssertionException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        {
            // AssertionName is restored from the key GetObjectData writes. The group and test
            // values come back through the base constructor.
            if (serializationInfo == null)
            {
                throw new ArgumentNullException("serializationInfo");
            }

            this.AssertionName = serializationInfo.GetString("AssertionName");
        }

        /// <summary>
        /// Initializes a new instance of the TestAssertionException class.
        /// </summary>
        /// <param name="testGroupName">The name of the Test Group.</param>
        /// <param name="testName">The name of the Test.</param>
        /// <param name="assertionName">The name of the Step.</param>
        /// <param name="innerException">The exception triggered the assertion to go in to a fault state.</param>
        public TestAssertionException(string testGroupName, string testName, string assertionName, Exception innerException)
            : base(testGroupName, testName, innerException)
        {
            // The value is assigned before validation. A throw discards the instance, so the order
            // has no effect.
            this.AssertionName = assertionName;

            // Null and empty assertion names both raise ArgumentNullException, after the base
            // constructor's own checks.
            if (string.IsNullOrEmpty(assertionName))
            {
                throw new ArgumentNullException("assertionName");
            }
        }

        /// <summary>
        /// The base data is stored first, then AssertionName, under the key the deserializing
        /// constructor expects.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("AssertionName", this.AssertionName);
        }

        /// <summary>
        /// Gets the message describing the exception.
        /// </summary>
        public override string Message
        {
            get
            {
                // This replaces the base message. Example: group G, test T, assertion A gives
                // "Group: G", "Test: T", "Assertion: A" surrounded by blank lines. The failing
                // cause is only in InnerException.
                return string.Format(CultureInfo.CurrentCulture, "\n\nGroup: {0}\nTest: {1}\nAssertion: {2}\n\n", this.TestGroupName, this.TestName, this.AssertionName);
            }
        }

        /// <summary>
        /// Gets the name of the assertion where the exception occurred.
        /// </summary>
        public string AssertionName { get; private set; }
    }
}
