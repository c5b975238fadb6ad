/*
 * Describes one published product version: release and maintenance version numbers, their UTC
 * dates, and the address it is downloaded from. The main constructor checks the reference
 * arguments and marks both dates as UTC. The string-URL overload converts the address and
 * delegates to the main constructor. ToXElement writes all five values as attributes of an
 * update-version element, and FromXElement reads them back by the same names.
 */
namespace GarbeNix.Common.SoftSecure.Model
{
    using System;
    using System.Xml.Linq;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Serialization;
    using GarbeNix.Common.Wrappers;

    public class UpdateVersion : IXElementSerializable
    {
        private Uri downloadUrl;
        private DateTime maintenanceDateUtc;
        private FileVersion maintenanceVersion;
        private DateTime releaseDateUtc;
        private FileVersion releaseVersion;

        public UpdateVersion()
        {
        }

        /// <summary>
        /// Both dates are value types and cannot be null, so only the three reference arguments are
        /// checked.
        /// </summary>
        public UpdateVersion(
            FileVersion releaseVersion,
            FileVersion maintenanceVersion,
            DateTime releaseDateUtc,
            DateTime maintenanceDateUtc,
            Uri downloadUrl)
        {
            if (releaseVersion == null)
            {
                throw new ArgumentNullException("releaseVersion");
            }

            if (maintenanceVersion == null)
            {
                throw new ArgumentNullException("maintenanceVersion");
            }

            if (downloadUrl == null)
            {
                throw new ArgumentNullException("downloadUrl");
            }

            this.ReleaseVersion = releaseVersion;
            this.MaintenanceVersion = maintenanceVersion;
            // SpecifyKind relabels the value without converting it. For example, 10:00 with Kind
            // Local becomes 10:00 with Kind Utc, not shifted by the local offset, so callers must
            // pass times already in UTC.
            this.ReleaseDateUtc =
                DateTime.SpecifyKind(releaseDateUtc, DateTimeKind.Utc);
            this.MaintenanceDateUtc = DateTime.SpecifyKind(
                maintenanceDateUtc, DateTimeKind.Utc);
            this.DownloadUrl = downloadUrl;
        }

        /// <summary>
        /// A null string becomes a null Uri, so the chained constructor throws
        /// ArgumentNullException for downloadUrl. A malformed string throws UriFormatException
        /// while the arguments are evaluated, before that check is reached.
        /// </summary>
        public UpdateVersion(
           FileVersion releaseVersion,
           FileVersion maintenanceVersion,
           DateTime releaseDateUtc,
           DateTime maintenanceDateUtc,
           string downloadUrl)
            : this(
                releaseVersion,
                maintenanceVersion,
                releaseDateUtc,
                maintenanceDateUtc,
                downloadUrl != null ? new Uri(downloadUrl) : null)
        {
        }

        public Uri DownloadUrl
        {
            get
            {
                return this.downloadUrl;
            }
            set
            {
                this.downloadUrl = value;
            }
        }

        /// <summary>
        /// Unlike the constructor, this setter stores the value's kind as given, so a date set here
        /// is not forced to Utc.
        /// </summary>
        public DateTime MaintenanceDateUtc
        {
            get
            {
                return this.maintenanceDateUtc;
            }
            set
            {
                this.maintenanceDateUtc = value;
            }
        }

        public FileVersion MaintenanceVersion
        {
            get
            {
                return this.maintenanceVersion;
            }
            set
            {
                this.maintenanceVersion = value;
            }
        }

        public DateTime ReleaseDateUtc
        {
            get
            {
                return this.releaseDateUtc;
            }
            set
            {
                this.releaseDateUtc = value;
            }
        }

        public FileVersion ReleaseVersion
        {
            get
            {
                return this.releaseVersion;
            }
            set
            {
                this.releaseVersion = value;
            }
        }

        public void FromXElement(XElement element)
        {
            element.ParseChildAttribute(
                "releaseVersion",
                XAttributeParsers.FileVersion(value => this.ReleaseVersion = value));

            element.ParseChildAttribute(
                "maintenanceVersion",
                XAttributeParsers.FileVersion(value => this.MaintenanceVersion = value));

            // Dates loaded here go through the setters, not SpecifyKind, so their kind is whatever
            // the parser produces.
            element.ParseChildAttribute(
                "releaseDateUtc",
                XAttributeParsers.DateTime(value => this.ReleaseDateUtc = value));

            element.ParseChildAttribute(
                "maintenanceDateUtc",
                XAttributeParsers.DateTime(value => this.MaintenanceDateUtc = value));

            // downloadUrl is read straight into a Uri rather than through ParseChildAttribute, so
            // a malformed address throws UriFormatException.
            this.DownloadUrl = new Uri(
                element.GetChildAttributeValue("downloadUrl"));
        }

        public XElement ToXElement()
        {
            // OriginalString writes back the text the Uri was built from, not a normalized form,
            // so a save-and-load round trip keeps the address as entered.
            return new XElement("update-version",
                this.ReleaseVersion.ToXAttribute("releaseVersion"),
                this.MaintenanceVersion.ToXAttribute("maintenanceVersion"),
                this.ReleaseDateUtc.ToXAttribute("releaseDateUtc"),
                this.MaintenanceDateUtc.ToXAttribute("maintenanceDateUtc"),
                this.DownloadUrl.OriginalString.ToXAttribute("downloadUrl"));
        }
    }
}
