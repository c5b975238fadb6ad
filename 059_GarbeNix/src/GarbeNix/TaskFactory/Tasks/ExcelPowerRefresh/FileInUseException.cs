/*
 * Thrown by ExcelRefresher when the workbook file cannot be opened for writing or opens read-only;
 * the constructors follow the standard exception pattern, the protected one serving
 * deserialization.
 */
using System;
using System.Runtime.Serialization;

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
    [Serializable]
    public class FileInUseException : Exception
    {
        public FileInUseException()
        {
        }

        public FileInUseException(string message) : base(message)
        {
        }

        public FileInUseException(string message, Exception inner) : base(message, inner)
        {
        }

        protected FileInUseException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
