/*
 * Supplies the SSIS 2016 package test suite wizard, built on an SSIS 2017 source provider, an
 * SsisActionProvider and a delegate creating each package-reference asset.
 */
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.LegiTest.Ssis;

namespace GarbeNix.LegiTest.Ssis2016
{
    internal class Ssis2016TestSuiteWizardFactory : SsisTestSuiteWizardFactory
    {
        public Ssis2016TestSuiteWizardFactory()
            : base("Package test (SSIS 2016)", new GarbeNix.Common.Providers.Ssis2017.SsisSourceProvider(new PackageHelper()), new SsisActionProvider(), () => new Ssis2016PackageReferenceAsset())
        {
        }
    }
}
