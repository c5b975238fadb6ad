/*
 * Records an owned bundle: its id, quantity, activation key, optional expiry, maintenance expiry
 * and the Bundle itself, and maps them to an 'ob' element. The constructors mark both dates as
 * UTC. GetFeaturesHash folds the hash codes of every feature in the bundle's app licenses into one
 * number.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
    public class OwnedBundle : IXElementSerializable
    {
        private int _Id;
        private HashedKey _ActivationKey;
        private DateTime? _Expiry;
        private int _Quantity;
        private Bundle _Bundle;
        private DateTime _MaintenanceExpiry;

        public OwnedBundle() { }

        /// <summary>
        /// Uses an empty Bundle in place of a supplied one.
        /// </summary>
        public OwnedBundle(int id, int quantity, HashedKey activationKey, DateTime maintenanceExpiry, DateTime? expiry)
            : this(id, new Bundle(), quantity, activationKey, maintenanceExpiry, expiry) { }

        public OwnedBundle(int id, Bundle bundle, int quantity, HashedKey activationKey, DateTime maintenanceExpiry, DateTime? expiry)
        {
            if (bundle == null) throw new ArgumentNullException("bundle");
            if (activationKey == null) throw new ArgumentNullException("activationKey");

            Id = id;
            Bundle = bundle;
            Quantity = quantity;
            ActivationKey = activationKey;
            // SpecifyKind only relabels the value as Utc without shifting the clock, so a local
            // 10:00 stays 10:00. A null expiry stays null.
            Expiry = expiry == null ? (DateTime?)null : DateTime.SpecifyKind(expiry.Value, DateTimeKind.Utc);
            MaintenanceExpiry = DateTime.SpecifyKind(maintenanceExpiry, DateTimeKind.Utc);
        }

        public int Id
        {
            get { return _Id; }
            set { _Id = value; }
        }

        public HashedKey ActivationKey
        {
            get { return _ActivationKey; }
            set { _ActivationKey = value; }
        }

        public DateTime? Expiry
        {
            get { return _Expiry; }
            set { _Expiry = value; }
        }

        public int Quantity
        {
            get { return _Quantity; }
            set { _Quantity = value; }
        }

        public Bundle Bundle
        {
            get { return _Bundle; }
            set { _Bundle = value; }
        }

        public DateTime MaintenanceExpiry
        {
            get { return _MaintenanceExpiry; }
            set { _MaintenanceExpiry = value; }
        }

        public XElement ToXElement()
        {
            XElement element =
                new XElement("ob",
                    Id.ToXAttribute("id"),
                    Quantity.ToXAttribute("q"),
                    ActivationKey.ToString().ToXAttribute("ak"),
                    MaintenanceExpiry.ToXAttribute("me"),
                    Bundle.ToXElement("bn"));

            // The 'e' attribute is written only when an expiry exists, so the XML has no separate
            // form for "no expiry".
            if (Expiry.HasValue)
                element.Add(Expiry.Value.ToXAttribute("e"));

            return element;
        }

        /// <summary>
        /// Unlike the constructor, this method assigns dates as the parser returns them, without
        /// calling SpecifyKind.
        /// </summary>
        public void FromXElement(XElement element)
        {
            element.ParseChildAttribute("id", XAttributeParsers.Int32(v => Id = v));
            element.ParseChildAttribute("q", XAttributeParsers.Int32(v => Quantity = v));
            element.ParseChildAttribute("me", XAttributeParsers.DateTime(v => MaintenanceExpiry = v));
            element.ParseChildAttribute("e", XAttributeParsers.DateTime(v => Expiry = v));
            ActivationKey = new HashedKey(element.GetChildAttributeValue("ak"));

            Bundle = element.DeserializeChild("bn", new Bundle());
        }

        /// <summary>
        /// XOR makes the result independent of feature order and gives 0 when there are no
        /// features. Hash codes 5 and 3 give 6, while two equal hash codes cancel to 0.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate",
            Justification = "Not appropriate.")]
        public int GetFeaturesHash()
        {
            return (Bundle.AppLicenses.SelectMany(app => app.Features).Aggregate(0, (a, f) => a ^ f.GetHashCode()));
        }
    }
}
