/*
 * Ties a License to an environment key and a set of enforced environment fields, and computes the
 * hash that a signature is checked against. GenerateHash serializes the whole object with
 * SaveContentTo and takes a SHA-1 digest of that text. Any change in the text SaveContentTo
 * produces therefore changes the hash and makes existing signatures fail in
 * SignedLicense.VerifySign.
 */
using System;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
    public class LicenseInEnvironment : IXElementSerializable
    {
        private License _License;
        private EnforcedFields _EnforcedEnvironmentFields;
        private EnvironmentKey _EnvironmentKey;

        public LicenseInEnvironment()
        {
            License = new License();
        }

        /// <summary>
        /// License and environment key are required; the enforced-fields enum value is stored as
        /// given.
        /// </summary>
        public LicenseInEnvironment(License license, EnforcedFields enforcedEnvironmentFields, EnvironmentKey environmentKey)
        {
            if (license == null) throw new ArgumentNullException("license");
            if (environmentKey == null) throw new ArgumentNullException("environmentKey");

            License = license;
            EnforcedEnvironmentFields = enforcedEnvironmentFields;
            EnvironmentKey = environmentKey;
        }

        public License License
        {
            get { return _License; }
            set { _License = value; }
        }

        public EnforcedFields EnforcedEnvironmentFields
        {
            get { return _EnforcedEnvironmentFields; }
            set { _EnforcedEnvironmentFields = value; }
        }

        public EnvironmentKey EnvironmentKey
        {
            get { return _EnvironmentKey; }
            set { _EnvironmentKey = value; }
        }

        public byte[] GenerateHash()
        {
            string xmlDocument;
            StringBuilder stringBuilder = new StringBuilder();
            using (StringWriter stringWriter = new StringWriter(stringBuilder, CultureInfo.InvariantCulture))
            {
                this.SaveContentTo(stringWriter);
            }
            xmlDocument = stringBuilder.ToString();
            // Encoding.ASCII turns every non-ASCII character into '?', so the hash is taken over
            // that reduced text.
            byte[] arBytes = Encoding.ASCII.GetBytes(xmlDocument);

            using (MemoryStream memoryStream = new MemoryStream())
            {
                memoryStream.Write(arBytes, 0, arBytes.Length);
                // ComputeHash reads from the current position; without rewinding after Write it
                // would hash empty input.
                memoryStream.Position = 0;

                using (SHA1Managed manager = new SHA1Managed())
                {
                    return manager.ComputeHash(memoryStream);
                }
            }
        }

        /// <summary>
        /// The answer comes wholly from EnvironmentKey.DoesMatchEnforcedFields, called on the
        /// stored key with the candidate key and the stored enforced fields.
        /// </summary>
        public bool ValidInEnvironment(EnvironmentKey environmentKey)
        {
            return EnvironmentKey.DoesMatchEnforcedFields(environmentKey, EnforcedEnvironmentFields);
        }

        /// <summary>
        /// Needs EnvironmentKey set, because the parameterless constructor creates only a License.
        /// The enforced fields are written as their integer value.
        /// </summary>
        public XElement ToXElement()
        {
            return
                new XElement("lie",
                    EnvironmentKey.ToString().ToXAttribute("ek"),
                    ((int)EnforcedEnvironmentFields).ToXAttribute("eef"),
                    License.ToXElement("l"));
        }

        public void FromXElement(XElement element)
        {
            element.ParseChildAttribute("eef", XAttributeParsers.Int32(v => EnforcedEnvironmentFields = (EnforcedFields)v));

            EnvironmentKey = new EnvironmentKey(element.GetChildAttributeValue("ek"));
            License = element.DeserializeChild("l", new License());
        }
    }
}
