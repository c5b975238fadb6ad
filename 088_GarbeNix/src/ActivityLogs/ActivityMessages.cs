using GarbeNix.UI.Properties;

namespace ActivityLogs
{
    /// <summary>
    /// The activity string table: the strings of <see cref="StringsExtended"/> (same names, same
    /// resource), under the name the activity, hotkey and dialog classes use.
    /// </summary>
    internal class ActivityMessages : StringsExtended
    {
    }
}
