namespace GarbeNix.TaskFactory.Components.Destinations.Xml
{
    /// <summary>
    /// Xml conformance levels
    /// </summary>
    public enum XmlConformanceLevel
    {
        /// <summary>
        /// The automatic
        /// </summary>
        Auto = 0,

        /// <summary>
        /// The fragment
        /// </summary>
        Fragment = 1,

        /// <summary>
        /// The document
        /// </summary>
        Document = 2
    }
}
