using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace GarbeNix.Common.FileHandling {
    /// <summary>
    /// Infers the possible delimited file descriptions of a file, best score first.
    /// </summary>
    public static class DelimitedFileInformationFactory {
        /// <summary>
        /// The standard delimiter sets that are always tried.
        /// </summary>
        private static readonly IDelimiterSet[] StandardDelimiterSets = (
            from delimiter in new[] { ',', '\t', '|' }
            from quote in new[] { '"', '\'' }
            select (IDelimiterSet) new DelimiterSet(delimiter, quote)).ToArray();

        /// <summary>
        /// Infers the delimited file's descriptions from the file.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        /// <param name="probeSpecification">The probe specification.</param>
        /// <returns>The descriptions that split the file into more than one column, best score first.</returns>
        public static IEnumerable<DelimitedFileInformation> CreateFromFile(string fileName, FlatFileProbeSpecification probeSpecification) {
            if (string.IsNullOrEmpty(fileName)) {
                throw new ArgumentNullException(nameof(fileName));
            }

            return Create(() => new StreamReader(fileName), probeSpecification);
        }

        /// <summary>
        /// Infers the delimited file's descriptions from the content.
        /// </summary>
        /// <param name="fileContent">The file content.</param>
        /// <param name="probeSpecification">The probe specification.</param>
        /// <returns>The descriptions that split the content into more than one column, best score first.</returns>
        public static IEnumerable<DelimitedFileInformation> CreateFromContent(string fileContent, FlatFileProbeSpecification probeSpecification) {
            if (string.IsNullOrEmpty(fileContent)) {
                throw new ArgumentNullException(nameof(fileContent));
            }

            return Create(() => new StringReader(fileContent), probeSpecification);
        }

        private static IEnumerable<DelimitedFileInformation> Create(Func<TextReader> textReaderFactory, FlatFileProbeSpecification probeSpecification) {
            if (probeSpecification == null) {
                throw new ArgumentNullException(nameof(probeSpecification));
            }

            // The given set is tried besides the standard ones; an empty delimiter counts as none.
            var sets = StandardDelimiterSets.ToList();
            var given = probeSpecification.DelimiterSet;
            if (given != null && given.Delimiter != '\0' && !sets.Any(x => x.Delimiter == given.Delimiter && x.Quote == given.Quote)) {
                sets.Add(given);
            }

            var results = new List<DelimitedFileInformation>();
            foreach (var set in sets) {
                var reader = new DelimitedFileReader(set.Delimiter, set.Quote, textReaderFactory);
                var linesToSkip = probeSpecification.LinesToSkip ?? DetectLinesToSkip(reader, probeSpecification.LinesToScan);
                var rows = reader.Skip(linesToSkip).Take(probeSpecification.LinesToScan).ToList();
                var score = Score(rows);
                if (score <= 0) {
                    continue;
                }

                var prober = FileInformationFactory.ProbeTypes(reader, linesToSkip, probeSpecification.LinesToScan);
                results.Add(new DelimitedFileInformation(set.Delimiter, set.Quote, prober.HasHeaderRow, linesToSkip, score, prober.Columns));
            }

            return results.OrderByDescending(x => x.Score).ToList();
        }

        /// <summary>
        /// The score is the most common field count times the share of rows that have it; rows that
        /// are not split at all score 0.
        /// </summary>
        private static double Score(IList<IList<string>> rows) {
            if (rows.Count == 0) {
                return 0;
            }

            var mostCommon = rows.GroupBy(x => x.Count).OrderByDescending(x => x.Count()).ThenByDescending(x => x.Key).First();
            if (mostCommon.Key < 2) {
                return 0;
            }

            return mostCommon.Key * (double) mostCommon.Count() / rows.Count;
        }

        /// <summary>
        /// Splits the scanned lines into sections of equal field count and skips the lines before
        /// the longest section.
        /// </summary>
        private static int DetectLinesToSkip(IEnumerable<IList<string>> reader, int linesToScan) {
            var sections = new List<FileSection>();
            var lengths = new List<int>();
            var index = 0;
            foreach (var row in reader.Take(linesToScan)) {
                var last = sections.LastOrDefault();
                if (last == null || last.Types.Count != row.Count) {
                    sections.Add(new FileSection(index, SimplisticTypeProber.GetTypeSet(row)));
                    lengths.Add(0);
                }

                lengths[lengths.Count - 1]++;
                index++;
            }

            if (sections.Count == 0) {
                return 0;
            }

            return sections[lengths.IndexOf(lengths.Max())].StartingLineIndex;
        }
    }
}
