using System.Linq;
using GarbeNix.Common.Wrappers;
using Microsoft.Win32;

namespace ZenleTro
{
    /// <summary>
    /// Finds installed versions of an application in the uninstall entries of the registry.
    /// </summary>
    public static class RegistryHelper
    {
        private static readonly string[] UninstallKeys =
        {
            @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall",
            @"SOFTWARE\WOW6432Node\Microsoft\Windows\CurrentVersion\Uninstall",
        };

        /// <summary>
        /// The highest DisplayVersion among the entries whose DisplayName starts with the application name,
        /// or null when the application is not installed.
        /// </summary>
        public static InstalledApplication FindLatestVersion(string applicationName)
        {
            InstalledApplication latest = null;
            foreach (var hive in new[] { Registry.LocalMachine, Registry.CurrentUser })
            {
                foreach (var path in UninstallKeys)
                {
                    using (var uninstall = hive.OpenSubKey(path))
                    {
                        if (uninstall == null) continue;
                        foreach (var name in uninstall.GetSubKeyNames())
                        {
                            using (var entry = uninstall.OpenSubKey(name))
                            {
                                var displayName = entry?.GetValue("DisplayName") as string;
                                var displayVersion = entry?.GetValue("DisplayVersion") as string;
                                if (displayName == null || string.IsNullOrEmpty(displayVersion)
                                    || !displayName.StartsWith(applicationName, System.StringComparison.OrdinalIgnoreCase))
                                    continue;

                                if (latest == null || new FileVersion(displayVersion) > new FileVersion(latest.Version))
                                    latest = new InstalledApplication(displayName, displayVersion);
                            }
                        }
                    }
                }
            }

            return latest;
        }
    }

    /// <summary>
    /// An installed application and its version.
    /// </summary>
    public sealed class InstalledApplication
    {
        public InstalledApplication(string name, string version)
        {
            Name = name;
            Version = version;
        }

        public string Name { get; }

        public string Version { get; }
    }
}
