/*
 * Holds the fixed strings for the timezone conversion transform: an assembly-qualified UI type
 * name, an embedded icon resource name, display text, and key names for its properties.
 */
namespace GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion
{
    public class Constants
    {
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.TimezoneConversion.TimezoneConversionUI,GarbeNix.TaskFactory.Components120.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39";
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.TimeZoneConversion.ico";
        public const string DisplayName = "TF Timezone Conversion Transform";
        public const string Description = "The Timezone Conversion Transform converts a date between two timezones using the tzdatabase";

        /// <summary>
        /// Lookups by these keys compare the string values, and the values do not always match the
        /// constant names (Timezone versus TimeZone, ID versus Id), so copy the value when
        /// matching.
        /// </summary>
        public const string OriginalTimeZoneSource = "OriginalTimezoneSource";
        public const string OriginalTimeZoneValue  = "OriginalTimeZoneValue";
        public const string ConvertedTimeZoneSource = "ConvertedTimezoneSource";
        public const string ConvertedTimeZoneValue = "ConvertedTimeZoneValue";
        public const string IsOutput = "IsOutput";
        public const string SourceColumnId = "SourceColumnID";
        public const string TimeZoneDbPath = "TimeZone Database Path";

    }
}
