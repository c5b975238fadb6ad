namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;

    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Sql.RowStoreGrid;
    using GarbeNix.LegiTest.DataComparison.Aggregation;


    /// <summary>
    ///  Collects the difference between 2 queries in a serialzable manner. Also contains the manifest that was used to create these differences and any supporting
    ///  metadata.
    /// </summary>
    public class DifferenceLog : DifferenceLogBase, IEnumerable<GridRowPair>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DifferenceLog"/> class. Required for serialization - do not use directly.
        /// </summary>
        public DifferenceLog()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DifferenceLog"/> class.
        /// </summary>
        /// <param name="manifest">Comparison manifest.</param>
        /// <param name="leftTypeHandlers">Left type handlers.</param>
        /// <param name="rightTypeHandlers">Right type handlers.</param>
        /// <param name="gridRowPairs">Grid row pair data.</param>
        /// <param name="aggregationResults">Aggregate comparison results.</param>
        /// <param name="differentRows">Number of different rows in grid row pairs.</param>
        /// <param name="leftOnlyRows">Number of left only rows.</param>
        /// <param name="rightOnlyRows">Number of right only rows.</param>
        public DifferenceLog(ComparisonManifest manifest, IList<ITypeHandler> leftTypeHandlers, IList<ITypeHandler> rightTypeHandlers, IList<GridRowPair> gridRowPairs, IEnumerable<AggregationPairResult> aggregationResults, long differentRows, long leftOnlyRows, long rightOnlyRows)
            : base(manifest, leftTypeHandlers, rightTypeHandlers)
        {
            if (gridRowPairs == null)
            {
                throw new ArgumentNullException("gridRowPairs");
            }

            if (aggregationResults == null)
            {
                throw new ArgumentNullException("aggregationResults");
            }

            // Results are copied into the lists created by the base constructor; the caller's
            // collections are not kept.
            aggregationResults.Each(AggregationResults.Add);
            gridRowPairs.Each(this.GridRowPairs.Add);

            this.DifferentRows = differentRows;
            this.LeftOnlyRows = leftOnlyRows;
            this.RightOnlyRows = rightOnlyRows;
            // Every NotEqual result counts as out of tolerance, as in DifferenceLogger. The count
            // is worked out from the stored results rather than read from the file, so it always
            // matches AggregationResults.
            this.AggregatesOutOfTolerance = AggregationResults.Count(x => x.Result == ValueComparisonResult.NotEqual);
        }

        /// <summary>
        /// Gets indexer for grid row pairs.
        /// </summary>
        /// <param name="index">index of item to access.</param>
        /// <returns>Grid row pair.</returns>
        public GridRowPair this[int index]
        {
            get
            {
                return GridRowPairs[index];
            }
        }

        /// <summary>
        /// Gets total number of rows.
        /// </summary>
        /// <value>A count of the number of rows in the mismatches.</value>
        public int TotalRows
        {
            get
            {
                // Counts only the row pairs held in memory. After a limited read this can be
                // smaller than DifferentRows plus the left only and right only counts.
                return GridRowPairs.Count;
            }
        }

        /// <summary>
        /// Gets the aggregation pair results.
        /// </summary>
        public IEnumerable<AggregationPairResult> AggregationPairResults
        {
            get { return AggregationResults; }
        }

        /// <summary>
        /// Writes to the binary stream.
        /// </summary>
        /// <param name="writer">Writer to write to.</param>
        public void WriteTo(BinaryWriter writer)
        {
            Serialize(writer);
        }

        /// <summary>
        /// Writes to a file on disk with the specified file name.
        /// </summary>
        /// <param name="fileName">File to write to.</param>
        public void WriteTo(string fileName)
        {
            // An empty name raises ArgumentNullException too, not ArgumentException.
            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("fileName");
            }

            FileStream fileStream = null;
            BinaryWriter binaryWriter = null;

            try
            {
                // FileMode.Create overwrites any existing file. FileShare.None keeps other readers
                // out until the write is complete.
                fileStream = new FileStream(fileName, FileMode.Create, FileAccess.Write, FileShare.None);
                binaryWriter = new BinaryWriter(fileStream, System.Text.Encoding.UTF8);
                // The binary writer takes ownership of the file stream; clearing the local stops a
                // double dispose in finally.
                fileStream = null;

                Serialize(binaryWriter);
            }
            finally
            {
                if (binaryWriter != null)
                {
                    binaryWriter.Dispose();
                }

                if (fileStream != null)
                {
                    fileStream.Dispose();
                }
            }
        }

        /// <summary>
        /// Reads from binary reader.
        /// </summary>
        /// <param name="reader">Reader to deserialize from.</param>
        public static DifferenceLog ReadFrom(BinaryReader reader)
        {
            return Deserialize(reader);
        }

        /// <summary>
        /// Reads from file.
        /// </summary>
        /// <param name="fileName">File to read.</param>
        public static DifferenceLog ReadFrom(string fileName)
        {
            // int.MaxValue effectively means every stored row pair is loaded.
            return ReadFrom(fileName, int.MaxValue);
        }

        /// <summary>
        /// Reads from file, but ignores all but the first X number of rows.
        /// </summary>
        /// <param name="fileName">File to read.</param>
        /// <param name="rowCountLimit">Maximum number of rows to load.</param>
        public static DifferenceLog ReadFrom(string fileName, int rowCountLimit)
        {
            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("fileName");
            }

            FileStream fileStream = null;
            BinaryReader binaryReader = null;

            try
            {
                fileStream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
                binaryReader = new BinaryReader(fileStream, System.Text.Encoding.UTF8);
                // The reader owns the file stream from here, so only the reader is disposed on the
                // normal path.
                fileStream = null;

                return Deserialize(binaryReader, rowCountLimit);
            }
            finally
            {
                if (binaryReader != null)
                {
                    binaryReader.Dispose();
                }

                if (fileStream != null)
                {
                    fileStream.Dispose();
                }
            }
        }

        public IEnumerator<GridRowPair> GetEnumerator()
        {
            return GridRowPairs.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
