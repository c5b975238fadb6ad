namespace GarbeNix.Common.FileHandling {
    /// <summary>
    /// A field delimiter and a quote of a delimited file.
    /// </summary>
    public interface IDelimiterSet {
        /// <summary>
        /// Gets the delimiter for a field in the file.
        /// </summary>
        char Delimiter { get; }

        /// <summary>
        /// Gets the quote for a field in the file.
        /// </summary>
        char Quote { get; }
    }
}
