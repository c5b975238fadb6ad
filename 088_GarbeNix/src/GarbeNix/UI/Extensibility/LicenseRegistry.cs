using System;
using System.Collections.Generic;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility
{
    /// <summary>
    /// Holds the licence info providers that the plug-in loader found, for the rest of the process.
    /// </summary>
    internal static class LicenseRegistry
    {
        private static readonly object SyncRoot = new object();
        private static readonly List<ILicenseInfoProvider> Providers = new List<ILicenseInfoProvider>();

        /// <summary>Adds each provider not yet registered; loading twice registers nothing twice.</summary>
        public static void SeedLicenseInfoProviders(IEnumerable<ILicenseInfoProvider> providers)
        {
            if (providers == null)
            {
                throw new ArgumentNullException("providers");
            }

            lock (SyncRoot)
            {
                foreach (var provider in providers)
                {
                    if (provider != null && !Providers.Contains(provider))
                    {
                        Providers.Add(provider);
                    }
                }
            }
        }
    }
}
