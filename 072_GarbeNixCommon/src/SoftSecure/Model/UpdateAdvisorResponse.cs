/*
 * Carries the advisor's outcome and a list of per-application updates, and converts them to and
 * from an encrypted Base64 string. ToXElement and FromXElement map the object to a response
 * element with a result attribute and an updates child. ToResponseString and FromResponseString
 * run that XML through StreamEncrypt and Base64 in each direction.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
	public class UpdateAdvisorResponse : IXElementSerializable
	{
		public UpdateAdvisorResponse()
		{
		}

		public UpdateAdvisorResponse(AdvisorResult result)
		{
			Result = result;
		}

		/// <summary>
		/// The sequence is copied into a new list, so later changes to the caller's collection
		/// don't reach this response. Passing updates always sets the result to Success.
		/// </summary>
		public UpdateAdvisorResponse(IEnumerable<AppUpdates> applicationsUpdates)
		{
			if (applicationsUpdates == null) { throw new ArgumentNullException("applicationsUpdates"); }

			Result = AdvisorResult.Success;
			ApplicationsUpdates = new List<AppUpdates>(applicationsUpdates);
		}

		public AdvisorResult Result { get; set; }
		
		public IList<AppUpdates> ApplicationsUpdates { get; private set; }

		public XElement ToXElement()
		{
			return new XElement(
				"response",
				Result.ToXAttribute("result"),
				ApplicationsUpdates.ToXElement("updates"));
		}

		public void FromXElement(XElement element)
		{
			element.ParseChildAttribute(
				"result",
				XAttributeParsers.Enumeration<AdvisorResult>(
					value => Result = value));					

			// A new list replaces the old one before filling, so entries from an earlier load
			// don't remain.
			ApplicationsUpdates = new List<AppUpdates>();
			element.DeserializeChildElements("updates", ApplicationsUpdates);
		}

		public string ToResponseString()
		{
			using (MemoryStream strm = new MemoryStream())
			{
				// The encrypting stream is disposed before strm.ToArray is read, so it writes out
				// anything it still holds first. ToArray still works on a closed MemoryStream.
				using (Stream encrypt = StreamEncrypt.Encrypt(strm))
				{
					this.SaveContentTo(encrypt);
				}
				
				return Convert.ToBase64String(strm.ToArray());
			}
		}

		public static UpdateAdvisorResponse FromResponseString(string request)
		{
			using (MemoryStream mStrm = new MemoryStream(Convert.FromBase64String(request)))
			{
				using (Stream decrypt = StreamEncrypt.Decrypt(mStrm))
				{
					UpdateAdvisorResponse response = new UpdateAdvisorResponse();
					response.LoadContentFrom(decrypt);
					return response;
				}
			}
		}
	}
}
