using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using GarbeNix.CarbonFramework.UI.ViewModel;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Wizard;
using Xunit;

namespace GarbeNix.CarbonFramework.UI.Tests
{
    /// <summary>
    /// The comparison program's folder (examples/CarbonCompare's output): the program finds its providers there by MEF
    /// (CarbonProviderSetManager.Initialize scans the application's base folder), so the wizard and the view model run
    /// in an application domain based on that folder, as in the program.
    /// </summary>
    public class ProgramFolderTests
    {
        private static T InProgramFolder<T>(Func<ProgramFolder, T> call)
        {
            var testFolder = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar);
            var programFolder = Path.GetFullPath(Path.Combine(testFolder, "..", "..", "..", "..", "examples", "CarbonCompare", "bin", Path.GetFileName(testFolder)));
            // Mono shares one file's image, with the references it has resolved, between domains: the program folder's
            // domain loads a copy of this assembly, or the other tests here would then resolve the program folder's assemblies.
            var copyFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            var copy = Path.Combine(copyFolder, Path.GetFileName(typeof(ProgramFolder).Assembly.Location));
            Directory.CreateDirectory(copyFolder);
            File.Copy(typeof(ProgramFolder).Assembly.Location, copy);
            var domain = AppDomain.CreateDomain("CarbonCompare", null, new AppDomainSetup { ApplicationBase = programFolder });
            try
            {
                return call((ProgramFolder)domain.CreateInstanceFromAndUnwrap(copy, typeof(ProgramFolder).FullName));
            }
            finally
            {
                AppDomain.Unload(domain);
                Directory.Delete(copyFolder, true);
            }
        }

        // Leaving the wizard's name page lists the source types of the providers beside the program. SSAS and SSRS are
        // not among them under Mono: their assemblies hold WPF views whose control types Mono lacks, so the scan skips them.
        [Fact]
        public void WizardListsTheSsisProvidersBesideTheProgram()
        {
            var sourceTypes = InProgramFolder(x => x.ListSourceTypes());

            Assert.Contains("SSIS 2017", sourceTypes);
            Assert.Contains("SSIS 2012", sourceTypes);
            Assert.Contains("SSIS 2008", sourceTypes);
        }

        // SSIS 2017 on both sides with a package (the package picker is a WPF dialog, so the package goes straight into
        // the provider's creation parameters); the comparison that the program starts reports, through ErrorEncountered,
        // the licence manager's refusal at the left tree's root.
        [Fact]
        public void ComparisonOfAPackageStopsAtTheTreeRootsLicenceCheck()
        {
            var error = InProgramFolder(x => x.Compare(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Compare.dtsx")));

            Assert.StartsWith(typeof(GarbeNix.CarbonFramework.Providers.CrawlerException).FullName, error);
            Assert.Contains("license manager", error);
            Assert.Contains("GarbeNix.CarbonFramework.CarbonObjectRoot..ctor", error);
        }
    }

    /// <summary>
    /// Made in the program folder's application domain.
    /// </summary>
    public sealed class ProgramFolder : MarshalByRefObject
    {
        private static IEnumerable<Control> Controls(Control parent)
        {
            return parent.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(Controls(x)));
        }

        public string[] ListSourceTypes()
        {
            string[] sourceTypes = null;
            using (var wizard = new NewCompareScenario())
            {
                wizard.Shown += (s, e) =>
                {
                    Controls(wizard).OfType<WizardControl>().Single().NextWizardPage();
                    sourceTypes = Controls(wizard).OfType<ComboBox>().SelectMany(x => x.Items.Cast<object>()).Select(x => x.ToString()).ToArray();
                    wizard.Close();
                };
                wizard.ShowDialog();
            }

            return sourceTypes;
        }

        public string Compare(string package)
        {
            CarbonProviderSetManager.Initialize();
            var entry = CarbonProviderSetManager.FindById(WellKnownRegister.Providers.Ssis2017.UniqueId);
            var manifest = new ComparisonManifest("Compare", entry.UniqueId, Parameters(entry, package), entry.UniqueId, Parameters(entry, package));
            var viewModel = new MainViewModel(manifest);
            var reported = new ManualResetEvent(false);
            Exception error = null;
            viewModel.ErrorEncountered += (s, e) =>
            {
                error = e.GetException();
                reported.Set();
            };

            viewModel.StartProcess.Execute(null);
            reported.WaitOne(TimeSpan.FromMinutes(1));
            return error == null ? null : error.ToString();
        }

        private static Common.Options.IOptionGroup Parameters(ICarbonProviderEntry entry, string package)
        {
            var parameters = entry.ExpectedCreationParameters;
            parameters.ComposedOptions<IList<FileSystemObject>>()["Packages"] = new List<FileSystemObject>
            {
                new FileSystemObject(package, Path.GetFileName(package), new FileInfo(package).Length, FileSystemObjectType.File, DateTime.Now, DateTime.Now, false)
            };
            return parameters;
        }
    }
}
