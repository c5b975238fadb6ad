/*
 * Carries what a client sends when asking for a license update: a hashed activation key, an
 * environment key, optional maintenance and license expiry dates, and a features hash.
 * ToRequestString writes the object through SaveContentTo into a StreamEncrypt stream and
 * Base64-encodes the bytes. FromRequestString reverses this by Base64-decoding, decrypting, and
 * filling a fresh instance through LoadContentFrom. ToXElement and FromXElement use the same
 * attribute names and must be changed together.
 */
namespace GarbeNix.Common.SoftSecure.Model
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Xml.Linq;
    using System.Xml.XPath;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Serialization;

    public class UpdateRequest : IXElementSerializable
    {
        private HashedKey activationKey;
        private EnvironmentKey environmentKey;
        private DateTime? expiry;
        private int featuresHash;
        private DateTime? maintenanceExpiry;

        /// <summary>
        /// Null keys are rejected because ToXElement calls ToString on both; either date may be
        /// null and is then left out of the XML.
        /// </summary>
        public UpdateRequest(
            HashedKey activationKey, EnvironmentKey environmentKey, DateTime? maintenanceExpiry, DateTime? expiry, int featuresHash)
        {
            if (activationKey == null)
            {
                throw new ArgumentNullException("activationKey");
            }

            if (environmentKey == null)
            {
                throw new ArgumentNullException("environmentKey");
            }

            this.ActivationKey = activationKey;
            this.EnvironmentKey = environmentKey;
            this.MaintenanceExpiry = maintenanceExpiry;
            this.Expiry = expiry;
            this.FeaturesHash = featuresHash;
        }

        /// <summary>
        /// Used by FromRequestString to create an empty instance before loading; both keys stay
        /// null until FromXElement runs.
        /// </summary>
        public UpdateRequest()
        {
        }

        public HashedKey ActivationKey
        {
            get
            {
                return this.activationKey;
            }
            set
            {
                this.activationKey = value;
            }
        }

        public EnvironmentKey EnvironmentKey
        {
            get
            {
                return this.environmentKey;
            }
            set
            {
                this.environmentKey = value;
            }
        }

        public DateTime? Expiry
        {
            get
            {
                return this.expiry;
            }
            set
            {
                this.expiry = value;
            }
        }

        public int FeaturesHash
        {
            get
            {
                return this.featuresHash;
            }
            set
            {
                this.featuresHash = value;
            }
        }

        public DateTime? MaintenanceExpiry
        {
            get
            {
                return this.maintenanceExpiry;
            }
            set
            {
                this.maintenanceExpiry = value;
            }
        }

        public static UpdateRequest FromRequestString(string request)
        {
            // Convert.FromBase64String throws FormatException for text that is not valid Base64
            // and ArgumentNullException for null.
            var requestBytes = Convert.FromBase64String(request);

            using (var requestStream = new MemoryStream(requestBytes))
            {
                // The nested using blocks dispose the decrypt stream before the memory stream it
                // reads from.
                using (var decryptStream = StreamEncrypt.Decrypt(requestStream))
                {
                    var model = new UpdateRequest();
                    model.LoadContentFrom(decryptStream);

                    return model;
                }
            }
        }

        public void FromXElement(XElement element)
        {
            // The two keys are read directly and wrapped in new key objects. The other three
            // values are assigned only through callbacks passed to ParseChildAttribute, so each of
            // those properties keeps its current value unless its callback runs.
            this.ActivationKey = new HashedKey(element.GetChildAttributeValue("activationKey"));
            this.EnvironmentKey = new EnvironmentKey(element.GetChildAttributeValue("environmentKey"));

            element.ParseChildAttribute(
                "maintenanceExpiry", 
                XAttributeParsers.DateTime(value => this.MaintenanceExpiry = value));
            
            element.ParseChildAttribute(
                "expiry",
                XAttributeParsers.DateTime(value => this.Expiry = value));
            
            element.ParseChildAttribute(
                "featuresHash",
                XAttributeParsers.Int32(value => this.FeaturesHash = value));
        }

        public string ToRequestString()
        {
            using (var outputStream = new MemoryStream())
            {
                // Closing the encrypt stream before ToArray lets it write any buffered final data
                // into outputStream.
                using (var encryptStream = StreamEncrypt.Encrypt(outputStream))
                {
                    this.SaveContentTo(encryptStream);
                }

                // MemoryStream.ToArray still returns the contents even if the encrypt stream
                // closed outputStream along with itself.
                return Convert.ToBase64String(outputStream.ToArray());
            }
        }

        public XElement ToXElement()
        {
            // featuresHash is always written, even when zero. ActivationKey is dereferenced
            // without a check, so an instance made with the empty constructor and never loaded
            // throws NullReferenceException here.
            var element = new XElement("update-request",
                ActivationKey.ToString().ToXAttribute("activationKey"),
                this.EnvironmentKey.ToString().ToXAttribute("environmentKey"),
                this.FeaturesHash.ToXAttribute("featuresHash"));

            // An optional date is added only when it has a value, so a null date leaves no
            // attribute rather than an empty one.
            if (this.MaintenanceExpiry != null)
            {
                element.Add(
                    this.MaintenanceExpiry.Value.ToXAttribute("maintenanceExpiry"));
            }

            if (this.Expiry != null)
            {
                element.Add(
                    this.Expiry.Value.ToXAttribute("expiry"));
            }

            return element;
        }
    }
}
