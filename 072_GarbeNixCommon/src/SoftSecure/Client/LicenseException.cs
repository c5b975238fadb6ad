using System;
using System.Runtime.Serialization;

namespace GarbeNix.Common.SoftSecure.Client
{
    /// <summary>
    /// Thrown when no valid licence is found, or a licence block cannot be used.
    /// </summary>
    [Serializable]
    public class LicenseException : Exception
    {
        public LicenseException()
            : base(Resources.LicenseException_DefaultMessage)
        {
        }

        public LicenseException(string message)
            : base(message)
        {
        }

        public LicenseException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        protected LicenseException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
