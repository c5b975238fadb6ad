/*
 * Load warning for a value that could not be used, carrying no attempted type. Its message is
 * built from the attempted value, element path and default rather than a type name.
 */
namespace GarbeNix.Common.Options
{
    using System.Globalization;

    public class InvalidValueLoadWarning : LoadWarning
    {
        public InvalidValueLoadWarning(string elementName, string attemptedValue, string defaultValueUsed)
            : base(elementName, null, attemptedValue, defaultValueUsed)
        {
        }

        public override LoadWarning CreateParentWarning(string elementName)
        {
            // Overridden so wrapping keeps this subclass: a parent Form1 over child IncludePage
            // yields Form1/IncludePage with the same values.
            return new InvalidValueLoadWarning(elementName + "/" + ElementName, AttemptedValue, DefaultValueUsed);
        }

        public override string ToString()
        {
            return string.Format(CultureInfo.CurrentCulture, Resources.LoadWarning_ValueNotAvailable, AttemptedValue, ElementName, DefaultValueUsed);
        }
    }
}
