using System;
using System.Diagnostics.CodeAnalysis;
using System.Xml;
using GarbeNix.UI.FeatureUsageReportingService;

namespace GarbeNix.UI.Extensibility.Reporting {

   /// <summary>
   /// A class that can be used to submit usage reports to the CMS Metrics Collection system.
   /// </summary>
   [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Cms",
      Justification = "OK")]
   public class CmsReportSubmitter : IReportSubmitter {

      #region Implementation of IReportSubmitter
      /// <summary>
      /// Submits the report to the CMS Metrics Collection server.
      /// </summary>
      /// <param name="report">The report to submit.</param>
      /// <returns>True if the report was submitted, false otherwise.</returns>
      [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
          Justification = "Any failure should result in the same outcome.")]
      public bool SubmitUsageReport(UsageReport report) {
         // The null check sits outside the try, so a null report still throws instead of returning
         // false.
         if (report == null) {
            throw new ArgumentNullException("report");
         }

         try {
            var reportDoc = new XmlDocument();
            // The report is serialized with ToXElement(false) and re-read into an XmlDocument
            // node, because the proxy accepts an XmlElement.
            var node      = reportDoc.ReadNode(report.ToXElement(false).CreateReader());

            // Create our reporting proxy and submit the report.
            using (var proxy = new FeatureUsageReportingService.FeatureUsage()) {
               // A node that is not an element becomes null through the as cast and is still sent.
               return proxy.SubmitUsageReport(node as XmlElement);
            }
         } catch {
            // Every failure ends here and returns false, whether it comes from serialization,
            // proxy creation or the call itself. Nothing is rethrown or recorded.
            return false;
         }
      }
      #endregion
   }
}
