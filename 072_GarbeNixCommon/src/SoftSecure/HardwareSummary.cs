namespace GarbeNix.Common.SoftSecure
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Management;

    /// <summary>
    /// Summarize the hardware about a machine and provide it at a useful level for
    /// use in a license key.
    /// </summary>
    [Localizable(false)]
    public class HardwareSummary
    {
        /// <summary>
        /// Backing field for the bios info.
        /// </summary>
        private BiosInfoRecord _biosInfo;

        /// <summary>
        /// Backing field for the mac address.
        /// </summary>
        private string _macAddress;

        /// <summary>
        /// Initializes a new instance of the <see cref="HardwareSummary"/> class.
        /// </summary>
        public HardwareSummary()
        {
            this.Initialize();
        }

        /// <summary>
        /// Gets a critical subset of the bios info.
        /// </summary>
        public BiosInfoRecord BiosInfo
        {
            get { return this._biosInfo; }
            private set { this._biosInfo = value; }
        }

        /// <summary>
        /// Gets a the mac address.
        /// </summary>
        public string MacAddress
        {
            get { return this._macAddress; }
            private set { this._macAddress = value; }
        }

        /// <summary>
        /// Initialize all important hardware fields.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exceptions in the specific scopes should be squelched.")]
        private void Initialize()
        {
            this.BiosInfo = new BiosInfoRecord();

            try
            {
                using (var managementClass = new ManagementClass("Win32_BIOS"))
                using (var managementObjectCollection = managementClass.GetInstances())
                {
                    foreach (ManagementObject managementObject in managementObjectCollection)
                    {
                        this.BiosInfo.SetCharacteristics((short[])managementObject.SystemProperties["BiosCharacteristics"].Value);
                        this.BiosInfo.SerialNumber = managementObject.SystemProperties["SerialNumber"].Value.ToString();
                        break;
                    }
                }
            }
            catch (Exception)
            {
            }

            var macs = new List<string>();
            try
            {
                using (var managementClass = new ManagementClass("Win32_NetworkAdapter"))
                using (var managementObjectCollection = managementClass.GetInstances())
                {
                    foreach (ManagementObject managementObject in managementObjectCollection)
                    {
                        var mac = managementObject["MACAddress"] as string;
                        var deviceId = managementObject["PNPDeviceID"] as string;

                        var hasMac = !string.IsNullOrEmpty(mac);
                        var isMicrosoft = string.Equals(managementObject["Manufacturer"] as string, "Microsoft", StringComparison.OrdinalIgnoreCase);
                        var isEthernet = string.Equals(managementObject["AdapterType"] as string, "Ethernet 802.3", StringComparison.OrdinalIgnoreCase);
                        var isRoot = deviceId == null || deviceId.StartsWith("ROOT\\", StringComparison.OrdinalIgnoreCase);

                        if (hasMac && isEthernet && !isMicrosoft && !isRoot)
                        {
                            macs.Add(mac);
                        }
                    }
                }
            }
            catch (Exception)
            {
            }

            if (macs.Any())
            {
                // The min of the mac addresses tends to stabilize the record as best we can
                this.MacAddress = macs.OrderBy(m => m).First();
            }
        }
    }
}
