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

        private static string RunHost(string package, string packageClass, string commandSet, string commandId)
        {
            var start = new ProcessStartInfo("mono")
            {
                Arguments = string.Join(" ", Path.Combine(Root, "examples/VsHost/bin/Debug/VsHost.exe"), Path.Combine(Root, package), packageClass, commandSet, commandId),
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
            var output = RunHost("048_GarbeNixLegiTestVsExtension/src/bin/Debug/GarbeNix.LegiTest.VsExtension.dll",
                "GarbeNix.LegiTest.VsExtension.VsExtensionPackage", "02ad43f2-41d9-4f7f-b37f-25fe980674d2", "0x1002");

            Assert.Contains("SetSite returned 0x00000000", output);
            Assert.Contains("ClientLicenseManager.CreateInstance", output);
            Assert.Contains("VsExtensionPackage.RegisterCallback", output);
        }
    }
}
