/*
 * A load warning for a stored value outside the allowed set; it carries no attempted type, so it
 * formats its own message instead of the base one that reads the type's name.
 */
using System.Globalization;

namespace GarbeNix.Common.Options
{
    public class InvalidValueLoadWarning : LoadWarning
    {
        public InvalidValueLoadWarning(string elementName, string attemptedValue, string defaultValueUsed)
            : base(elementName, null, attemptedValue, defaultValueUsed)
        {
        }

        public override LoadWarning CreateParentWarning(string elementName)
        {
            // Overridden so wrapping keeps this class and its message; "Group" over "Theme" gives
            // "Group.Theme".
            return new InvalidValueLoadWarning(elementName + "." + ElementName, AttemptedValue, DefaultValueUsed);
        }

        public override string ToString()
        {
            return string.Format(CultureInfo.CurrentCulture, Strings.InvalidValueLoadWarning_Message, AttemptedValue, ElementName, DefaultValueUsed);
        }
    }
}
