namespace GarbeNix.Common.SoftSecure
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using GarbeNix.Common.SoftSecure.Model;

    /// <summary>
    /// Variosu derived details about a license parsed into a structure we can query.
    /// </summary>
    public class LicenseDetails
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="LicenseDetails"/> class.
        /// </summary>
        /// <param name="issued">
        /// When this license key was issued.
        /// </param>
        /// <param name="organization">
        /// The organization associated with the key.
        /// </param>
        /// <param name="license">
        /// The license field from the license parse.
        /// </param>
        /// <param name="activationKey">
        /// The encoded license.
        /// </param>
        /// <param name="isTrial">
        /// A value indicating whether this is a trial license.
        /// </param>
        /// <param name="expiry">
        /// An expiration time for this license.
        /// </param>
        /// <param name="maintenanceExpiry">
        /// An expiration of the maintenance for this license.
        /// </param>
        public LicenseDetails(DateTime issued, Organization organization, AppLicense license, string activationKey, bool isTrial, DateTime? expiry, DateTime maintenanceExpiry)
        {
            this.MaintenanceExpiry = maintenanceExpiry;
            this.Issued = issued;

            this.Organization = organization;
            this.AppLicense = license;
            this.ActivationKey = activationKey;
            this.IsTrial = isTrial;
            this.Expiry = expiry;
        }

        /// <summary>
        /// Gets the license parsed from the key.
        /// </summary>
        public AppLicense AppLicense { get; private set; }

        /// <summary>
        /// Gets the encoded and hashed license key that unlocks a product.
        /// </summary>
        public string ActivationKey { get; private set; }

        /// <summary>
        /// Gets a value indicating whether this license represents a trial license.
        /// </summary>
        public bool IsTrial { get; private set; }

        /// <summary>
        /// Gets the expiration for trial licenses.
        /// </summary>
        public DateTime? Expiry { get; private set; }

        /// <summary>
        /// Gets the expiration for the maintenence on this license.
        /// </summary>
        public DateTime MaintenanceExpiry { get; private set; }

        /// <summary>
        /// Gets information about the organization behind this license.
        /// </summary>
        public Organization Organization { get; private set; }

        /// <summary>
        /// Gets when the key was issued.
        /// </summary>
        public DateTime Issued { get; private set; }

        /// <summary>
        /// Tries to get a boolean feature value.
        /// </summary>
        /// <param name="featureName">
        /// Feature name to look for.
        /// </param>
        /// <param name="value">
        /// The contained value.
        /// </param>
        /// <returns>
        /// True if the value was found.
        /// </returns>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "bool", Justification = "Is correct.")]
        public bool TryGetBoolFeatureValue([Localizable(false)] string featureName, out bool value)
        {
            if (this.AppLicense != null && this.AppLicense.Features != null)
            {
                var feature = this.AppLicense.Features.OfType<BoolFeature>().FirstOrDefault(f => string.Equals(f.Name, featureName, StringComparison.Ordinal));
                if (feature != null)
                {
                    value = feature.Value;
                    return true;
                }
            }

            value = false;
            return false;
        }

        /// <summary>
        /// Gets the feature value for a boolean.
        /// </summary>
        /// <param name="featureName">
        /// Feature name to get value for.
        /// </param>
        /// <param name="unlicensedValue">
        /// Value to return if this isn't a trial and the feature is missing or not licensed.
        /// </param>
        /// <param name="trialValue">
        /// Value to return if this is a trial license to a missing feature.
        /// </param>
        /// <returns>
        /// An interpreted value of the feature under the license.
        /// </returns>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "bool", Justification = "Is correct.")]
        public bool GetBoolFeatureValue([Localizable(false)] string featureName, bool unlicensedValue, bool trialValue)
        {
            bool value;
            if (this.TryGetBoolFeatureValue(featureName, out value))
            {
                return value;
            }

            return this.IsTrial ? trialValue : unlicensedValue;
        }

        /// <summary>
        /// Tries to get an integer feature value.
        /// </summary>
        /// <param name="featureName">
        /// Feature name to look for.
        /// </param>
        /// <param name="value">
        /// The contained value.
        /// </param>
        /// <returns>
        /// True if the value was found.
        /// </returns>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "int", Justification = "Is correct.")]
        public bool TryGetIntFeatureValue([Localizable(false)] string featureName, out int value)
        {
            if (this.AppLicense != null && this.AppLicense.Features != null)
            {
                var feature = this.AppLicense.Features.OfType<IntFeature>().FirstOrDefault(f => string.Equals(f.Name, featureName, StringComparison.Ordinal));
                if (feature != null)
                {
                    value = feature.Value;
                    return true;
                }
            }

            value = 0;
            return false;
        }

        /// <summary>
        /// Gets the feature value for a static integer.
        /// </summary>
        /// <param name="featureName">
        /// Feature name to test.
        /// </param>
        /// <param name="unlicensedValue">
        /// Value returned if this isn't a trial license and the feature is not licensed or is missing.
        /// </param>
        /// <param name="trialValue">
        /// Value returned if this is a trial license and the feature is not licensed or is missing.
        /// </param>
        /// <returns>
        /// Feature values for this license.
        /// </returns>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "int", Justification = "Is correct.")]
        public int GetIntFeatureValue([Localizable(false)] string featureName, int unlicensedValue, int trialValue)
        {
            int value;
            if (this.TryGetIntFeatureValue(featureName, out value))
            {
                return value;
            }

            return this.IsTrial ? trialValue : unlicensedValue;
        }

        /// <summary>
        /// Tries to get a string feature value.
        /// </summary>
        /// <param name="featureName">
        /// Feature name to look for.
        /// </param>
        /// <param name="value">
        /// The contained value.
        /// </param>
        /// <returns>
        /// True if the value was found.
        /// </returns>
        public bool TryGetStringFeatureValue([Localizable(false)] string featureName, out string value)
        {
            if (this.AppLicense != null && this.AppLicense.Features != null)
            {
                var feature = this.AppLicense.Features.OfType<StringFeature>().FirstOrDefault(f => string.Equals(f.Name, featureName, StringComparison.Ordinal));
                if (feature != null)
                {
                    value = feature.Value;
                    return true;
                }
            }

            value = null;
            return false;
        }

        /// <summary>
        /// Gets the derived static value for this feature.
        /// </summary>
        /// <param name="featureName">
        /// Feature name to retrieve in this license.
        /// </param>
        /// <param name="unlicensedValue">
        /// Value to return if this is not a trial license and the feature is not in this license.
        /// </param>
        /// <param name="trialValue">
        /// Value to return if this is a trial and the feature is not in this license.
        /// </param>
        /// <returns>
        /// The value from the key.
        /// </returns>
        public string GetStringFeatureValue([Localizable(false)] string featureName, string unlicensedValue, string trialValue)
        {
            string value;
            if (this.TryGetStringFeatureValue(featureName, out value))
            {
                return value;
            }

            return this.IsTrial ? trialValue : unlicensedValue;
        }
    }
}
