using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace VsHost.Tests
{
    public class VsHostTests
    {
        private static readonly string Root = FindRoot();

        private static string FindRoot()
        {
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "examples", "VsHost")))
            {
                dir = dir.Parent;
            }
            return dir.FullName;
        }

        private const string LegiTestPackage = "048_GarbeNixLegiTestVsExtension/src/bin/Debug/GarbeNix.LegiTest.VsExtension.dll";
        private const string LegiTestPackageClass = "GarbeNix.LegiTest.VsExtension.VsExtensionPackage";
        private const string LegiTestCommands = "08adb154-5884-4c3e-95de-c39f8425e729";

        private static string RunHost(string package, string packageClass, string commandSet, string commandId)
        {
            return Run(Path.Combine(Root, package), packageClass, commandSet, commandId);
        }

        private static string Run(params string[] arguments)
        {
            var start = new ProcessStartInfo("mono")
            {
                Arguments = Path.Combine(Root, "examples/VsHost/bin/Debug/VsHost.exe") + " " + string.Join(" ", arguments),
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            using (var process = Process.Start(start))
            {
                var output = process.StandardOutput.ReadToEnd() + process.StandardError.ReadToEnd();
                process.WaitForExit();
                return output;
            }
        }

        [Fact]
        public void MasterPackageCommandOpensTheVendorSite()
        {
            var output = RunHost("022_GarbeNixCommonMasterVsExtension/src/bin/Debug/GarbeNix.Common.MasterVsExtension.dll",
                "GarbeNix.Common.MasterVsExtension.MasterVsExtensionPackage", "690b0414-1a48-40b2-853a-307a42c28450", "0x1900");

            Assert.Contains("SetSite returned 0x00000000", output);
            Assert.Contains("SVsUIShellOpenDocument.OpenStandardPreviewer(", output);
            Assert.Contains("https://www.garbenix.com", output);
        }

        [Fact]
        public void LegiTestRegisterCommandReachesTheLicenceStep()
        {
            var output = RunHost(LegiTestPackage, LegiTestPackageClass, "02ad43f2-41d9-4f7f-b37f-25fe980674d2", "0x1002");

            Assert.Contains("SetSite returned 0x00000000", output);
            Assert.Contains("ClientLicenseManager.CreateInstance", output);
            Assert.Contains("VsExtensionPackage.RegisterCallback", output);
        }

        [Fact]
        public void LegiTestPackageRegistersItsCustomToolThroughTheToolBesideIt()
        {
            // Initialize runs LegiTestToolRegistration.exe from the package's folder, which writes the custom tool
            // into the host's configuration hive; the purchase command only opens a page.
            var output = RunHost(LegiTestPackage, LegiTestPackageClass, LegiTestCommands, "4177");

            Assert.DoesNotContain("The custom tool could not be registered", output);
            Assert.Contains(@"\LegiTestCustomTool: CLSID={E8FB183B-2BE8-4B06-8144-289A27BF1843}", output, StringComparison.OrdinalIgnoreCase);
            Assert.Contains("(default)=LegiTest Generator Tool for Visual Studio", output);
            Assert.Contains("Class=GarbeNix.LegiTest.VsExtension.LegiTestCustomTool", output);
            Assert.Contains(@"\.legitest: (default)=LegiTestCustomTool", output);
        }

        [Fact]
        public void LegiTestAddSuiteCommandRunsTheItemTemplatesWizard()
        {
            var output = RunHost(LegiTestPackage, LegiTestPackageClass, LegiTestCommands, "4226");

            Assert.Contains("Solution.GetProjectItemTemplate(CSharpItemTemplate.zip, CSharp)", output);
            Assert.Contains("ItemTemplates/CSharpItemTemplate.zip, TestSuite1.legitest)", output);
            Assert.Contains("wizard call: NewItemWizard.RunStarted(DTE, ", output);
        }

        [Fact]
        public void ElementManagerBesideTheLegiTestPackageComposesItsPlugIns()
        {
            var output = Run("--elements", Path.Combine(Root, "048_GarbeNixLegiTestVsExtension/src/bin/Debug/GarbeNix.LegiTest.Core.dll"));

            Assert.Contains("[SSIS] Package test (SSIS 2016)", output);
            Assert.Contains("[SSIS] Package test (SSIS 2008)", output);
        }
    }
}
