using System.ComponentModel.Composition.Hosting;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Categories;
using Xunit;

namespace GarbeNix.LegiTest.Ssrs.Tests
{
    // Core's ElementManager composes every ITestElementCatalog that MEF finds exported beside it. Under Mono, MEF
    // cannot inspect the whole assembly (its WPF controls name types that Mono lacks), so the container is given the
    // catalog's type; the export and what the catalog yields are the same.
    public class ElementCatalogTests
    {
        [Fact]
        public void ExportedCatalogYieldsTheExecuteReportActionAndTheSsrsWizard()
        {
            using (var container = new CompositionContainer(new TypeCatalog(typeof(ElementCatalog))))
            {
                var catalog = Assert.Single(container.GetExportedValues<ITestElementCatalog>());

                var action = Assert.Single(catalog.TestStepFactories);
                Assert.IsType<ExecuteReportAction>(action.Create());
                Assert.Equal(ExecuteReportAction.UniqueActionTypeId, action.UniqueTypeId);
                var wizard = Assert.Single(catalog.TestSuiteWizardFactories);
                Assert.Same(SsrsTestCategory.Instance, wizard.TestCategory);
                Assert.Equal("GarbeNix.LegiTest.Ssrs.SsrsTestSuiteWizard", wizard.CreateWizard().GetType().FullName);
            }
        }
    }
}
