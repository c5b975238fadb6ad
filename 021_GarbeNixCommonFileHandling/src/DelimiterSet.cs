namespace GarbeNix.Common.FileHandling
{
    /// <summary>
    /// Object containing a delimiter and a quote from a text file.
    /// </summary>
    public class DelimiterSet : IDelimiterSet
    {
        /// <summary>
        /// No validation is done here, so any pair of characters is accepted, including the same
        /// character for both.
        /// </summary>
        public DelimiterSet(char delimiter, char quote)
        {
            Delimiter = delimiter;
            Quote = quote;
        }

        /// <summary>
        /// Gets a value indicating whether the delimiters are standard (can be used in a delimited file).
        /// </summary>
        /// <value>
        /// 	<see langword="true"/> if the delimiters are standard; otherwise, <see langword="false"/>.
        /// </value>
        public bool DelimitersAreStandard
        {
            get
            {
                // This is the same rule as in DelimitedFileInformation and the two should be kept
                // in step.
                return (Quote == '"' || Quote == '\'') && (Delimiter == ',' || Delimiter == '\t' || Delimiter == '|');
            }
        }

        /// <summary>
        /// Gets the quote for a field in the file.
        /// </summary>
        public char Quote { get; }

        /// <summary>
        /// Gets the delimiter for a field in the file.
        /// </summary>
        public char Delimiter { get; }
    }
}
