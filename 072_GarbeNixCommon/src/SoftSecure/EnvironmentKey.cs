using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Security.Cryptography;




namespace GarbeNix.Common.SoftSecure
{
    /// <summary>
    /// Represents a key used to uniquely identify an environment based
    /// on user and computer identification metrics.
    /// </summary>
    public class EnvironmentKey : HashedKey
    {
        /// <summary>
        /// Both constructors require exactly four parts, in the order machine name, user name,
        /// domain, hardware id, as read by the hash properties.
        /// </summary>
        public EnvironmentKey(IEnumerable<string> parts)
            : base(parts)
        {
            this.AssertPartCount();
        }

        public EnvironmentKey(string key)
            : base(key)
        {
            this.AssertPartCount();
        }

        /// <summary>
        /// Goes through HashedKey.Make and reparses its string form, so the four-part check runs on
        /// the hashed key.
        /// </summary>
        public static EnvironmentKey Make(IEnumerable<string> parts)
        {
            HashedKey hashedKey = HashedKey.Make(parts);
            return new EnvironmentKey(hashedKey.ToString());
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "EnvironmentKey", Justification = "Is correct.")]
        protected void AssertPartCount()
        {
            if (this.Parts.Count != 4)
            {
                throw new InvalidOperationException("An EnvironmentKey must consist of exactly 4 parts");
            }
        }

        /// <summary>
        /// Each flag set in fields requires that hash to be equal. With no flags set, any key
        /// matches.
        /// </summary>
        public bool DoesMatchEnforcedFields(EnvironmentKey key, EnforcedFields fields)
        {
            if (key == null)
            {
                throw new ArgumentNullException("key");
            }

            return 
                ( ((fields & EnforcedFields.MachineName) != EnforcedFields.MachineName || MachineNameHash == key.MachineNameHash) 
                && ((fields & EnforcedFields.UserName) != EnforcedFields.UserName || UserNameHash == key.UserNameHash) 
                && ((fields & EnforcedFields.HardwareId) != EnforcedFields.HardwareId || HardwareIdHash == key.HardwareIdHash) 
                && ((fields & EnforcedFields.Domain) != EnforcedFields.Domain || DomainIdHash == key.DomainIdHash) );
        }

        public static ReadOnlyCollection<EnvironmentKey> GetUniqueEnvironments(IEnumerable<EnvironmentKey> environments, EnforcedFields fields)
        {
            if (environments == null)
            {
                throw new ArgumentNullException("environments");
            }

            List<EnvironmentKey> filtered = new List<EnvironmentKey>();
            foreach(EnvironmentKey ekey in environments)
            {
                // Keeps the first key of each group in input order. Later keys equal to a kept one
                // on every enforced field are dropped. Work grows with the square of the input
                // count.
                if (!filtered.Any(key => key.DoesMatchEnforcedFields(ekey, fields)))
                {
                    filtered.Add(ekey);
                }
            }

            return new ReadOnlyCollection<EnvironmentKey>(filtered);
        }

        /// <summary>
        /// Gets the hashed value of the DNS Host Name of the machine
        /// </summary>
        public string MachineNameHash
        {
            get { return this.Parts[0]; }
        }

        /// <summary>
        /// Gets the hashed value of the current user's name
        /// </summary>
        public string UserNameHash
        {
            get { return this.Parts[1]; }
        }

        /// <summary>
        /// Gets the hashed value of the DNS Domain Name associated with the machine
        /// </summary>
        public string DomainIdHash
        {
            get { return this.Parts[2];}
        }

        /// <summary>
        /// Gets the hashed value of the BIOS' serial number
        /// </summary>
        public string HardwareIdHash
        {
            get { return this.Parts[3]; }
        }
    }
}
