/*
 * Defines the package-reference test asset for SSIS 2016 packages. Its constructor hands the base
 * class a display name, the SSIS 2016 package-reference id and a new SsisActionProvider, which
 * loads, runs and reads the packages, then sets the SSIS test category and an icon geometry
 * string. ElementCatalog's asset factory and Ssis2016TestSuiteWizardFactory both create it through
 * this parameterless constructor.
 */
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Ssis;

namespace GarbeNix.LegiTest.Ssis2016
{
    internal class Ssis2016PackageReferenceAsset : PackageReferenceAsset
    {
        /// <summary>
        /// Name passed to the base constructor for every new asset.
        /// </summary>
        internal const string DefaultName = "Package Reference (SSIS 2016)";

        /// <summary>
        /// Each asset gets its own SsisActionProvider, and that provider builds its own source
        /// provider, so no loaded package state is shared between assets.
        /// </summary>
        public Ssis2016PackageReferenceAsset()
            : base(DefaultName, Ssis2016PackageReferenceAssetUniqueId, new SsisActionProvider())
        {
            // Every asset points at the same shared category instance.
            TestCategory = SsisTestCategory.Instance;
            IconGeometry = @"M46.163,84.712 C43.628,84.712 41.530001,86.256001 40.605,88.292999 40.353001,88.785999 40.232,89.530001 40.232,90.642 40.419001,94.902 42.456,98.735001 46.716,98.735001 50.055,98.735001 52.153,95.707001 52.153,91.628 52.153,87.921 50.176001,84.712 46.163,84.712 z M10.622,65.319 L18.408,65.319 18.408,105.471 9.3250008,105.471 9.3250008,73.658 9.2040005,73.658 1.5440006,77.304001 0,70.262999 z M55.921358,64.222298 C56.434416,64.220883 56.876125,64.237125 57.283001,64.265999 L57.283001,71.493 C56.232,71.429 55.121,71.493 53.636,71.614 45.298,72.293 41.59,76.559 40.539002,81.250999 L40.724999,81.250999 C42.702001,79.214 45.483001,78.037 49.251001,78.037 55.986,78.037 61.664,82.796 61.664,91.135 61.664,99.103001 55.552999,105.65 46.841002,105.65 36.153,105.65 30.902,97.684002 30.902001,88.107 30.902,80.572001 33.683,74.271 38.009001,70.257001 42.023001,66.609 47.214001,64.633 53.511,64.326 54.484125,64.255125 55.261711,64.224117 55.921358,64.222298 z M70.568001,40.875999 L82.833,40.875999 82.833,53.14 70.568001,53.14 z M52.444,40.875999 L64.708,40.875999 64.708,53.14 52.444,53.14 z M27.342001,0 L78.601002,0 108,28.992001 108,89.580999 70.703999,89.580999 C70.5,86.240999 69.652,83.144001 68.264,80.423 L98.765999,80.423 98.765999,31.715 76.910999,31.715 76.910999,9.1669998 36.517,9.1669998 36.517,60.069001 C34.856,61.086 33.287,62.253 31.82,63.586 30.202,65.088 28.761,66.787 27.508,68.642 L27.508,55.72 27.342001,55.72 z";
        }
    }
}
