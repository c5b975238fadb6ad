namespace GarbeNix.LegiTest.Core.Helper {
    #region Using Directives

using System;
using GarbeNix.Common.Helper;

    #endregion
    /// <summary>
    /// Contains helper functions for Enum
    /// </summary>
    public static class EnumHelper {
        /// <summary>
        /// Gets the EnumValue Friendly Name.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>Enum Friednly Name</returns>
        public static string GetEnumValueFriendlyName(this Enum value) {
            // A null value gives an empty string. Otherwise a non-blank description wins, and
            // ToString is the fallback.
            if (value == null) return string.Empty;
            string friendlyName = value.GetDescription();
            if (!string.IsNullOrWhiteSpace(friendlyName))
                return friendlyName;
            return value.ToString();
        }
    }
}
