/*
 * Bundles the inputs for showing one tooltip into a single object: text or markup content, an
 * optional image, the control and rectangle it targets, a timer length, word-wrap and anchor
 * choices, and a callback action.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.UI.ToolTip
{
    internal class ToolTipRequest
    {
        /// <summary>
        /// Copies each argument into its property unchanged, with no checks, so null content,
        /// control, image or callback stay null.
        /// </summary>
        public ToolTipRequest(string content, bool isMarkup, Control parentControl, Rectangle targettedRectangle, Image contentImage, int timerMilliseconds, Action callback, bool disableWordWrap, ToolTipWindowAnchorType anchorType)
        {
            this.Content = content;
            this.IsMarkup = isMarkup;
            this.ParentControl = parentControl;
            this.TargettedRectangle = targettedRectangle;
            this.ContentImage = contentImage;
            // Zero or negative values are stored as given.
            this.TimerMilliseconds = timerMilliseconds;
            this.Callback = callback;
            this.DisableWordWrap = disableWordWrap;
            this.AnchorType = anchorType;
        }

        public ToolTipWindowAnchorType AnchorType { get; private set; }
        public Action Callback { get; private set; }
        public string Content { get; private set; }
        /// <summary>
        /// This is the only property with a public setter, so the image can be replaced after
        /// construction while every other value stays fixed.
        /// </summary>
        public Image ContentImage { get; set; }
        public bool DisableWordWrap { get; private set; }
        public bool IsMarkup { get; private set; }
        public Control ParentControl { get; private set; }
        public Rectangle TargettedRectangle { get; private set; }
        public int TimerMilliseconds { get; private set; }
    }
}
