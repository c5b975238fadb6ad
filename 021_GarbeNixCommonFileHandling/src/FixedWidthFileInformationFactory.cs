using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace GarbeNix.Common.FileHandling {
    /// <summary>
    /// Infers the fixed width file description from a file.
    /// </summary>
    public static class FixedWidthFileInformationFactory {
        /// <summary>
        ///  Infers the fixed width file's description from the source.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        /// <param name="probeSpecification">The probe specification.</param>
        /// <param name="columnWidths">The column widths.</param>
        /// <returns>The file description results.</returns>
        public static FlatFileInformation CreateFromFile(string fileName, FlatFileProbeSpecification probeSpecification, IEnumerable<int> columnWidths) {
            // An empty name is rejected together with null and reported as ArgumentNullException.
            if (string.IsNullOrEmpty(fileName)) {
                throw new System.ArgumentNullException(nameof(fileName));
            }

            // The factory is passed on rather than an open reader, so the file is opened only when
            // rows are enumerated.
            return Create(() => new StreamReader(fileName), probeSpecification, columnWidths);
        }

        /// <summary>
        /// Infers the fixed width file's description from the source.
        /// </summary>
        /// <param name="fileContent">The file content.</param>
        /// <param name="probeSpecification">The probe specification.</param>
        /// <param name="columnWidths">The column widths.</param>
        /// <returns>The file description results.</returns>
        public static FlatFileInformation CreateFromContent(string fileContent, FlatFileProbeSpecification probeSpecification, IEnumerable<int> columnWidths) {
            // Empty content is rejected as well, so a blank file cannot be probed from a string.
            if (string.IsNullOrEmpty(fileContent)) {
                throw new System.ArgumentNullException(nameof(fileContent));
            }

            return Create(() => new StringReader(fileContent), probeSpecification, columnWidths);
        }

        private static FlatFileInformation Create(System.Func<TextReader> textReaderFactory, FlatFileProbeSpecification probeSpecification, IEnumerable<int> columnWidths) {
            if (probeSpecification == null) {
                throw new System.ArgumentNullException(nameof(probeSpecification));
            }

            if (columnWidths == null) {
                throw new System.ArgumentNullException(nameof(columnWidths));
            }

            // Fixed-width files never skip leading lines; the probe starts at line 0.
            return PerformDeepTypeScan(textReaderFactory, probeSpecification.LinesToScan, columnWidths, probeSpecification.FileType);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design",
                                                         "CA1002:DoNotExposeGenericLists",
                                                         Justification = "List is for internal use only.")]
        private static FlatFileInformation PerformDeepTypeScan(System.Func<TextReader> textReaderFactory, int linesToScan, IEnumerable<int> columnWidths, FlatFileType fileType) {
            // The widths are materialized once because they are used both by the reader and when
            // assigning widths to columns.
            System.Collections.Generic.List<int> widths = Enumerable.ToList(columnWidths);
            ArrayTypeProber prober = FileInformationFactory.ProbeTypes(new FixedWidthFileReader(widths, textReaderFactory, fileType), linesToSkip: 0, linesToScan: linesToScan);

            var columns = Enumerable.ToList(prober.Columns);
            // Widths are assigned by position up to the shorter of the two lists. With 3 widths
            // and 2 probed columns, the third width is dropped.
            for (int i = 0; i < System.Math.Min(widths.Count, columns.Count); i++) {
                columns[i].Width = widths[i];
            }

            // The lines-to-skip value is always 0 for fixed-width results.
            return new FlatFileInformation(prober.HasHeaderRow, 0, columns, fileType);
        }
    }
}
