#define CODE_ANALYSIS

using System.Collections.Generic;
using System.Linq;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.Common.FileHandling {
    internal static class FileInformationFactory {
        /// <summary>
        /// Probes column types from up to linesToScan rows after linesToSkip rows, holding back the
        /// first scanned row as the header candidate.
        /// </summary>
        public static ArrayTypeProber ProbeTypes(IEnumerable<IList<string>> reader, int linesToSkip, int linesToScan) {
            var prober = new ArrayTypeProber();

            // There can be multiple rows that are considered headers.  
            // The last one is the one that's going to be detected below.
            IList<string> headersCandidate = null;

            // Skip and Take run lazily over the reader, so only the scanned rows are read from the
            // source.
            foreach (IList<string> currentRow in reader.Skip(linesToSkip).Take(linesToScan)) {
                // Keeping the candidate header row out of the prober prevents an edge case, where a column of
                // numbers would be found to have a header row due to a single string header being
                // present in a column
                if (headersCandidate == null) {
                    headersCandidate = currentRow;
                    continue;
                }

                prober.Feed(currentRow);
            }

            // Looks for the case where a column containing a string has a header as well.
            // Simple string check won't find this when the columns all have mixed types
            // because the prober will be looking for a none-string type and the exclude
            // the column.  This means this check has to be explicitly done outside the prober.
            if (prober.Initialized) {
                if (headersCandidate != null) {
                    // A row counts as a header only when every cell looks like text, the row does
                    // not match the types probed from the data rows, and no cell is empty.
                    if (SimplisticTypeProber.GetTypeSet(headersCandidate).All(x => x == typeof(string))) {
                        if (!prober.IsMatch(headersCandidate)) {
                            if (headersCandidate.All(x => !string.IsNullOrEmpty(x))) {
                                prober.HasHeaderRow = true;
                            }
                        }
                    }
                }

                // Column names are taken from the first scanned row even when it is not a header.
                if (headersCandidate != null) {
                    // It doesn't matter whether this row actually ins't a header because the column names
                    // aren't used when there's no header row.
                    prober.SetColumnNames(headersCandidate);
                }
            }
            else {
                // When there is only a single scanned row, it was held back as the candidate and
                // no data rows were fed, so it is fed here instead. If nothing was scanned at all,
                // the candidate is null.
                prober.Feed(headersCandidate);
            }

            return prober;
        }
    }
}
