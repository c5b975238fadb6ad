using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.Common.FileHandling {
    /// <summary>
    /// Contains the layout of a flat file: header row, lines to skip, columns and file type.
    /// </summary>
    public class FlatFileInformation {
        /// <summary>
        /// Initializes a new instance of the <see cref="FlatFileInformation"/> class.
        /// </summary>
        /// <param name="hasHeaders">Whether the file has a header row.</param>
        /// <param name="linesToSkip">The number of lines to skip before the header or data.</param>
        /// <param name="columns">The columns of the file, in file order.</param>
        /// <param name="fileType">The file type.</param>
        public FlatFileInformation(bool hasHeaders, int linesToSkip, IEnumerable<FlatFileColumn> columns, FlatFileType fileType) {
            if (columns == null) {
                throw new System.ArgumentNullException(nameof(columns));
            }

            HasHeaders = hasHeaders;
            LinesToSkip = linesToSkip;
            Columns = columns.ToList();
            FileType = fileType;
        }

        public bool HasHeaders { get; }

        public int LinesToSkip { get; }

        public IList<FlatFileColumn> Columns { get; }

        public FlatFileType FileType { get; }
    }
}
