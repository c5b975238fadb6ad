/*
 * Holds the usage data for one reporting period and turns it to and from XML: start and end times
 * in UTC, the operating system name, the screen resolutions, overall usage, and per-activity and
 * per-feature catalogs keyed by Guid. Reset starts a new period from the current machine state.
 * ToXElement stamps the end time with the current time by default before it writes. FromXElement
 * overwrites the fields from a saved element. The catalog properties are set only in the
 * constructor, and deserializing or resetting fills those same objects in place, so references
 * taken from the properties stay valid.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.UI.Helper;
using AppResources = ActivityLogs;

namespace GarbeNix.UI.Extensibility.Reporting
{
    [System.ComponentModel.Localizable(false)]
    public class UsageReport : IXElementSerializable
    {
        private readonly List<ScreenResolution> m_ScreenResolutions;

        /// <summary>
        /// Keyed by activity id. Each value tracks separate running instances of that activity.
        /// </summary>
        private IKeyValueQueryStore<Guid, MultipleInstanceUsageCatalog> m_ActivityUsage;
        private IKeyValueQueryStore<Guid, FeatureUsage> m_FeatureUsage;
        private string m_OperatingSystem;
        private SingleInstanceUsageCatalog m_OverallUsage;

        /// <summary>
        /// Initializes a new instance of the <see cref="UsageReport"/> class.
        /// </summary>
        public UsageReport()
        {
            m_ScreenResolutions = new List<ScreenResolution>();

            OverallUsage = new SingleInstanceUsageCatalog();
            // Both stores use the same Guid formatter and parser pair, so the keys ToXElement
            // writes can be read back by FromXElement.
            ActivityUsage = new SerializableValueKeyValueQueryStore<Guid, MultipleInstanceUsageCatalog>(AppResources.KeyFormatters.GuidFormatter, AppResources.KeyParsers.GuidParser);
            FeatureUsage = new SerializableValueKeyValueQueryStore<Guid, FeatureUsage>(AppResources.KeyFormatters.GuidFormatter, AppResources.KeyParsers.GuidParser);
        }

        /// <summary>
        /// Gets the activity usage.
        /// </summary>
        /// <value>The activity usage.</value>
        public IKeyValueQueryStore<Guid, MultipleInstanceUsageCatalog> ActivityUsage
        {
            get { return m_ActivityUsage; }
            private set { m_ActivityUsage = value; }
        }

        /// <summary>
        /// Gets the end date in UTC time.
        /// </summary>
        public DateTime EndDateUtc { get; private set; }

        /// <summary>
        /// Gets the feature usage.
        /// </summary>
        /// <value>The feature usage.</value>
        public IKeyValueQueryStore<Guid, FeatureUsage> FeatureUsage
        {
            get { return m_FeatureUsage; }
            private set { m_FeatureUsage = value; }
        }

        /// <summary>
        /// Gets the operating system running the application.
        /// </summary>
        public string OperatingSystem
        {
            get { return m_OperatingSystem; }
            private set { m_OperatingSystem = value; }
        }

        /// <summary>
        /// Gets the application or overall usage.
        /// </summary>
        public SingleInstanceUsageCatalog OverallUsage
        {
            get { return m_OverallUsage; }
            private set { m_OverallUsage = value; }
        }

        /// <summary>
        /// Gets the enumerable of screen resolutions.
        /// </summary>
        public IEnumerable<ScreenResolution> ScreenResolutions
        {
            get { return m_ScreenResolutions; }
        }

        /// <summary>
        /// Gets the start date in UTC time.
        /// </summary>
        public DateTime StartDateUtc { get; private set; }

        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Emptied first so that after loading, the list holds only what the element's
            // ScreenResolutions child supplies.
            m_ScreenResolutions.Clear();

            // Attribute names here must match the ones ToXElement writes, or values silently keep
            // their previous state.
            element.ParseChildAttribute("startDateUtc", XAttributeParsers.DateTime(x => StartDateUtc = x));
            element.ParseChildAttribute("endDateUtc", XAttributeParsers.DateTime(x => EndDateUtc = x));
            element.StoreChildAttribute("operatingSystem", x => OperatingSystem = x);
            m_ScreenResolutions.FromXElement(element.Elements("ScreenResolutions").FirstOrDefault());

            element.DeserializeChildElement("OverallUsage", OverallUsage);
            element.DeserializeChildElement("ActivityUsage", ActivityUsage);
            element.DeserializeChildElement("FeatureUsage", FeatureUsage);
        }

        public void Reset()
        {
            // A new period starts with start and end equal. The end moves forward each time the
            // report is serialized through ToXElement().
            StartDateUtc = EndDateUtc = DateTime.UtcNow;
            // Remove the new line chars from OS name
            var os = OperatingSystemInformation.Name;
            // Assumes the name ends with a newline. A name shorter than Environment.NewLine would
            // make Substring throw. For example, "A\r\nB\r\n" becomes "A\r\nB" here, and then "A -
            // B" below.
            os = os.Substring(0, (os.Length - Environment.NewLine.Length));
            // Replace the remaining New Line chars with '-' sign so we keep the OS name in one line
            OperatingSystem = os.Replace(Environment.NewLine, " - ");

            m_ScreenResolutions.Clear();
            // One entry per screen attached at reset time, using its pixel bounds. Later display
            // changes are not seen until the next reset.
            Screen.AllScreens
                .Each(screen => m_ScreenResolutions.Add(new ScreenResolution(screen.Bounds.Width, screen.Bounds.Height)));

            // Clears in place rather than replacing, because the properties have private setters
            // used only by the constructor.
            OverallUsage.Reset();
            ActivityUsage.Clear();
            FeatureUsage.Clear();
        }

        /// <summary>
        /// This is the form IXElementSerializable callers get, so serializing this way also moves
        /// EndDateUtc to now as a side effect.
        /// </summary>
        public XElement ToXElement()
        {
            return ToXElement(true);
        }

        /// <summary>
        /// Pass false to serialize a snapshot without changing the end date.
        /// </summary>
        public XElement ToXElement(bool withEndDateModification)
        {
            if (withEndDateModification)
            {
                EndDateUtc = DateTime.UtcNow;
            }

            return new XElement("UsageReport",
                StartDateUtc.ToXAttribute("startDateUtc"),
                EndDateUtc.ToXAttribute("endDateUtc"),
                OperatingSystem.ToXAttribute("operatingSystem"),
                m_ScreenResolutions.ToXElement("ScreenResolutions"),
                OverallUsage.ToXElement("OverallUsage"),
                ActivityUsage.ToXElement("ActivityUsage"),
                FeatureUsage.ToXElement("FeatureUsage"));
        }
    }
}
