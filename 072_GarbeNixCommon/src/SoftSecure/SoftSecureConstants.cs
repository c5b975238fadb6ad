/*
 * Abstract configuration that each product supplies: account and app service endpoints, client
 * credentials and licence secrets. It also derives byte arrays from LicenseBlockPassword and
 * caches them per instance.
 */
using System;

namespace GarbeNix.Common.SoftSecure
{
  public abstract class SoftSecureConstants
  {
    private byte[] licenseBlockSaltBytes;
    private byte[] licenseBlockPasswordBytes;

    protected SoftSecureConstants()
    { }

    public abstract Uri AccountServicesUrl { get; }
    public abstract string AccountServicesClientId { get; }
    public abstract string AccountServicesClientSecret { get; }
    public abstract string AccountServicesScopeId { get; }

    public abstract Uri AppServicesUrl { get; }

    public abstract string LicenseBlockPassword { get; }
    public abstract string LicenseBlockSalt { get; }
    public abstract string LicensePublicKeyXml { get; }

    public byte[] GetLicenseBlockSaltBytes()
    {
      // Computed on the first call and cached after that. 128 bits gives 16 bytes, derived with
      // 1105 iterations.
      return licenseBlockSaltBytes = licenseBlockSaltBytes ?? Uniques.Get(LicenseBlockPassword, 128, 1105);
    }
    public byte[] GetLicenseBlockPasswordBytes()
    {
      // Same source as the salt bytes, but with 1235 iterations, so the two arrays differ.
      return licenseBlockPasswordBytes = licenseBlockPasswordBytes ?? Uniques.Get(LicenseBlockPassword, 128, 1235);
    }
  }
}
