namespace GarbeNix.TaskFactory.Components.Destinations.Xml
{
    /// <summary>
    /// Xml new line handling options
    /// </summary>
    public enum XmlNewLineHandling
    {
        /// <summary>
        /// Options for how line breaks in written XML are handled.
        /// </summary>
        Replace = 0,

        Entitize = 1,

        None = 2
    }
}
