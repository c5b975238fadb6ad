/*
 * Exposes the current license and raises LicenseChanged. It validates, modifies or deactivates the
 * assembly license and checks whether a given feature is available.
 */
using System;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    public interface ILicenseInfoProvider
    {
        event EventHandler<LicenseInfoEventArgs> LicenseChanged;
        LicenseInfo CurrentLicense { get; }
        bool IsBeta { get; }
        string ProductName { get; }
        Uri PurchaseUri { get; }
        bool DeactivateAssemblyLicense(bool silent);
        bool IsFeatureAvailable(IFeature feature);
        bool ModifyAssemblyLicense();
        LicenseInfo ValidateAssemblyLicense();
    }
}
