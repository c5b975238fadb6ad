namespace GarbeNix.LegiTest.Runtime.Exceptions
{
    using System;
    using System.Runtime.Serialization;
    using System.Security.Permissions;

    /// <summary>
    /// A test group exception is the base exception type for any exception that occurs in a test group.
    /// </summary>
    [Serializable]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1032:ImplementStandardExceptionConstructors", Justification = "Not intended for general consumption.")]
    public abstract class TestGroupException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the TestGroupException class.
        /// </summary>
        /// <param name="serializationInfo">The SerializationInfo instance reference.</param>
        /// <param name="context">The StreamingContext instance reference.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2240:ImplementISerializableCorrectly", Justification = "FxCop doesn't recognize the abstract class and assumes derived classes don't implement ISerializable property/parameter/attribute.")]
        protected TestGroupException(SerializationInfo serializationInfo, StreamingContext context)
            : base(serializationInfo, context)
        {
            // Reads the value written under the same key by GetObjectData. Derived types read
            // their own keys after this.
            if (serializationInfo == null)
            {
                throw new ArgumentNullException("serializationInfo");
            }

            // The base class reads only this key, so derived data stays in the derived types.
            this.TestGroupName = serializationInfo.GetString("TestGroupName");
        }

        /// <summary>
        /// Initializes a new instance of the TestGroupException class.
        /// </summary>
        /// <param name="testGroupName">The name of the Test Group.</param>
        /// <param name="innerException">The exception that triggered this test group exception.</param>
        protected TestGroupException(string testGroupName, Exception innerException)
            : base(testGroupName, innerException)
        {
            // A group exception always wraps a cause. The inner exception is checked before the
            // group name.
            if (innerException == null)
            {
                throw new ArgumentNullException("innerException");
            }

            // Null and empty names both raise ArgumentNullException. The name also becomes the
            // base message, but the derived types shown override Message.
            if (string.IsNullOrEmpty(testGroupName))
            {
                throw new ArgumentNullException("testGroupName");
            }

            this.TestGroupName = testGroupName;
        }

        /// <summary>
        /// Derived types call this first, then add their own keys. The names must match the
        /// deserializing constructors.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("TestGroupName", this.TestGroupName);
        }

        /// <summary>
        /// Gets the name of the Test Group that caused this exception.
        /// </summary>
        public string TestGroupName { get; private set; }
    }
}
