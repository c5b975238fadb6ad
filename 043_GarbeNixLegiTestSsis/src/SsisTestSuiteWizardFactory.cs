using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.LegiTest.Core.Categories;
using System;

namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// Factory to create a SSIS test suite wizard.
    /// </summary>
    public abstract class SsisTestSuiteWizardFactory : TestSuiteWizardFactory
    {
        /// <summary>
        /// Creates the factory of a version-specific SSIS test suite wizard.
        /// </summary>
        protected SsisTestSuiteWizardFactory(string name, ISsisSourceProvider sourceProvider, ISsisActionProvider actionProvider, Func<PackageReferenceAsset> assetFactory)
            : base(name, SsisTestCategory.Instance, () => new SsisTestSuiteWizard(sourceProvider, actionProvider, assetFactory), SsisGeometry)
        {
        }

        /// <summary>
        /// Geometry for the SSIS icon.
        /// </summary>
		protected const string SsisGeometry = "F1M59.958,12.165C59.969,12.166,59.981,12.168,59.992,12.17L60.145,12.192C60.391,12.228 60.59,12.264 60.746,12.294 61.976,13.191 64.104,14.978 65.103,15.818L65.293,15.977C65.828,16.426,66.305,16.824,66.689,17.138L79.362,29.409C80.847,30.894 84.519,34.578 85.504,36.184 85.52,36.252 85.562,36.45 85.604,36.832L59.958,36.832z M49.083,48.832L74.167,48.832 74.167,73.916 49.083,73.916z M37.083,73.916L11.999,73.916 11.999,48.832 37.083,48.832z M37.083,111L11.999,111 11.999,85.916 37.083,85.916z M97.715,123L97.715,40.924C97.717,38.999 97.709,37.265 97.546,35.648 97.436,34.589 97.26,33.579 96.961,32.612 96.712,31.809 96.384,31.035 95.948,30.272 94.376,27.549 91.06,24.137 87.78,20.856L74.612,8.105 74.546,8.056C74.159,7.754 73.549,7.24 72.822,6.63 70.825,4.953 68.093,2.658 66.324,1.597 65.269,0.965 63.576,0.569 61.893,0.32 60.821,0.163 59.763,0 58.862,0L0,0.002 0,123z";
    }
}
