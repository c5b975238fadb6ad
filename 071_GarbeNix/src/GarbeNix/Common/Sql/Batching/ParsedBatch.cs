/*
 * Holds one batch produced by the batch parsers: its SQL text, start line, line span and
 * repetition count, each read-only from outside.
 */
namespace GarbeNix.Common.Sql.Batching
{
    /// <summary>
    /// Represents an individual batch of parsed SQL.
    /// </summary>
    public class ParsedBatch
    {
        private string _batchSql;

        /// <summary>
        /// Stores the values as given; BatchParser passes a 1-based start line plus the offset, and
        /// a line count that includes the closing separator line.
        /// </summary>
        public ParsedBatch(int startLineNumber, string batchSql, int lineCount, int repetitionCount)
        {
            StartLineNumber = startLineNumber;
            BatchSql = batchSql;
            LineCount = lineCount;
            RepetitionCount = repetitionCount;
        }

        public string BatchSql
        {
            get
            {
                return _batchSql;
            }
            private set
            {
                _batchSql = value;
            }
        }

        public int LineCount
        {
            get;
            private set;
        }

        public int RepetitionCount
        {
            get;
            private set;
        }

        public int StartLineNumber
        {
            get;
            private set;
        }
    }
}
