/*
 * Thrown to stop fail-fast validation, carrying the name-to-value row that failed the column
 * filters.
 */
using System;
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.FileGateway
{
    [Serializable]
    public class RowValidationFailedException : Exception
    {
        public readonly ICollection<KeyValuePair<string, object>> RowOfData;

        public RowValidationFailedException(ICollection<KeyValuePair<string, object>> rowOfData)
        {
            RowOfData = rowOfData;
        }
    }
}
