/*
 * Wraps one property so a view can show it as a name and value pair; both strings are read from
 * the wrapped property on every access rather than copied.
 */
using System;

namespace GarbeNix.CarbonFramework.UI.Wrappers
{
    public class CarbonPropertyNodeModel
    {
        #region Constants and Fields

        /// <summary>
        /// Equals the name of the PropertyName property below; the next constant does the same for
        /// PropertyValue.
        /// </summary>
        public const string PropertyNameString = "PropertyName";

        public const string PropertyValueString = "PropertyValue";

        private readonly ICarbonProperty _property;

        #endregion

        #region Constructors and Destructors

        public CarbonPropertyNodeModel(ICarbonProperty property)
        {
            this._property = property ?? throw new ArgumentNullException(nameof(property));
        }

        #endregion

        #region Public Properties

        public string PropertyName => _property.PropertyKey;

        public string PropertyValue => _property.Value;

        #endregion
    }
}
