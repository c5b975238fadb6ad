using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using App.Ssas.TestSuiteWizard;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Ssas.Actions;

namespace GarbeNix.LegiTest.Ssas
{
    /// <summary>
    /// Exported to MEF as ITestElementCatalog so the host discovers this catalog without a direct
    /// reference; it contributes the SSAS process actions and the SSAS test suite wizard.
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
                yield return new ElementFactory<ITestStepAction>(() => new ProcessDatabaseAction());
                yield return new ElementFactory<ITestStepAction>(() => new ProcessCubeAction());
                yield return new ElementFactory<ITestStepAction>(() => new ProcessDimensionAction());
                yield return new ElementFactory<ITestStepAction>(() => new ProcessTableAction());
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
                yield return SsasTestSuiteWizard.CreateFactory();
            }
        }

        public IEnumerable<Type> TestExceptions
        {
            get { yield break; }
        }
    }
}
