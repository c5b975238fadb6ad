/*
 * Carries a status message for an activity, with its message type and a sequence number, all fixed
 * at construction by private setters.
 */
namespace ActivityLogs
{
    using GarbeNix.Common.Messages;
    using GarbeNix.UI.Activities;
    using GarbeNix.UI.Events.Global;

    internal class ActivityStatusMessageEvent : ActivityEvent
    {
        #region FIELDS

        private string _statusMessage;

        #endregion

        #region CONSTRUCTORS

        public ActivityStatusMessageEvent(IActivity activity, string statusMessage, StatusMessageType status, long sequenceNumber)
            : base(activity)
        {
            Status = status;
            SequenceNumber = sequenceNumber;
            StatusMessage = statusMessage;
        }

        #endregion

        #region PROPERTIES

        /// <summary>
        /// Stored as given; nothing here generates, orders or checks it, so any ordering among
        /// messages rests on the values callers pass in.
        /// </summary>
        public long SequenceNumber { get; private set; }

        public StatusMessageType Status { get; private set; }

        public string StatusMessage
        {
            get { return _statusMessage; }
            private set { _statusMessage = value; }
        }

        #endregion
    }
}
