/*
 * An exception type that wraps an underlying exception with a descriptive message.
 */
using System;

namespace GarbeNix.TaskFactory.Tasks.AzureMLBatchExecution
{
    [Serializable]
    public class AzureMLBatchJobException : System.Exception
    {
        /// <summary>
        /// Both arguments go to the base, which keeps the cause in InnerException.
        /// </summary>
        public AzureMLBatchJobException(String message, System.Exception ex)
            : base(message, ex)
        {
        }
    }
}
