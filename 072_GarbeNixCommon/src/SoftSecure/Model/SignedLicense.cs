/*
 * Pairs a LicenseInEnvironment with an RSA signature and checks that signature against a freshly
 * computed hash of the license. Serialization writes the license as child 'el' and the signature
 * bytes as attribute 'si'.
 */
using System;
using System.Security.Cryptography;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
    public class SignedLicense : IXElementSerializable
    {
        private LicenseInEnvironment _EnvironmentLicense;
        private byte[] _Sign;
        
        public SignedLicense() {}

        /// <summary>
        /// Both arguments are required; the signature array reference is kept as passed.
        /// </summary>
        public SignedLicense(LicenseInEnvironment license, byte[] sign)
        {
            if (license == null) throw new ArgumentNullException("license");
            if (sign == null) throw new ArgumentNullException("sign");

            EnvironmentLicense = license;
            _Sign = sign;
        }

        public LicenseInEnvironment EnvironmentLicense
        {
            get { return _EnvironmentLicense; }
            private set { _EnvironmentLicense = value; }
        }

        /// <summary>
        /// The signature must have been made over this same GenerateHash output, so any change to
        /// the license after signing makes the check fail.
        /// </summary>
        public bool VerifySign(RSACryptoServiceProvider cryptoServiceProvider)
        {
            if (cryptoServiceProvider == null)
                throw new ArgumentNullException("cryptoServiceProvider");

            byte[] hash = EnvironmentLicense.GenerateHash();

            return cryptoServiceProvider.VerifyHash(hash, null, _Sign);
        }

        public XElement ToXElement()
        {
            return new XElement("sl", EnvironmentLicense.ToXElement("el"), _Sign.ToXAttribute("si"));
        }

        public void FromXElement(XElement element)
        {
            EnvironmentLicense = element.DeserializeChild("el", new LicenseInEnvironment());
            element.ParseChildAttribute("si", XAttributeParsers.ByteArray(v => _Sign = v));
        }
    }
}
