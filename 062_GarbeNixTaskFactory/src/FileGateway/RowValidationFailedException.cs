/*
 * Exception carrying the row that failed column validation, so a caller that catches it can
 * inspect the offending values.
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
