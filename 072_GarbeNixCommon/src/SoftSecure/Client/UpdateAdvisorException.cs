using System;
using System.Globalization;
using System.Runtime.Serialization;
using GarbeNix.Common.SoftSecure.Model;

namespace GarbeNix.Common.SoftSecure.Client
{
    /// <summary>Thrown when the update check is answered with a result other than success.</summary>
    [Serializable]
    public class UpdateAdvisorException : Exception
    {
        public UpdateAdvisorException(AdvisorResult result)
            : base(string.Format(CultureInfo.InvariantCulture, "The update check failed: {0}.", result))
        {
            Result = result;
        }

        protected UpdateAdvisorException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            Result = (AdvisorResult)info.GetInt32("Result");
        }

        public AdvisorResult Result { get; private set; }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("Result", (int)Result);
        }
    }
}
