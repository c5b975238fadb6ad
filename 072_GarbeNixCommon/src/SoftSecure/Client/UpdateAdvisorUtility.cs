using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.SoftSecure.Model;

namespace GarbeNix.Common.SoftSecure.Client
{
    /// <summary>
    /// This class is handy for converting a list of AppUpdates to AppUpdate
    /// </summary>
    public static class UpdateAdvisorUtility
    {
        /// <summary>
        /// Translate a list of AppUpdates objects to an aggregrate list of AppUpdate which 
        /// will be easier for an indiv app to work with.
        /// </summary>
        public static IEnumerable<AppUpdate> AggregateApplicationUpdates(IList<AppUpdates> allUpdates)
        {
            // The method is an iterator, so this check only runs when the result is first
            // enumerated, not when the method is called.
            if (allUpdates == null)
            {
                throw new ArgumentNullException("allUpdates");
            }

            foreach(AppUpdates appUpdates in allUpdates)
            {
                // Only the entry whose release version equals the product's highest version
                // supplies the version shown and the licence check.
                var updatesWithReleaseVersion =
                    appUpdates.UpdatesWithVersion.FirstOrDefault(item => item.Version.ReleaseVersion == appUpdates.HighestVersion);
                // A product with no entry matching its highest version yields nothing at all, so
                // its pending items are dropped too.
                if (updatesWithReleaseVersion == null) { continue; }

                bool isLicensed = ClientLicenseManager.Instance.GetLicense(appUpdates.ApplicationCode, updatesWithReleaseVersion.Version.ReleaseVersion, updatesWithReleaseVersion.Version.MaintenanceDateUtc) != null;

                // Items from every version entry, not just the highest, are flattened into one
                // group.
                yield return new AppUpdate(
                   appUpdates.ApplicationCode,
                   appUpdates.ApplicationName,
                   updatesWithReleaseVersion.Version,
                   appUpdates.UpdatesWithVersion.SelectMany(item => item.UpdateItems), //all the updates are now in one group
                   isLicensed);
            }
        }
    }
}
