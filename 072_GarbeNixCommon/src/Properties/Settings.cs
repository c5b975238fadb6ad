using System;
using System.Configuration;

namespace GarbeNix.Common.Properties
{
    /// <summary>
    /// Settings of the licensing client, read from the host's appSettings. Automatic licence
    /// updates run only where "GarbeNix.EnableAutoLicenseUpdates" is "true".
    /// </summary>
    internal static class Settings
    {
        private const string EnableAutoLicenseUpdatesKey = "GarbeNix.EnableAutoLicenseUpdates";

        public static bool EnableAutoLicenseUpdates
        {
            get
            {
                bool enabled;
                return bool.TryParse(ConfigurationManager.AppSettings[EnableAutoLicenseUpdatesKey], out enabled) && enabled;
            }
        }

        /// <summary>Set once automatic licence updates have been started in this process.</summary>
        public static bool EnableAutoLicenseUpdatesUsed { get; private set; }

        public static void NotifyEnableAutoLicenseUpdatesUsed()
        {
            EnableAutoLicenseUpdatesUsed = true;
        }
    }
}
