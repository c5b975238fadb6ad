namespace GarbeNix.TaskFactory.Components.Destinations.Rest
{
    /// <summary>
    /// Replacement encodings
    /// </summary>
    public enum ReplacementEncoding
    {
        /// <summary>
        /// The none
        /// </summary>
        None = 0,

        /// <summary>
        /// The json
        /// </summary>
        Json = 1,

        /// <summary>
        /// The XML
        /// </summary>
        Xml = 2,
    }
}
