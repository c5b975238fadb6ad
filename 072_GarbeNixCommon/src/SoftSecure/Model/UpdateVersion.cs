/*
 * Describes the released version of a product and its newest maintenance build, with the date of
 * each and the setup download address. The members map to attributes of a version element and
 * back.
 */
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Wrappers;
using System;

namespace GarbeNix.Common.SoftSecure.Model
{
	public class UpdateVersion : IXElementSerializable
	{
		public UpdateVersion()
		{
		}

		/// <summary>
		/// The release version, maintenance version and URL are required. The dates are value types
		/// and are not checked.
		/// </summary>
		public UpdateVersion(FileVersion releaseVersion, FileVersion maintenanceVersion, DateTime releaseDateUtc, DateTime maintenanceDateUtc, Uri downloadUrl)
		{
			if (releaseVersion == null) { throw new ArgumentNullException("releaseVersion"); }
			if (maintenanceVersion == null) { throw new ArgumentNullException("maintenanceVersion"); }
			if (downloadUrl == null) { throw new ArgumentNullException("downloadUrl"); }

			ReleaseVersion = releaseVersion;
			MaintenanceVersion = maintenanceVersion;
			// SpecifyKind only relabels the value as UTC without shifting it, so 10:00 marked
			// Local stays 10:00, now marked Utc. Callers must pass times that are already in UTC.
			ReleaseDateUtc = DateTime.SpecifyKind(releaseDateUtc, DateTimeKind.Utc);
			MaintenanceDateUtc = DateTime.SpecifyKind(maintenanceDateUtc, DateTimeKind.Utc);
			DownloadUrl = downloadUrl;
		}

		/// <summary>
		/// A null string becomes a null Uri, so the main constructor throws ArgumentNullException
		/// for downloadUrl. A non-null string that is not an absolute URI makes the Uri constructor
		/// throw instead.
		/// </summary>
		public UpdateVersion(FileVersion releaseVersion, FileVersion maintenanceVersion, DateTime releaseDateUtc, DateTime maintenanceDateUtc, string downloadUrl)
			: this(releaseVersion, maintenanceVersion, releaseDateUtc, maintenanceDateUtc, downloadUrl != null ? new Uri(downloadUrl) : null)
		{ }

		/// <summary>
		/// The current release (released)
		/// </summary>
		public FileVersion ReleaseVersion { get; set; }

		/// <summary>
		/// The current version, with the latest maintenance fixes
		/// </summary>
		public FileVersion MaintenanceVersion { get; set; }

		/// <summary>
		/// The date when the <see cref="ReleaseVersion"/> has been released
		/// </summary>
		public DateTime ReleaseDateUtc { get; set; }

		/// <summary>
		/// The date when the <see cref="MaintenanceVersion"/> has been released
		/// </summary>
		public DateTime MaintenanceDateUtc { get; set; }

		/// <summary>
		/// The download url of the according setup
		/// </summary>
		public Uri DownloadUrl { get; set; }

		public XElement ToXElement()
		{
			return new XElement(
				"version",
				ReleaseVersion.ToXAttribute("releaseVersion"),
				MaintenanceVersion.ToXAttribute("maintenanceVersion"),
				ReleaseDateUtc.ToXAttribute("releaseDate"),
				MaintenanceDateUtc.ToXAttribute("maintenanceDate"),
				DownloadUrl.OriginalString.ToXAttribute("url")
			);
		}

		public void FromXElement(XElement element)
		{
			element.ParseChildAttribute(
				"releaseVersion",
				XAttributeParsers.FileVersion(
					value => ReleaseVersion = value));

			element.ParseChildAttribute(
				"maintenanceVersion",
				XAttributeParsers.FileVersion(
					value => MaintenanceVersion = value));

			element.ParseChildAttribute(
				"releaseDate",
				XAttributeParsers.DateTime(
					value => ReleaseDateUtc = value));

			element.ParseChildAttribute(
				"maintenanceDate",
				XAttributeParsers.DateTime(
					value => MaintenanceDateUtc = value));
			
			// The URL is read as a plain string and passed to the Uri constructor, so a missing or
			// relative value fails here rather than through an attribute parser.
			DownloadUrl = new Uri(element.GetChildAttributeValue("url"));
		}
	}
}
