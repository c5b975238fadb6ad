/*
 * Status bar message for one element key, creatable only within this assembly and read-only from
 * outside. It stamps its creation time in UTC and derives HasExtraInfo from the extra message.
 */
using System;
using System.Drawing;

namespace GarbeNix.UI.Events.Global
{
    public class StatusBarElementMessage
    {
        internal StatusBarElementMessage(Guid instanceKey, string elementKey, string text, Image image, bool isPersistent, string extraInfoMessage)
        {
            if (elementKey == null)
            {
                throw new ArgumentNullException("elementKey");
            }

            // Element key and text must be non-null, while image and extra message may be null.
            if (text == null) throw new ArgumentNullException("text");

            this.InstanceKey = instanceKey;
            this.ElementKey = elementKey;
            this.Text = text;
            this.Image = image;
            this.IsPersistent = isPersistent;
            this.ExtraInfoMessage = extraInfoMessage;
            // Both null and empty extra text give false, so the short constructor, passing
            // string.Empty, always yields false.
            this.HasExtraInfo = !string.IsNullOrEmpty(extraInfoMessage);
            this.CreatedUtc = DateTime.UtcNow;
        }

        /// <summary>
        /// Short form makes the message non-persistent with no extra info.
        /// </summary>
        internal StatusBarElementMessage(Guid instanceKey, string elementKey, string text, Image image) : this(instanceKey, elementKey, text, image, false, string.Empty) {}

        public DateTime CreatedUtc { get; private set; }
        public string ElementKey { get; private set; }
        public string ExtraInfoMessage { get; private set; }
        public bool HasExtraInfo { get; private set; }
        public Image Image { get; private set; }
        public Guid InstanceKey { get; private set; }
        public bool IsPersistent { get; private set; }
        public string Text { get; private set; }
    }
}
