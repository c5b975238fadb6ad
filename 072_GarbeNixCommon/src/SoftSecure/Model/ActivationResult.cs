/*
 * Outcomes of license activation; Success is the default zero value.
 */
namespace GarbeNix.Common.SoftSecure.Model
{
    public enum ActivationResult
    {
        Success,
        Unknown,
        GeneralFailure,
        KeyNotFound,
        BundleDoesNotIncludeActivatingApp,
        NoLicensesLeft,
        LicenseExpired,
        ServiceUnavailable,
        ChoiceAvailable
    }
}
