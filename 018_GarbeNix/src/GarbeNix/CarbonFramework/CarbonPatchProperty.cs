/*
 * Describes one change to a property set, either adding, changing or removing a value under a key,
 * and applies it while returning the patch that reverses it. Add and Change entries keep the key,
 * type name and value, while Remove entries need only the key.
 */
using System;

namespace GarbeNix.CarbonFramework
{
    public class CarbonPatchProperty
    {
        #region Private Fields
        private string _propertyKey;
        private string _typeName;
        private string _value;
        #endregion

        #region Constructors and Destructors
        /// <summary>
        /// The key is required, and null or empty throws; type name and value are not checked, and
        /// Remove entries store empty strings for both.
        /// </summary>
        internal CarbonPatchProperty(string propertyKey, string typeName, string value, CarbonPatchAction action)
        {
            if (string.IsNullOrEmpty(propertyKey))
            {
                throw new ArgumentNullException("propertyKey");
            }

            Action = action;
            PropertyKey = propertyKey;
            TypeName = typeName;
            Value = value;
        }
        #endregion

        #region Public Properties
        public CarbonPatchAction Action { get; private set; }

        public string PropertyKey
        {
            get { return _propertyKey; }
            private set { _propertyKey = value; }
        }

        public string TypeName
        {
            get { return _typeName; }
            private set { _typeName = value; }
        }

        public string Value
        {
            get { return _value; }
            private set { _value = value; }
        }
        #endregion

        #region Public Methods and Operators
        public static CarbonPatchProperty Add(ICarbonProperty property)
        {
            if (property == null)
            {
                throw new ArgumentNullException("property");
            }

            return new CarbonPatchProperty(property.PropertyKey, property.TypeName, property.Value, CarbonPatchAction.Add);
        }

        public static CarbonPatchProperty Change(ICarbonProperty property)
        {
            if (property == null)
            {
                throw new ArgumentNullException("property");
            }

            return new CarbonPatchProperty(
                property.PropertyKey, property.TypeName, property.Value, CarbonPatchAction.Change);
        }

        public static CarbonPatchProperty Remove(ICarbonProperty property)
        {
            if (property == null)
            {
                throw new ArgumentNullException("property");
            }

            return Remove(property.PropertyKey);
        }

        /// <summary>
        /// Reads the current property before writing, so the returned patch holds the old values.
        /// Change returns a Change of the old property, Add returns a Remove by key, and Remove
        /// returns an Add of the property being deleted. For any other action the set is not
        /// modified and null is returned.
        /// </summary>
        public CarbonPatchProperty ApplyTo(ICarbonPropertySet properties)
        {
            if (properties == null)
            {
                throw new ArgumentNullException("properties");
            }

            CarbonPatchProperty result = null;
            switch (Action)
            {
                case CarbonPatchAction.Change:
                    // If GetProperty yields null for this key, Change throws ArgumentNullException
                    // before Set runs, so the set stays untouched.
                    result = Change(properties.GetProperty(PropertyKey));
                    properties.Set(new CarbonProperty(PropertyKey, TypeName, Value));
                    break;
                case CarbonPatchAction.Add:
                    result = Remove(PropertyKey);
                    // Add and Change both write through Set with the patch's key, type name and
                    // value.
                    properties.Set(new CarbonProperty(PropertyKey, TypeName, Value));
                    break;
                case CarbonPatchAction.Remove:
                    // As with Change, a null from GetProperty makes Add throw before the property
                    // is removed.
                    result = Add(properties.GetProperty(PropertyKey));
                    properties.Remove(PropertyKey);
                    break;
            }

            return result;
        }
        #endregion

        #region Methods
        /// <summary>
        /// Builds the undo of an Add, where only the key matters for removal, so the type name and
        /// value are empty.
        /// </summary>
        private static CarbonPatchProperty Remove(string propertyKey)
        {
            return new CarbonPatchProperty(propertyKey, string.Empty, string.Empty, CarbonPatchAction.Remove);
        }
        #endregion
    }
}
