namespace GarbeNix.Common.Providers.SsrsProviderShell
{
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    using System.IO;

    /// <summary>
    /// Wrapper for the SSRS carbon provider.
    /// </summary>
    public static class SsrsReaderExt
    {
        /// <summary>
        /// Initializes static members of the <see cref="SsrsReaderExt"/> class.
        /// </summary>
        static SsrsReaderExt()
        {
            // The static constructor runs before the first ReadRdlFile call. This makes the
            // assembly resolver and its version list ready before Report.Load needs the Reporting
            // Services assemblies.
            DependencyManager.Initialize();
        }

        /// <summary>
        /// Reads an RDL file into a CarbonObjectRoot and writes it to a temporary file.
        /// </summary>
        /// <param name="fileName">path to the RDL file.</param>
        /// <param name="reportName">The report to read.</param>
        /// <returns>Path of the temporary file holding the converted tree.</returns>
        public static string ReadRdlFile(string fileName, string reportName)
        {
            var report = Report.Load(fileName);
            // The root is a fixed "Wrapper" node tagged with the SSRS provider id. The report node
            // is its only child.
            var carbonObject = new CarbonObjectRoot("Wrapper", "Wrapper", WellKnownRegister.Providers.Ssrs.UniqueId);
            // The node name comes from the caller's argument, not from the file.
            var reportCarbonObject = new CarbonObject(reportName, report.GetType());

            carbonObject.Add(reportCarbonObject);
            ProviderExtractBase.LoadObject(report, reportCarbonObject, Models.RdlomReport.Read, null, null, new DummyReferenceResolver(), 0, 1);

            // GetTempFileName creates an empty file, and WriteAllBytes then overwrites it. Each
            // call leaves a new file behind.
            var tempFile = Path.GetTempFileName();
            File.WriteAllBytes(tempFile, CarbonWriter.ConvertTree(carbonObject));

            return tempFile;
        }
    }
}
