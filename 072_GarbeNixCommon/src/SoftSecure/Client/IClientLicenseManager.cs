/*
 * Client-side license operations: getting license details by application code, version and date,
 * deactivating by app code or by hashed key, and validating and committing license blocks.
 */
using System;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;

using GarbeNix.Common.SoftSecure;
using GarbeNix.Common.SoftSecure.Model;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.SoftSecure.Client
{


	public interface IClientLicenseManager
	{
		SoftSecureConstants Constants { get; }
		void RefreshLicense();
		void UpdateAllLicenses();
		LicenseDetails GetLicense(String appCode, FileVersion version, DateTime maintenanceDate);
		Boolean Deactivate(String appCode);
		Boolean Deactivate(HashedKey activationKey);
		/// <summary>
		/// This overload adds a nullable trial duration to the app code, version and date.
		/// </summary>
		LicenseDetails GetLicense(String appCode, FileVersion version, DateTime releaseDate, TimeSpan? trialDuration);
		/// <summary>
		/// It stays a method rather than a property because the suppression marks it as expensive.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Is an expensive operation.")]
		ReadOnlyCollection<LicenseDetails> GetAllLicenses();
        Boolean LicenseBlockIsValid(LicenseBlock block);
        void CommitNewLicenseBlock(LicenseBlock block);
        void CommitNewLicenseBlock(LicenseBlock block, String existingFilePath);
    }

}
