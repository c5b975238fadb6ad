using System;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;
using Xunit;

public class UpdaterConsoleTests
{
    private static string Run(string arguments)
    {
        var exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZenleTro.exe");
        var start = new ProcessStartInfo("mono", "\"" + exe + "\" " + arguments)
        {
            UseShellExecute = false,
            RedirectStandardOutput = true,
            RedirectStandardInput = true,
            WorkingDirectory = Path.GetDirectoryName(exe),
        };
        using (var process = Process.Start(start))
        {
            var output = process.StandardOutput.ReadToEnd();
            Assert.True(process.WaitForExit(60000));
            return output;
        }
    }

    [Fact]
    public void UnknownProductCodeIsNotSupported()
    {
        Assert.Contains("The Product code 'NOPE' is not supported by the GarbeNix Updater", Run("--productcode=NOPE"));
    }

    [Fact]
    public void InstalledVersionIsFoundAndADownloadPathIsNoLicenceKey()
    {
        const string key = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\ZenleTroTest";
        using (var entry = Registry.CurrentUser.CreateSubKey(key + "1"))
        {
            entry.SetValue("DisplayName", "GarbeNix LegiTest 2.0");
            entry.SetValue("DisplayVersion", "2.0.10.0");
        }
        using (var entry = Registry.CurrentUser.CreateSubKey(key + "2"))
        {
            entry.SetValue("DisplayName", "GarbeNix LegiTest 2.0");
            entry.SetValue("DisplayVersion", "2.0.9.0");
        }
        try
        {
            var output = Run("--productcode=LT --downloadpath=" + Path.GetTempPath());
            Assert.DoesNotContain("Installation of GarbeNix LegiTest not found.", output);
            Assert.Contains("license manager", output);
            Assert.DoesNotContain("Checking for an update", output);
        }
        finally
        {
            Registry.CurrentUser.DeleteSubKeyTree(key + "1");
            Registry.CurrentUser.DeleteSubKeyTree(key + "2");
        }
    }

    [Fact]
    public void LicenceCheckRefusesWithoutAKey()
    {
        var output = Run("--productcode=TF");
        Assert.Contains("Installation of GarbeNix TaskFactory not found.", output);
        Assert.Contains("license manager", output);
        Assert.DoesNotContain("Checking for an update", output);
    }
}
