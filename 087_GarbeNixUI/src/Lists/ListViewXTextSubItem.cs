namespace GarbeNix.UI.Lists
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using GarbeNix.UI.Helper;

    /// <summary>
    /// ListViewXSubItem for text. Has a string to be displayed as properties. If the text
    /// is longer than the width of the column, the text will be displayed in a tooltip
    /// when the mouse hovers over the item.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage(
        "Microsoft.Naming", 
        "CA1702:CompoundWordsShouldBeCasedCorrectly",
        MessageId = "SubItem",
        Justification = "Changing this to 'Subitem' would reduce clarity.")]
    public class ListViewXTextSubItem : ListViewXSubItem
    {
        /// <summary>
        /// A single tooltip is shared by all text subitems, so at most one long-text tip is visible
        /// at a time.
        /// </summary>
        private static readonly ToolTip LongTextTip = new ToolTip();

        /// <summary>
        /// Records which subitem currently owns the shared tooltip, so the same tip is not shown
        /// twice and another subitem can hide it.
        /// </summary>
        private static ListViewXTextSubItem tipShownForItem;

        private string _text;

        /// <summary>Constructor.</summary>
        public ListViewXTextSubItem()
        {
            _text = string.Empty;
        }

        /// <summary>Constructor.</summary>
        /// <param name="text">Text of the subitem.</param>
        public ListViewXTextSubItem(string text)
        {
            _text = text;
        }

        /// <summary>Gets or sets the display text.</summary>
        public string Text
        {
            get
            {
                return _text;
            }

            set
            {
                // _text must not be null, otherwise Equals throws; a change also notifies sorting
                // because ordering depends on the text.
                if (!_text.Equals(value))
                {
                    _text = value;
                    OnSortPropertyChanged();
                    Invalidate();
                }
            }
        }
        
        /// <summary>Called when the control needs to paint the content of the subitem.</summary>
        /// <param name="graphics">Graphics to paint with.</param>
        /// <param name="clipRect">Rectangle outside which the content should not be painted.</param>
        /// <param name="innerHeight">Height of the inner part of the item.</param>
        public override void ContentPaint(
            Graphics graphics, Rectangle clipRect, int innerHeight)
        {
            ContentAlignment align = ContentAlignment.MiddleLeft;

            if (Column != null)
            {
                align = Column.Align;
            }

            // A per-subitem alignment overrides the column alignment.
            if (ContentAlign.HasValue)
            {
                align = ContentAlign.Value;
            }

            TextRenderer.DrawText(graphics, _text, Item.Font, ContentBounds, Color.FromArgb(40, Item.ForeColor), GraphicsHelper.FormatFlagsFromAlignment(align) | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix);
        }

        /// <summary>Compares the subitem to another and returns a value stating how they relate.</summary>
        /// <param name="other">Item to compare with.</param>
        /// <returns>An index stating how the items relate.</returns>
        protected override int CompareToInternal(ListViewXSubItem other)
        {
            var o = other as ListViewXTextSubItem;
            if (o != null)
            {
                // Ordinal comparison gives the same order regardless of culture or case rules.
                return string.CompareOrdinal(_text, o._text);
            }

            // Text subitems always sort as greater than subitems of any other type.
            return 1;
        }

        /// <summary>Called when the hovered state changes.</summary>
        /// <param name="value">Whether the subitem is hovered or not.</param>
        /// <param name="fromMouseOut">Whether the item was unhoverd by the mouse leaving the control or by another item being hovered.</param>
        protected override void OnHoveredChanged(bool value, bool fromMouseOut)
        {
            if (Item.AddedToList)
            {
                // The tip is only shown when the measured text is wider than the cell, meaning it
                // was cut off with an ellipsis.
                if (!ReferenceEquals(tipShownForItem, this) && value
                    && TextRenderer.MeasureText(_text, Item.Font).Width > Bounds.Width)
                {
                    LongTextTip.Show(_text, Item.ListView, Bounds.Location);
                    tipShownForItem = this;
                }
                else if (tipShownForItem != null && !ReferenceEquals(tipShownForItem, this) && !fromMouseOut)
                {
                    LongTextTip.Hide(Item.ListView);
                    tipShownForItem = null;
                }
            }

            base.OnHoveredChanged(value, fromMouseOut);
        }
    }
}
