/*
 * Holds one alert entry from a task run: a log id, the execution and source it came from, the
 * event type, a message code with its description, and the time it was logged. Each property is a
 * plain read and write of its backing field. Nothing is computed or checked, so the object carries
 * exactly what the caller assigns.
 */
using System;

namespace GarbeNix.Common.Wrappers
{
    public class TaskExecutionAlert
    {
        #region Private Member Variables


        /// <summary>
        /// Starts at 0 until assigned, so 0 cannot be told apart from an id that was never set.
        /// </summary>
        private long iLogId;
        private string iExecutionId;
        private string iSourceId;
        private string iSourceName;
        private string iSourceType;
        /// <summary>
        /// Unlike the nullable dates in the other records, this field is not nullable, so an alert
        /// whose date was never set reads as DateTime.MinValue.
        /// </summary>
        private DateTime iLogDate;
        private string iEventType;
        /// <summary>
        /// The code and description are stored independently, and nothing keeps them consistent
        /// with each other.
        /// </summary>
        private string iMessageCode;
        private string iMessageDescription;

        #endregion

        /// <summary>
        /// Assigns nothing: strings start null, LogId starts at 0 and LogDate starts at
        /// DateTime.MinValue.
        /// </summary>
        public TaskExecutionAlert()
        { }

        #region Public Properties

        public long LogId
        {
            get { return this.iLogId; }
            set { this.iLogId = value; }
        }

        public string ExecutionId
        {
            get { return this.iExecutionId; }
            set { this.iExecutionId = value; }
        }

        public string SourceId
        {
            get { return this.iSourceId; }
            set { this.iSourceId = value; }
        }

        public string SourceName
        {
            get { return this.iSourceName; }
            set { this.iSourceName = value; }
        }

        public string SourceType
        {
            get { return this.iSourceType; }
            set { this.iSourceType = value; }
        }

        public DateTime LogDate
        {
            get { return this.iLogDate; }
            set { this.iLogDate = value; }
        }

        public string EventType
        {
            get { return this.iEventType; }
            set { this.iEventType = value; }
        }

        public string MessageCode
        {
            get { return this.iMessageCode; }
            set { this.iMessageCode = value; }
        }

        public string MessageDescription
        {
            get { return this.iMessageDescription; }
            set { this.iMessageDescription = value; }
        }

        #endregion
    }
}
