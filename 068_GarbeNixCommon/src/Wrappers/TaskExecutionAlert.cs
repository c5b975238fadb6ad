/*
 * Holds one alert logged during a task execution as plain settable properties; nothing is
 * validated.
 */
using System;

namespace GarbeNix.Common.Wrappers
{
    public class TaskExecutionAlert
    {
        /// <summary>
        /// Event type, message code and source fields are free strings; no enum limits their
        /// values.
        /// </summary>
        public string EventType { get; set; }
        public string ExecutionId { get; set; }
        public DateTime LogDate { get; set; }
        public long LogId { get; set; }
        public string MessageCode { get; set; }
        public string MessageDescription { get; set; }
        public string SourceId { get; set; }
        public string SourceName { get; set; }
        public string SourceType { get; set; }
    }
}
