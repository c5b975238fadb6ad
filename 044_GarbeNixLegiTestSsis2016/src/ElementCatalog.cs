/*
 * Registers the SSIS 2016 elements through a MEF export as ITestElementCatalog: one
 * package-reference asset factory, one asset gatherer and one test suite wizard factory, with no
 * test step actions, assertions or test exception types. The constructor runs when composition
 * creates the catalog and throws if the SSIS 2017 source provider accepts no version from SSIS
 * 2016 on, so a failed check keeps the whole catalog out. Each property is an iterator, so every
 * enumeration builds fresh instances rather than handing out shared ones.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Management.IntegrationServices;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;

namespace GarbeNix.LegiTest.Ssis2016
{
    [System.ComponentModel.Composition.Export(typeof(ITestElementCatalog))]
    public class ElementCatalog : ITestElementCatalog
    {
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Is disposed.")]
        public ElementCatalog()
        {
            // Built only for the version check below and dropped when the constructor returns; the
            // gatherer and wizard factory each build their own provider.
            var provider = new GarbeNix.Common.Providers.Ssis2017.SsisSourceProvider(new PackageHelper());
            // The using block disposes the package at its end, which the CA2000 suppression above
            // relies on.
            using (Package pkg = new Package())
            {
                new IntegrationServices();
                // SSIS 2016 packages are read by the SSIS 2017 provider (no 2016 provider part exists);
                // a provider that accepts nothing from 2016 on would load packages of the wrong
                // version, so composition stops with an exception instead.
                if (!provider.AllowedVersions.Any(v => v >= SqlServerVersion.Ssis2016))
                {
                    // The message names the version the check required, for example Ssis2016,
                    // formatted with the invariant culture.
                    throw new InvalidOperationException(string.Format(
                        CultureInfo.InvariantCulture,
                        "Expected source provider allowed versions to contain '{0}'",
                        SqlServerVersion.Ssis2016));
                }
            }
        }

        public System.Collections.Generic.IEnumerable<IElementFactory<ITestAsset>> AssetFactories
        {
            get
            {
                // The factory keeps only the delegate, so each asset it makes is a new
                // Ssis2016PackageReferenceAsset with its own action provider.
                yield return new ElementFactory<ITestAsset>(() => new Ssis2016PackageReferenceAsset());
            }
        }

        public System.Collections.Generic.IEnumerable<ITestAssetGatherer> AssetGatherers
        {
            get
            {
                yield return new Ssis2016PackageReferenceAssetGatherer();
            }
        }

        public System.Collections.Generic.IEnumerable<IElementFactory<ITestStepAction>> TestStepFactories
        {
            // Yields nothing, so the catalog adds no test step actions of its own.
            get { yield break; }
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
                yield return new Ssis2016TestSuiteWizardFactory();
            }
        }

        public System.Collections.Generic.IEnumerable<Type> TestExceptions
        {
            get
            {
                yield break;
            }
        }
    }
}
