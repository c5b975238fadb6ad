using System;
using System.Security.Cryptography;
using System.Text;
using GarbeNix.Common.SoftSecure;

namespace GarbeNix.Common.SoftSecure.Client
{
    /// <summary>
    /// Builds the fingerprint of this machine and user that licences are bound to: the hashes of the
    /// machine name, user name, domain and hardware id (BIOS serial number and MAC address).
    /// The legacy fingerprint takes the MAC address alone as hardware id.
    /// </summary>
    public sealed class EnvironmentInterrogator
    {
        private static readonly Lazy<EnvironmentInterrogator> instance = new Lazy<EnvironmentInterrogator>(() => new EnvironmentInterrogator());

        private readonly Lazy<HardwareSummary> hardware = new Lazy<HardwareSummary>(() => new HardwareSummary());

        private EnvironmentInterrogator()
        {
        }

        public static EnvironmentInterrogator Instance
        {
            get { return instance.Value; }
        }

        public EnvironmentKey Fingerprint
        {
            get
            {
                var serial = hardware.Value.BiosInfo == null ? null : hardware.Value.BiosInfo.SerialNumber;
                return Make((serial ?? string.Empty) + (hardware.Value.MacAddress ?? string.Empty));
            }
        }

        public EnvironmentKey LegacyFingerprint
        {
            get { return Make(hardware.Value.MacAddress ?? string.Empty); }
        }

        private static EnvironmentKey Make(string hardwareId)
        {
            return EnvironmentKey.Make(new[]
            {
                HashPart(Environment.MachineName),
                HashPart(Environment.UserName),
                HashPart(Environment.UserDomainName),
                HashPart(hardwareId)
            });
        }

        /// <summary>The first 8 hex digits of the SHA-1 of the upper-cased value (empty for none).</summary>
        private static string HashPart(string value)
        {
            using (var sha1 = SHA1.Create())
            {
                var hash = sha1.ComputeHash(Encoding.UTF8.GetBytes((value ?? string.Empty).ToUpperInvariant()));
                return BitConverter.ToString(hash, 0, 4).Replace("-", string.Empty);
            }
        }
    }
}
