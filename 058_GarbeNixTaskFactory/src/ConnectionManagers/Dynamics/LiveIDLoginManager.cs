// Stands in for the Windows Live ID (Passport) sign-in that the CRM 4.0 Live connection calls; the project's own
// class is missing and the sign-in service can't be had here. A plain stand-in: every logon is refused with the
// code's own PassportException, so the Live path ends with that error and nothing else changes.
namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    using System;

    internal sealed class LiveIDLoginManager : IDisposable
    {
        public string Logon(string userName, string password, string partner, string policy, string environment, int timeout)
        {
            throw new PassportException("The Windows Live ID sign-in service is not available.", -1);
        }

        public void GetNavigationData(string userName, string password, ref string navigationUrl, ref string navigationCredentials)
        {
        }

        public void Dispose()
        {
        }
    }
}
