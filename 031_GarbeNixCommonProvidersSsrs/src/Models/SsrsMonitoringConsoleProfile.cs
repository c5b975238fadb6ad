using System;
using System.Globalization;
using System.Xml.Linq;
using GarbeNix.Common.Providers.Ssrs.Messages;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Providers.Ssrs.Models
{
    /// <summary>
    /// The SSRS administration tool's saved settings: the report servers, the last used servers and report
    /// database, and the dashboard thresholds. SsrsMonitoringConsoleProfileManager saves and loads it as XML.
    /// </summary>
    public class SsrsMonitoringConsoleProfile : IXElementSerializable
    {
        public WebserverCollection ReportWebServices { get; set; }

        public string LastUsedLeftWebService { get; set; }

        public string LastUsedRightWebService { get; set; }

        public ConnectToServerMessage LastUsedReportDatabase { get; set; }

        public double AverageTimeCutoff { get; set; }

        public double YellowTimePercentageThreshold { get; set; }

        public double RedTimePercentageThreshold { get; set; }

        public long YellowAverageRowsThreshold { get; set; }

        public long YellowAverageDataSizeThreshold { get; set; }

        /// <summary>The dashboard's row counts; a negative value is one never set.</summary>
        public int ActiveUsersTopSelectedValue { get; set; } = -1;

        public int FrequentReportsTopSelectedValue { get; set; } = -1;

        public int LongestRunningReportsTopSelectedValue { get; set; } = -1;

        public XElement ToXElement()
        {
            var element = new XElement("SsrsMonitoringConsoleProfile",
                new XAttribute("LastUsedLeftWebService", LastUsedLeftWebService ?? string.Empty),
                new XAttribute("LastUsedRightWebService", LastUsedRightWebService ?? string.Empty),
                new XAttribute("AverageTimeCutoff", AverageTimeCutoff.ToString(CultureInfo.InvariantCulture)),
                new XAttribute("YellowTimePercentageThreshold", YellowTimePercentageThreshold.ToString(CultureInfo.InvariantCulture)),
                new XAttribute("RedTimePercentageThreshold", RedTimePercentageThreshold.ToString(CultureInfo.InvariantCulture)),
                new XAttribute("YellowAverageRowsThreshold", YellowAverageRowsThreshold.ToString(CultureInfo.InvariantCulture)),
                new XAttribute("YellowAverageDataSizeThreshold", YellowAverageDataSizeThreshold.ToString(CultureInfo.InvariantCulture)),
                new XAttribute("ActiveUsersTopSelectedValue", ActiveUsersTopSelectedValue),
                new XAttribute("FrequentReportsTopSelectedValue", FrequentReportsTopSelectedValue),
                new XAttribute("LongestRunningReportsTopSelectedValue", LongestRunningReportsTopSelectedValue));

            if (ReportWebServices != null)
            {
                element.Add(XElement.Parse(new WebserverCollectionTypeConverter().ConvertToString(ReportWebServices)));
            }

            var database = LastUsedReportDatabase;
            if (database != null)
            {
                element.Add(new XElement("LastUsedReportDatabase",
                    new XAttribute("Server", database.Server ?? string.Empty),
                    new XAttribute("Instance", database.Instance ?? string.Empty),
                    new XAttribute("Database", database.Database ?? string.Empty),
                    new XAttribute("IsWindowsAuthentication", database.IsWindowsAuthentication),
                    new XAttribute("UserName", database.UserName ?? string.Empty),
                    new XAttribute("Password", database.Password ?? string.Empty),
                    new XAttribute("ConnectTimeoutInSeconds", database.ConnectTimeoutInSeconds)));
            }

            return element;
        }

        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            LastUsedLeftWebService = (string)element.Attribute("LastUsedLeftWebService");
            LastUsedRightWebService = (string)element.Attribute("LastUsedRightWebService");
            AverageTimeCutoff = (double?)element.Attribute("AverageTimeCutoff") ?? 0;
            YellowTimePercentageThreshold = (double?)element.Attribute("YellowTimePercentageThreshold") ?? 0;
            RedTimePercentageThreshold = (double?)element.Attribute("RedTimePercentageThreshold") ?? 0;
            YellowAverageRowsThreshold = (long?)element.Attribute("YellowAverageRowsThreshold") ?? 0;
            YellowAverageDataSizeThreshold = (long?)element.Attribute("YellowAverageDataSizeThreshold") ?? 0;
            ActiveUsersTopSelectedValue = (int?)element.Attribute("ActiveUsersTopSelectedValue") ?? -1;
            FrequentReportsTopSelectedValue = (int?)element.Attribute("FrequentReportsTopSelectedValue") ?? -1;
            LongestRunningReportsTopSelectedValue = (int?)element.Attribute("LongestRunningReportsTopSelectedValue") ?? -1;

            var webservers = element.Element("WebServerCollection");
            ReportWebServices = webservers != null
                ? (WebserverCollection)new WebserverCollectionTypeConverter().ConvertFromString(webservers.ToString(SaveOptions.DisableFormatting))
                : null;

            var database = element.Element("LastUsedReportDatabase");
            LastUsedReportDatabase = database == null ? null : new ConnectToServerMessage
            {
                Server = (string)database.Attribute("Server"),
                Instance = (string)database.Attribute("Instance"),
                Database = (string)database.Attribute("Database"),
                IsWindowsAuthentication = (bool?)database.Attribute("IsWindowsAuthentication") ?? true,
                UserName = (string)database.Attribute("UserName"),
                Password = (string)database.Attribute("Password"),
                ConnectTimeoutInSeconds = (int?)database.Attribute("ConnectTimeoutInSeconds") ?? 0
            };
        }
    }
}
