/*
 * An exception that carries a message and an inner exception; Serializable lets it be serialized.
 */
using System;

namespace GarbeNix.TaskFactory.Tasks.AzureMLBatchExecution
{
    [Serializable]
    public class AzureMLBatchJobException : Exception
    {
        public AzureMLBatchJobException(string message, Exception ex)
            : base(message, ex)
        {
        }
    }
}
