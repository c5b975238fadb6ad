namespace GarbeNix.TaskFactory.Components.Destinations.Xml
{
    /// <summary>
    /// Options for the xml conformance level
    /// </summary>
    public enum XmlConformanceLevel
    {
        /// <summary>
        /// Detect the conformance level automatically
        /// </summary>
        Auto,

        /// <summary>
        /// Well formed xml fragment
        /// </summary>
        Fragment,

        /// <summary>
        /// Well formed xml document
        /// </summary>
        Document
    }
}
