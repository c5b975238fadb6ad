using System.Globalization;
using System.Collections.Generic;
using GarbeNix.Common.FileHandling.Properties;

namespace GarbeNix.Common.FileHandling
{
    /// <summary>
    /// Contains information about a file that is to be read.  This is the default implementation that is returned from the <see cref="GarbeNix.Common.FileHandling.FlatFileInformation"/> class.
    /// </summary>
    public class DelimitedFileInformation : FlatFileInformation, IDelimiterSet
    {

        /// <summary>
        /// Initializes a new instance of the <see cref="GarbeNix.Common.FileHandling.DelimitedFileInformation"/> class.
        /// </summary>
        /// <param name="delimiter">The field delimiter.</param>
        /// <param name="quote">The quote for the field.</param>
        /// <param name="hasHeaders">The flag indicating whether teh file has headers.</param>
        /// <param name="linesToSkip">The number of lines to skip in the file before beginning the data read.</param>
        /// <param name="score">The probe score for the file. A higher score indicates higher probability that the file is correctly divided into columns.</param>
        /// <param name="columns">The columns of the file.</param>
        public DelimitedFileInformation(char delimiter, char quote, bool hasHeaders, int linesToSkip, double score, IEnumerable<FlatFileColumn> columns)
            :
            base(hasHeaders, linesToSkip, columns, FlatFileType.Delimited)
        {
            // The score is stored as given; nothing here checks its range or compares it with
            // other probe results.
            Delimiter = delimiter;
            Quote = quote;
            Score = score;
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
                // Only a double or single quote paired with a comma, tab or pipe counts as
                // standard; a space or null delimiter never does.
                return (Quote == '"' || Quote == '\'') && (Delimiter == ',' || Delimiter == '\t' || Delimiter == '|');
            }
        }

        /// <summary>
        /// Gets the delimiter for a field in the file.
        /// </summary>
        public char Delimiter { get; }

        /// <summary>
        /// Gets the quote for a field in the file.
        /// </summary>
        public char Quote { get; }

        /// <summary>
        /// Gets the probe score.  A higher score indicates higher probability that the file is correctly divided into columns.
        /// </summary>
        public double Score { get; }

        /// <summary>
        /// Creates the string representation of the delimited file probe result.
        /// </summary>
        /// <returns>
        /// The string representation.
        /// </returns>
        public override string ToString()
        {
            // The format comes from the resource strings and the score is shown with one decimal,
            // so 12.345 is rendered as 12.3 in the current culture.
            return string.Format(
                CultureInfo.CurrentCulture,
                Strings.DelimitedFileInformation_ToString_Delimiter___0____Quote___1____Score___2_,
                GetSafeName(Delimiter),
                GetSafeName(Quote),
                Score.ToString("N1", CultureInfo.CurrentCulture));
        }

        /// <summary>
        /// Converts a potentially non-printable character into its more nicely formatted string represenation.
        /// </summary>
        /// <param name="character">The character.</param>
        /// <returns>A nicely formatted representation of the delimiter character.</returns>
        public static string GetSafeName(char character)
        {
            // Characters that are invisible or ambiguous in text, such as a space, tab or null,
            // get a readable name; any other character is returned as itself.
            switch (character)
            {
                case ' ':
                    return Strings.DelimitedFileInformation_GetSafeName_Space;
                case '"':
                    return Strings.DelimitedFileInformation_GetSafeName_Double_quote;
                case '\0':
                    return Strings.DelimitedFileInformation_GetSafeName_Null;
                case '\'':
                    return Strings.DelimitedFileInformation_GetSafeName_Single_quote;
                case '|':
                    return Strings.DelimitedFileInformation_GetSafeName_Pipe;
                case ',':
                    return Strings.DelimitedFileInformation_GetSafeName_Comma;
                case '\t':
                    return Strings.DelimitedFileInformation_GetSafeName_Tab;
                default:
                    return character.ToString();
            }
        }
    }
}
