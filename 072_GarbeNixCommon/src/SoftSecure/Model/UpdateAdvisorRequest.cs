/*
 * Carries a list of AppDetails and converts it to and from a single Base64 request string.
 * ToRequestString serializes the object through StreamEncrypt.Encrypt into memory and
 * Base64-encodes the bytes. FromRequestString decodes the string, reads it through
 * StreamEncrypt.Decrypt and loads it into a new instance made by the private constructor.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
    public class UpdateAdvisorRequest : IXElementSerializable
    {

        private IList<AppDetails> _AppsDetails;

        /// <summary>
        /// Copies the sequence into a new list, so later changes to the source do not show here. A
        /// null sequence makes the List constructor throw.
        /// </summary>
        public UpdateAdvisorRequest(IEnumerable<AppDetails> appsDetails)
        {
            AppsDetails = new List<AppDetails>(appsDetails);
        }

        private UpdateAdvisorRequest()
        {
        }

        public IList<AppDetails> AppsDetails
        {
            get { return _AppsDetails; }
            private set { _AppsDetails = value; }
        }

        public XElement ToXElement()
        {
            return new XElement("request", AppsDetails.ToXElement("details"));
        }

        public void FromXElement(XElement element)
        {
            // A new list is made before filling, so loading again does not append to earlier
            // items.
            AppsDetails = new List<AppDetails>();
            element.DeserializeChildElements("details", AppsDetails);
        }

        public string ToRequestString()
        {
            using (MemoryStream stream = new MemoryStream())
            {
                using (Stream encryptStream = StreamEncrypt.Encrypt(stream))
                {
                    this.SaveContentTo(encryptStream, true);
                }
                // The encrypting stream is disposed before ToArray is called, and
                // MemoryStream.ToArray still works even if that disposal closed the memory stream.
                return Convert.ToBase64String(stream.ToArray());
            }
        }

        public static UpdateAdvisorRequest FromRequestString(string request)
        {
            using (MemoryStream stream = new MemoryStream(Convert.FromBase64String(request)))
            {
                using (Stream decryptStream = StreamEncrypt.Decrypt(stream))
                {
                    UpdateAdvisorRequest updateAdvisorRequest = new UpdateAdvisorRequest();
                    updateAdvisorRequest.LoadContentFrom(decryptStream, true);

                    return updateAdvisorRequest;
                }
            }
        }
    }
}
