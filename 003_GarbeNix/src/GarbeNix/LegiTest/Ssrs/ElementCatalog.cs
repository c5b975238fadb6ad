using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;

namespace GarbeNix.LegiTest.Ssrs
{
    /// <summary>
    /// Exported to MEF as ITestElementCatalog so the host discovers this catalog without a direct
    /// reference; it contributes the execute-report action and the SSRS test suite wizard.
    /// </summary>
    [Export(typeof(ITestElementCatalog))]
    public class ElementCatalog : ITestElementCatalog
    {
        public IEnumerable<IElementFactory<ITestAsset>> AssetFactories
        {
            get { yield break; }
        }

        public IEnumerable<ITestAssetGatherer> AssetGatherers
        {
            get { yield break; }
        }

        public IEnumerable<IElementFactory<ITestStepAction>> TestStepFactories
        {
            get
            {
                yield return new ElementFactory<ITestStepAction>(() => new ExecuteReportAction());
            }
        }

        public IEnumerable<IElementFactory<ITestAssertion>> AssertionFactories
        {
            get { yield break; }
        }

        public IEnumerable<ITestSuiteWizardFactory> TestSuiteWizardFactories
        {
            get
            {
                yield return SsrsTestSuiteWizard.CreateFactory();
            }
        }

        public IEnumerable<Type> TestExceptions
        {
            get { yield break; }
        }
    }
}
