/*
 * Answers an update request with a result and, when an update is needed, the new license block. It
 * uses the same XML mapping and the same encrypted Base64 transport as the request type.
 */
using System;
using System.IO;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
	public class UpdateResponse : IXElementSerializable
	{
		public UpdateResponse(UpdateResult result)
		{
			Result = result;
		}

		/// <summary>
		/// Supplying a license always sets the result to UpdateRequired. The other public
		/// constructor leaves License null.
		/// </summary>
		public UpdateResponse(LicenseBlock block)
		{
			if (block == null) { throw new ArgumentNullException("block"); }

			Result = UpdateResult.UpdateRequired;
			License = block;
		}

		/// <summary>
		/// Used for the Deserialization
		/// </summary>
		private UpdateResponse()
		{
		}

		public UpdateResult Result { get; set; }

		public LicenseBlock License { get; set; }

		public XElement ToXElement()
		{
			XElement element = new XElement(
				"response",
				Result.ToXAttribute("result"));

			// Without a license, the response element carries only the result attribute.
			if (License != null)
			{
				element.Add(this.License.ToXElement("license"));
			}

			return element;
		}

		public void FromXElement(XElement element)
		{
			element.ParseChildAttribute(
				"result",
				XAttributeParsers.Enumeration<UpdateResult>(
					value => Result = value));

			License = element.DeserializeChild("license", new LicenseBlock());
		}

		public string ToResponseString()
		{
			using (MemoryStream strm = new MemoryStream())
			{
				// Disposing the encrypting stream first lets it write out anything it still holds
				// before strm is read.
				using (Stream encrypt = StreamEncrypt.Encrypt(strm))
				{
					this.SaveContentTo(encrypt);
				}

				return Convert.ToBase64String(strm.ToArray());
			}
		}

		public static UpdateResponse FromResponseString(string request)
		{
			using (MemoryStream mStrm = new MemoryStream(Convert.FromBase64String(request)))
			{
				using (Stream decrypt = StreamEncrypt.Decrypt(mStrm))
				{
					// The private parameterless constructor is reachable here, while outside
					// callers must supply either a result or a license.
					UpdateResponse response = new UpdateResponse();
					response.LoadContentFrom(decrypt);
					return response;
				}
			}
		}
	}
}
