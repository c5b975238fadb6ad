/*
 * Carries the server's answer to an update request: an UpdateResult and, when an update applies,
 * the new LicenseBlock. It travels the same way as UpdateRequest. ToResponseString serializes the
 * object to XML, encrypts it with StreamEncrypt and Base64-encodes the result. FromResponseString
 * decodes in the reverse order into an instance made with the private constructor.
 */
namespace GarbeNix.Common.SoftSecure.Model
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Xml.Linq;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Serialization;

    public class UpdateResponse : IXElementSerializable
    {
        private LicenseBlock license;
        private UpdateResult result;

        /// <summary>
        /// For outcomes that carry no license; License stays null and is then left out of the XML.
        /// </summary>
        public UpdateResponse(UpdateResult result)
        {
            this.Result = result;
        }

        /// <summary>
        /// Pairs the block with UpdateRequired, so a response built this way always has both a
        /// result and a non-null license.
        /// </summary>
        public UpdateResponse(LicenseBlock block)
        {
            if (block == null)
            {
                throw new ArgumentNullException("block");
            }

            this.Result = UpdateResult.UpdateRequired;
            this.License = block;
        }

        /// <summary>
        /// Private so that only FromResponseString can create an empty instance before loading it.
        /// </summary>
        private UpdateResponse()
        {
        }

        public LicenseBlock License
        {
            get
            {
                return this.license;
            }
            set
            {
                this.license = value;
            }
        }

        public UpdateResult Result
        {
            get
            {
                return this.result;
            }
            set
            {
                this.result = value;
            }
        }

        public static UpdateResponse FromResponseString(string request)
        {
            var responseBytes = Convert.FromBase64String(request);

            using (var requestStream = new MemoryStream(responseBytes))
            {
                using (var decryptStream = StreamEncrypt.Decrypt(requestStream))
                {
                    var model = new UpdateResponse();
                    model.LoadContentFrom(decryptStream);

                    return model;
                }
            }
        }

        public void FromXElement(XElement element)
        {
            element.ParseChildAttribute(
                "result",
                XAttributeParsers.Enumeration<UpdateResult>(value => this.Result = value));

            // License is replaced on every load with whatever DeserializeChild returns,
            // overwriting any block set earlier.
            this.License = element.DeserializeChild(
                "license", new LicenseBlock());
        }

        public string ToResponseString()
        {
            using (var outputStream = new MemoryStream())
            {
                using (var encryptStream = StreamEncrypt.Encrypt(outputStream))
                {
                    this.SaveContentTo(encryptStream);
                }

                return Convert.ToBase64String(outputStream.ToArray());
            }
        }

        public XElement ToXElement()
        {
            var element = new XElement("update-response",
                this.Result.ToXAttribute("result"));

            // The license element is left out when none is set, as with responses built from a
            // result alone.
            if (this.License != null)
            {
                element.Add(
                    this.License.ToXElement("license"));
            }

            return element;
        }
    }
}
