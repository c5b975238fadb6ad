using System.ComponentModel.Composition.Hosting;
using System.Linq;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Ssas.Actions;
using Xunit;

namespace GarbeNix.LegiTest.Ssas.Tests
{
    // Core's ElementManager composes every ITestElementCatalog that MEF finds exported beside it. Under Mono, MEF
    // cannot inspect the whole assembly (its WPF controls name types that Mono lacks), so the container is given the
    // catalog's type; the export and what the catalog yields are the same.
    public class ElementCatalogTests
    {
        [Fact]
        public void ExportedCatalogYieldsTheProcessActionsAndTheSsasWizard()
        {
            using (var container = new CompositionContainer(new TypeCatalog(typeof(ElementCatalog))))
            {
                var catalog = Assert.Single(container.GetExportedValues<ITestElementCatalog>());

                Assert.Equal(
                    new[] { typeof(ProcessDatabaseAction), typeof(ProcessCubeAction), typeof(ProcessDimensionAction), typeof(ProcessTableAction) },
                    catalog.TestStepFactories.Select(x => x.Create().GetType()));
                Assert.Equal(new[] { "Process Database", "Process Cube", "Process Dimension", "Process Table" }, catalog.TestStepFactories.Select(x => x.Name));
                var wizard = Assert.Single(catalog.TestSuiteWizardFactories);
                Assert.Same(SsasTestCategory.Instance, wizard.TestCategory);
                Assert.Equal("App.Ssas.TestSuiteWizard.SsasTestSuiteWizard", wizard.CreateWizard().GetType().FullName);
            }
        }
    }
}
