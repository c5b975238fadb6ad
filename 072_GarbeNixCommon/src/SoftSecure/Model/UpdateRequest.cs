/*
 * Holds what a client sends when asking for a license update: a hashed activation key, an
 * environment key, optional maintenance and general expiry dates, and a features hash. ToXElement
 * writes these as short attributes on a request element, and FromXElement reads them back.
 * ToRequestString and FromRequestString carry that XML through StreamEncrypt and Base64 in each
 * direction.
 */
using System;
using System.IO;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
	public class UpdateRequest : IXElementSerializable
	{
		public UpdateRequest(HashedKey activationKey, EnvironmentKey environmentKey, DateTime? maintenanceExpiry, DateTime? expiry, int featuresHash)
		{
			if (activationKey == null) { throw new ArgumentNullException("activationKey"); }
			if (environmentKey == null) { throw new ArgumentNullException("environmentKey"); }

			ActivationKey = activationKey;
			EnvironmentKey = environmentKey;
			MaintenanceExpiry = maintenanceExpiry;
			Expiry = expiry;
			FeaturesHash = featuresHash;
		}

		public UpdateRequest()
		{
		}

		public HashedKey ActivationKey { get; set; }
		public EnvironmentKey EnvironmentKey { get; set; }
		public DateTime? MaintenanceExpiry { get; set; }
		public DateTime? Expiry { get; set; }

		public int FeaturesHash { get; set; }

		/// <summary>
		/// Both keys travel as their ToString text and are rebuilt in FromXElement through their
		/// string constructors, so the two forms must stay in step for a round trip.
		/// </summary>
		public XElement ToXElement()
		{
			XElement element = new XElement(
				"request",
				ActivationKey.ToString().ToXAttribute("aKey"),
				EnvironmentKey.ToString().ToXAttribute("eKey"),
				FeaturesHash.ToXAttribute("fH")
				);

			// Null expiry dates are left out entirely, so a request with no expiry dates has only
			// aKey, eKey and fH.
			if (MaintenanceExpiry.HasValue)
			{
				element.Add(MaintenanceExpiry.Value.ToXAttribute("mExp"));
			}
			if (Expiry.HasValue)
			{
				element.Add(Expiry.Value.ToXAttribute("exp"));
			}

			return element;
		}

		public void FromXElement(XElement element)
		{
			ActivationKey = new HashedKey(element.GetChildAttributeValue("aKey"));
			EnvironmentKey = new EnvironmentKey(element.GetChildAttributeValue("eKey"));
			element.ParseChildAttribute(
				"mExp",
				XAttributeParsers.DateTime(
					value => MaintenanceExpiry = value));
			element.ParseChildAttribute(
				"exp",
				XAttributeParsers.DateTime(
					value => Expiry = value));
			element.ParseChildAttribute(
				"fH",
				XAttributeParsers.Int32(
					value => FeaturesHash = value));
		}

		public string ToRequestString()
		{
			using (MemoryStream strm = new MemoryStream())
			{
				using (Stream encrypt = StreamEncrypt.Encrypt(strm))
				{
					this.SaveContentTo(encrypt);
				}

				return Convert.ToBase64String(strm.ToArray());
			}
		}

		/// <summary>
		/// Convert.FromBase64String throws on null or non-Base64 input before any decryption
		/// starts.
		/// </summary>
		public static UpdateRequest FromRequestString(string request)
		{
			using (MemoryStream mStrm = new MemoryStream(Convert.FromBase64String(request)))
			{
				using (Stream decrypt = StreamEncrypt.Decrypt(mStrm))
				{
					UpdateRequest response = new UpdateRequest();
					response.LoadContentFrom(decrypt);
					return response;
				}
			}
		}
	}
}
