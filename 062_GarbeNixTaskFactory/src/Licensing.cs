/*
 * Decides whether a component may run by looking up license details through the client license
 * manager. CheckLicense first asks IsInDevEnv, then loads the details with GetLicenseInfo. It
 * throws when no details exist, or when a registered license lacks the requested feature, and lets
 * trials pass. IsTrialOrNotRegistered and GetEditionName reuse the same lookup for reporting.
 */
using System;
using System.Diagnostics;
using System.Reflection;

using GarbeNix.Common.SoftSecure;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.Common.Wrappers;


namespace GarbeNix.TaskFactory
{

    public class Licensing
    {
        public Licensing()
        {

        }


        /// <summary>
        /// Upper-cases the current process name and returns false when it equals or contains one of
        /// the listed names, and true for any other host; CheckLicense goes on to the license
        /// lookup only when this returns true.
        /// </summary>
        static bool IsInDevEnv()
        {
            string name = System.Diagnostics.Process.GetCurrentProcess().ProcessName.ToUpper();
            if (name == "DTSDEBUGHOST") return false;
            if (name == "DEVENV") return false;
            if (name.Contains("GARBENIX.WORKBENCH")) return false;
            if (name.Contains("GARBENIX.SSISUNIT")) return false;
            if (name.Contains("SSISUNITTESTRUNNER")) return false;

            return true;
        }
        public  static void CheckLicense(string licenseFeature)
        {
            // Not checked inside the designer, debugger or test runners.
            if (!IsInDevEnv()) return;

           
            LicenseDetails dets = GetLicenseInfo();
            if (dets == null)
            {
                throw new Exception("TaskFactory is not registered on this machine. Please run the TaskFactory Registration Application.");
            }
            else if (dets.IsTrial)
            {
                //WE are all good.
                return;   
            }
            else
            {
                //WE ARE REGISTERED
                if ( ! dets.GetBoolFeatureValue(licenseFeature, false, false)) throw new Exception("The version of TaskFactory registered on this machine needs to be upgraded to run this component.");
            }
        }


        static LicenseDetails GetLicenseInfo()
        {
            // The client license manager is created on every lookup, before Instance is read
            // below, so each public method here runs this setup on every call.
            ClientLicenseManager.CreateInstance(new GarbeNix.Common.SoftSecure.GarbeNixSoftSecureConstants());

            DateTime dt = new DateTime(636353006220730296L, DateTimeKind.Utc);
            // Get the version of this assembly that we are running.
            FileVersionInfo fv = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);

            // Requests the TF license for this assembly's product version, passing the fixed UTC
            // timestamp above and a 14-day span; CheckLicense treats a null result as not
            // registered.
            LicenseDetails dets = ClientLicenseManager.Instance.GetLicense("TF", new FileVersion(fv.ProductVersion), dt, TimeSpan.FromDays(14));

            return dets;
        }
        public static bool IsTrialOrNotRegistered()
        {
            LicenseDetails dets = GetLicenseInfo();

            return (dets == null) || (dets.IsTrial);
        }

        public static string GetEditionName()
        {
            LicenseDetails dets = GetLicenseInfo();

            if (dets != null)
                return dets.AppLicense.EditionName;
            else
                return "Trial";
        }
    }
}
