namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    /// <summary>
    /// Output format enumeration
    /// </summary>
    public enum OutputFormatStyle
    {
        /// <summary>
        /// Formatted
        /// </summary>
        Formatted,

        /// <summary>
        /// Raw Value
        /// </summary>
        RawValue,

        /// <summary>
        /// Formula (calculated values)
        /// </summary>
        Formula
    }
}
