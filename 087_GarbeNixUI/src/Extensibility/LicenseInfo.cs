using System;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility
{
	/// <summary>
	/// Provides information about a license.
	/// </summary>
	public class LicenseInfo
	{
		/// <summary>
		/// <para>
		/// Gets the default license information. This just indicates that there is no license making the functionality trial mode.
		/// </para>
		/// </summary>
		public static LicenseInfo Default
		{
			get
			{
				// A new instance is built on every call, so Default is never reference-equal to
				// another Default. There is no provider, and neither trial nor activated is set.
				return new LicenseInfo("Unknown", "Unknown", string.Empty, string.Empty, false, false, null, null, null);
			}
		}

		private string edition;
		/// <summary>
		/// Gets the product edition.
		/// </summary>
		public string Edition
		{
			get { return edition; }
			private set { edition = value; }
		}
		/// <summary>
		/// Gets a value indicating activation status.
		/// </summary>
		/// <value>The activation status.</value>
		public bool IsActivated
		{
			get; private set;
		}
		/// <summary>
		/// Gets a value indicating trial status.
		/// </summary>
		/// <value>The trial status.</value>
		public bool IsTrial { get; private set; }
		/// <summary>
		/// Gets the license expiry date.
		/// </summary>
		/// <value>The license expiry date.</value>
		public DateTime? LicenseExpiry
		{
			get; private set;
		}
		/// <summary>
		/// Gets the maintenance expiry date.
		/// </summary>
		/// <value>The maintenance expiry date.</value>
		public DateTime? MaintenanceExpiry
		{
			get; private set;
		}
		private string productName;
		/// <summary>
		/// Gets the product name.
		/// </summary>
		public string ProductName
		{
			get { return productName; }
			private set { productName = value; }
		}
        /// <summary>
        /// Gets the provider referencing this license.
        /// </summary>
        /// <value>The provider.</value>
		public ILicenseInfoProvider Provider
		{
			get { return provider; }
			private set { provider = value; }
		}
		private string registeredTo;
		/// <summary>
		/// Gets to whom the license is registered.
		/// </summary>
		public string RegisteredTo
		{
			get { return registeredTo; }
			private set { registeredTo = value; }
		}
		private string serial;
		/// <summary>
		/// This is the backing field for Provider; it is declared here but belongs with the
		/// property above.
		/// </summary>
		private ILicenseInfoProvider provider;
		/// <summary>
		/// Gets the license serial number.
		/// </summary>
		public string SerialNumber
		{
			get { return serial; }
			private set { serial = value; }
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="LicenseInfo"/> class.
		/// </summary>
		/// <param name="productName">Name of the product.</param>
		/// <param name="edition">The edition.</param>
		/// <param name="serialNumber">The serial.</param>
		/// <param name="registeredTo">The registered to.</param>
		/// <param name="isTrial">if set to <c>true</c> [is trial].</param>
		/// <param name="isActivated">if set to <c>true</c> [is activated].</param>
		/// <param name="maintenanceExpiry">The maintenance expiry.</param>
		/// <param name="licenseExpiry">The license expiry.</param>
		/// <param name="provider">The provider.</param>
		public LicenseInfo(string productName, string edition, string serialNumber, string registeredTo, bool isTrial, bool isActivated, DateTime? maintenanceExpiry, DateTime? licenseExpiry, ILicenseInfoProvider provider)
		{
			// All values are set only in this constructor, so an instance never changes after it
			// is built. Null dates mean no expiry was supplied.
			this.Provider = provider;
			this.IsActivated = isActivated;
			this.MaintenanceExpiry = maintenanceExpiry;
			this.LicenseExpiry = licenseExpiry;
			this.IsTrial = isTrial;
			this.RegisteredTo = registeredTo;
			this.SerialNumber = serialNumber;
			this.Edition = edition;
			this.ProductName = productName;
		}
	}

	/// <summary>
	/// Provides data about a given license, usually passed in an event.
	/// </summary>
	public class LicenseInfoEventArgs : EventArgs
	{
		private LicenseInfo licenseInfo;
		/// <summary>
		/// Gets the license information.
		/// </summary>
		public LicenseInfo LicenseInfo
		{
			get { return licenseInfo; }
			private set { licenseInfo = value; }
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="LicenseInfoEventArgs"/> class.
		/// </summary>
		/// <param name="licenseInfo">The license information.</param>
		public LicenseInfoEventArgs(LicenseInfo licenseInfo)
		{
			// A null license info is accepted as is; no check is made.
			this.LicenseInfo = licenseInfo;
		}
	}
}
