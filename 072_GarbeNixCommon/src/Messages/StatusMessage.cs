/*
 * Implements IStatusMessage as a plain text status with a type and a persistence flag, and never
 * carries extra information.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Messages {
    public class StatusMessage : IStatusMessage {
        /// <summary>
        /// This overload creates a non-persistent message.
        /// </summary>
        public StatusMessage(StatusMessageType messageType, [Localizable(true)] string text) : this(messageType, text, false) {
        }

        public StatusMessage(StatusMessageType messageType, [Localizable(true)] string text, bool isPersistent) {
            // Null and empty text are both rejected with ArgumentNullException, so Text is never
            // null or empty afterwards.
            if (string.IsNullOrEmpty(text)) {
                throw new ArgumentNullException("text");
            }

            MessageType = messageType;
            Text = text;
            IsPersistent = isPersistent;
        }

        /// <summary>
        /// These values are fixed: HasExtraInfo is always false, and ExtraInfoMessage always
        /// returns null.
        /// </summary>
        public bool HasExtraInfo { get { return false; } }
        public bool IsPersistent { get; private set; }
        public StatusMessageType MessageType { get; private set; }
        public string Text { get; private set; }
        public string ExtraInfoMessage { get { return null; } }
    }
}
