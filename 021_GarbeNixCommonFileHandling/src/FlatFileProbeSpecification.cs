namespace GarbeNix.Common.FileHandling {
    /// <summary>
    /// Describes how a flat file is probed for its layout.
    /// </summary>
    public class FlatFileProbeSpecification {
        /// <summary>
        /// Initializes a new instance of the <see cref="FlatFileProbeSpecification"/> class for a delimited file.
        /// </summary>
        /// <param name="delimiterSet">The delimiter and quote to try besides the standard ones, or null.</param>
        /// <param name="linesToSkip">The lines to skip, or null to detect them.</param>
        /// <param name="linesToScan">The number of lines to scan.</param>
        public FlatFileProbeSpecification(IDelimiterSet delimiterSet, int? linesToSkip, int linesToScan)
            : this(delimiterSet, linesToSkip, linesToScan, FlatFileType.Delimited) {}

        /// <summary>
        /// Initializes a new instance of the <see cref="FlatFileProbeSpecification"/> class.
        /// </summary>
        public FlatFileProbeSpecification(IDelimiterSet delimiterSet, int? linesToSkip, int linesToScan, FlatFileType fileType) {
            DelimiterSet = delimiterSet;
            LinesToSkip = linesToSkip;
            LinesToScan = linesToScan;
            FileType = fileType;
        }

        public IDelimiterSet DelimiterSet { get; }

        public int? LinesToSkip { get; }

        public int LinesToScan { get; }

        public FlatFileType FileType { get; }
    }
}
