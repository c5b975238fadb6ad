/*
 * Holds the outcome of a license check: validity, trial status and message.
 */
namespace GarbeNix.DataGeneration.Models
{
  internal sealed class DataGenerationLicenseValidationResponse
  {
    internal bool IsLicenseValid { get; set; }

    internal bool IsTrial { get; set; }

    internal string LicenseMessage { get; set; }
  }
}
