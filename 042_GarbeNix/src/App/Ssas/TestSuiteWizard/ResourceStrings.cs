// Resource accessor for the XMLA/TMSL command templates and the test queries of the SSAS actions and wizard
// (ResourceStrings.resx); the callers use it and no part declares it.
namespace App.Ssas.TestSuiteWizard
{
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// Command templates and queries, looked up from ResourceStrings.resx.
    /// </summary>
    internal static class ResourceStrings
    {
        private static readonly ResourceManager Manager = new ResourceManager("App.Ssas.TestSuiteWizard.ResourceStrings", typeof(ResourceStrings).Assembly);

        internal static CultureInfo Culture { get; set; }

        internal static string DefaultMeasureSource => Manager.GetString("DefaultMeasureSource", Culture);

        internal static string DefaultSourceTableCount => Manager.GetString("DefaultSourceTableCount", Culture);

        internal static string DimensionMemberCount => Manager.GetString("DimensionMemberCount", Culture);

        internal static string DimensionMemberExists => Manager.GetString("DimensionMemberExists", Culture);

        internal static string JsonProcessDatabase => Manager.GetString("JsonProcessDatabase", Culture);

        internal static string JsonProcessTable => Manager.GetString("JsonProcessTable", Culture);

        internal static string MeasureSourceQuery => Manager.GetString("MeasureSourceQuery", Culture);

        internal static string MeasureTargetQuery => Manager.GetString("MeasureTargetQuery", Culture);

        internal static string MeasureTargetQueryTabular1200 => Manager.GetString("MeasureTargetQueryTabular1200", Culture);

        internal static string SourceTableColumnCount => Manager.GetString("SourceTableColumnCount", Culture);

        internal static string SourceTableCount => Manager.GetString("SourceTableCount", Culture);

        internal static string XmlaProcessCube => Manager.GetString("XmlaProcessCube", Culture);

        internal static string XmlaProcessDatabase => Manager.GetString("XmlaProcessDatabase", Culture);

        internal static string XmlaProcessDimension => Manager.GetString("XmlaProcessDimension", Culture);
    }
}
