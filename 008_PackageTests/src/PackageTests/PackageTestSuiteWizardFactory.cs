/*
 * Configures the base SSIS test-suite wizard for SSIS 2008 packages with a display label, a source
 * provider, an action provider and a factory for package reference assets.
 */
namespace PackageTests
{
    using GarbeNix.Common.Providers.Ssis.Helpers;
    using GarbeNix.LegiTest.Ssis;
    using GarbeNix.LegiTest.Ssis2008;
    using SSIS2008Provider;

    internal class PackageTestSuiteWizardFactory : SsisTestSuiteWizardFactory
    {
        /// <summary>
        /// The lambda is passed instead of an instance, so the base can create a new
        /// Ssis2008PackageReferenceAsset each time it invokes it.
        /// </summary>
        public PackageTestSuiteWizardFactory()
            : base("Package test (SSIS 2008)",
                  new SsisSourceProvider(new PackageHelper()),
                  new SsisActionProvider(),
                  () => new Ssis2008PackageReferenceAsset())
        {
        }
    }
}
