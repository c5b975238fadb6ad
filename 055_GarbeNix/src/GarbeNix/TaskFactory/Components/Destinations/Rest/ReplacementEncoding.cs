namespace GarbeNix.TaskFactory.Components.Destinations.Rest
{
    /// <summary>
    /// Options for the encoding of text that is used to replace custom expressions
    /// </summary>
    public enum ReplacementEncoding
    {
        /// <summary>
        /// Never encode the replacement expression and just do a find and replace
        /// </summary>
        None,

        /// <summary>
        /// Encode as json
        /// </summary>
        Json,

        /// <summary>
        /// Encode as xml
        /// </summary>
        Xml
    }
}
