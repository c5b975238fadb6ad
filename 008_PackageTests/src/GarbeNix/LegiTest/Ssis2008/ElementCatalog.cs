/*
 * Exported through MEF as an ITestElementCatalog, it offers the SSIS 2008 package reference asset
 * factory, its asset gatherer and the package test suite wizard factory, and gives empty sequences
 * for test steps, assertions and test exceptions. Each property is an iterator, so its objects are
 * created again on every enumeration. The constructor checks that an SSIS source provider allows
 * SQL Server 2008, throws InvalidOperationException if it does not, and creates and disposes a
 * runtime Package along the way.
 */
namespace GarbeNix.LegiTest.Ssis2008
{
    using System;
    using PackageTests;
    using GarbeNix.Common.Providers.Ssis.Helpers;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Core.Composition;
    using SSIS2008Provider;

    [System.ComponentModel.Composition.Export(typeof(ITestElementCatalog))]
    public class ElementCatalog : ITestElementCatalog
    {
        public System.Collections.Generic.IEnumerable<IElementFactory<ITestAsset>> AssetFactories
        {
            get
            {
                // The lambda builds a new asset each time it is invoked, rather than sharing a
                // single asset instance.
                yield return new ElementFactory<ITestAsset>(() => new Ssis2008PackageReferenceAsset());
            }
        }

        public System.Collections.Generic.IEnumerable<ITestAssetGatherer> AssetGatherers
        {
            get
            {
                yield return new Ssis2008PackageReferenceAssetGatherer();
            }
        }

        public System.Collections.Generic.IEnumerable<IElementFactory<ITestStepAction>> TestStepFactories
        {
            get
            {
                // yield break gives an empty sequence rather than null, so callers can enumerate
                // it without a null check.
                yield break;
            }
        }

        public System.Collections.Generic.IEnumerable<IElementFactory<ITestAssertion>> AssertionFactories
        {
            get
            {
                yield break;
            }
        }

        public System.Collections.Generic.IEnumerable<ITestSuiteWizardFactory> TestSuiteWizardFactories
        {
            get
            {
                yield return new PackageTestSuiteWizardFactory();
            }
        }

        public System.Collections.Generic.IEnumerable<Type> TestExceptions
        {
            get
            {
                yield break;
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification="Is disposed.")]
        public ElementCatalog()
        {
            var provider = new SsisSourceProvider(new PackageHelper());
            // The variable is declared outside the try so the finally block can reach it, and the
            // null-conditional Dispose covers a Package constructor that throws before assignment.
            global::Microsoft.SqlServer.Dts.Runtime.Package package = null;
            try
            {
                package = new global::Microsoft.SqlServer.Dts.Runtime.Package();
                if (!provider.AllowedVersions.Contains(Common.Enums.SqlServerVersion.Sql2008))
                {
                    throw new InvalidOperationException(string.Format(System.Globalization.CultureInfo.InvariantCulture, "Expected source provider allowed versions to contain '{0}'", Common.Enums.SqlServerVersion.Sql2008));
                }
            }
            finally
            {
                package?.Dispose();
            }
        }
    }
}
