namespace GarbeNix.TaskFactory.Components.Destinations.Xml
{
    /// <summary>
    /// Options for new line handling
    /// </summary>
    public enum XmlNewLineHandling
    {
        /// <summary>
        /// Replace new lines with spaces
        /// </summary>
        Replace,

        /// <summary>
        /// Entitize the new lines
        /// </summary>
        Entitize,

        /// <summary>
        /// Don't change the newlines
        /// </summary>
        None
    }
}
