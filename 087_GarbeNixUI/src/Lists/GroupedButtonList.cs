/*
 * Provides a single-select list of image-and-title entries made of clickable buttons and coloured
 * group headers, built on GenericSizableListBox. A press records the hovered index, and a release
 * over that same index raises ItemClicked for buttons that are not inert. The renderer set in the
 * constructor sizes each row from its measured title text. It paints each row into an off-screen
 * bitmap, choosing header or button drawing by the item's runtime type, and then copies the bitmap
 * onto the list.
 */
#region Imports
using System;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Events;

#endregion

namespace GarbeNix.UI.Lists
{
    public class GroupedButtonList<T> : GenericSizableListBox<GroupedButtonListItem<T>>
        where T : class, IImageItem
    {

        #region Fields

        /// <summary>
        /// Index of the row under the mouse at the last press. It starts at -1, which the range
        /// check in OnMouseUp rejects.
        /// </summary>
        private int _pressedItem = -1;

        #endregion

        #region Constructors

        public GroupedButtonList()
        {
            DoubleBuffered = true;
            BackColor = System.Drawing.Color.White;              
            Font = new System.Drawing.Font("Segoe UI", 9F);
            AllowMultiSelect = false;
            Renderer = new GroupedButtonListRenderer<T>();
        }

        #endregion

        #region Events

        /// <summary>
        /// Raised only from OnMouseUp, carrying the wrapped T of a non-inert item.
        /// </summary>
        public event EventHandler<GroupedButtonListItemEventArgs<T>> ItemClicked;

        /// <summary>
        /// Sealing the override means the Font assignment in the constructor cannot run code from a
        /// further subclass.
        /// </summary>
        public sealed override System.Drawing.Font Font
        {
            get { return base.Font; }
            set { base.Font = value; }
        }

        #endregion

        #region Methods

        protected override void OnMouseDown(System.Windows.Forms.MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // Repainting the hovered row lets the renderer switch to its left-button-held
            // gradient.
            InvalidateItem(CurrentHoverItem);
            _pressedItem = CurrentHoverItem;
        }

        protected override void OnMouseUp(System.Windows.Forms.MouseEventArgs e)
        {
            base.OnMouseUp(e);
            // Repainting the row under the mouse again lets it lose the held look now that the
            // button is up.
            InvalidateItem(CurrentHoverItem);

            // A click counts only when release and press hit the same index, which must also still
            // be inside Items. For example, pressing on row 2 and releasing on row 3 raises
            // nothing, and a press on row 5 raises nothing if the list shrank to 4 items before
            // release.
            if (_pressedItem == CurrentHoverItem && _pressedItem >= 0 && _pressedItem < Items.Count)
            {
                var groupedButtonListItem = Items[_pressedItem];

                // Inert items never raise ItemClicked, and the renderer also draws them without
                // the selection highlight.
                if (!groupedButtonListItem.IsInert)
                    ItemClicked.Raise(this, new GroupedButtonListItemEventArgs<T>(groupedButtonListItem.Item));
            }
        }

        #endregion

    }

    /// <summary>
    /// A regular row; when inert, its title wraps over several lines instead of being cut off with
    /// an ellipsis.
    /// </summary>
    public class GroupedButtonListButton<T> : GroupedButtonListItem<T>
        where T : IImageItem
    {
        public GroupedButtonListButton(T item)
            : base(item)
        {
        }

        public GroupedButtonListButton(T item, bool isInert)
            : base(item, isInert)
        {
        }
    }

    /// <summary>
    /// A group heading whose Color tints its gradient background and bottom strip; the renderer
    /// detects headers by type.
    /// </summary>
    public class GroupedButtonListHeader<T> : GroupedButtonListItem<T>
        where T : IImageItem
    {
        public GroupedButtonListHeader(T item, System.Drawing.Color color)
            : base(item)
        {
            Color = color;
        }

        public System.Drawing.Color Color { get; private set; }
    }

    /// <summary>
    /// Wraps an IImageItem for display. IsInert stays false with the one-argument constructor and
    /// can be changed afterwards.
    /// </summary>
    public abstract class GroupedButtonListItem<T>
        where T : IImageItem
    {
        #region Constructors

        protected GroupedButtonListItem(T item)
        {
            Item = item;
        }

        protected GroupedButtonListItem(T item, bool isInert)
        {
            Item = item;
            IsInert = isInert;
        }

        #endregion

        public bool IsInert { get; set; }

        public T Item { get; private set; }

        #region Methods

        public override string ToString()
        {
            return Item.ToString();
        }

        #endregion
    }

    public class GroupedButtonListRenderer<T> : GenericSizableListBoxRenderer<GroupedButtonListItem<T>>
        where T : IImageItem
    {
        #region Fields

        /// <summary>
        /// Text colour shared by headers and buttons.
        /// </summary>
        private readonly System.Drawing.Color _fontColor = System.Drawing.Color.FromArgb(32, 32, 32);

        #endregion

        #region Constructors

        public GroupedButtonListRenderer()
        {
            
        }

        #endregion

        #region Methods

        /// <summary>
        /// A null argument draws nothing. Helpers paint at origin-based coordinates on a bitmap the
        /// size of e.Bounds, and only the final copy places the result at the row's real position.
        /// </summary>
        public override void DrawItem(GenericSizableListBoxDrawItemEventArgs<GroupedButtonListItem<T>> e)
        {
            if (e == null)
                return;

            using (var bitmap = new System.Drawing.Bitmap(e.Bounds.Width, e.Bounds.Height, e.Graphics))
            {
                using (var offScreenGraphics = System.Drawing.Graphics.FromImage(bitmap))
                {
                    if (e.Item is GroupedButtonListHeader<T>)
                        DrawHeader(e, offScreenGraphics);
                    else
                        DrawNormalItem(e, offScreenGraphics);
                    
                    // The source rectangle is the whole bitmap at the same size as e.Bounds, so
                    // pixels are copied one to one without scaling.
                    e.Graphics.DrawImage(bitmap, e.Bounds, new System.Drawing.Rectangle(System.Drawing.Point.Empty, e.Bounds.Size), System.Drawing.GraphicsUnit.Pixel);
                }
            }
        }

        /// <summary>
        /// Returns the row height as the truncated measured title height plus padding, and 16 when
        /// there are no arguments. For a title that measures 15.6 px, a header gets 15 + 12 = 27
        /// and a button gets 15 + 9 = 24.
        /// </summary>
        public override int MeasureItem(GenericSizableListBoxMeasureItemEventArgs<GroupedButtonListItem<T>> e)
        {
            if (e == null) return 16;
            var headerItem = e.Item as GroupedButtonListHeader<T>;

            if (headerItem != null)
            {
                var encSize = e.Graphics.MeasureString(headerItem.Item.Title, e.Font);
                return (int)encSize.Height + 12;
            }


            var standarditem = e.Item as GroupedButtonListButton<T>;
            if (standarditem != null)
            {
                var lbli = standarditem;

                if (lbli.IsInert)
                {
                    using (var sf = new System.Drawing.StringFormat())
                    {
                        sf.Trimming = System.Drawing.StringTrimming.Word;

                        // Wrapping width is the client width minus 10, or minus the image width
                        // plus 14 when there is an image. A 200 px client with a 16 px image wraps
                        // at 170 px.
                        var encSize = e.Graphics.MeasureString(standarditem.Item.Title,
                            e.Font,
                            e.ClientRectangle.Width - (lbli.Item.Image == null ? 10 : lbli.Item.Image.Width + 14),
                            sf);

                        return (int)encSize.Height + 9;
                    }
                }
                else
                {
                    var encSize = e.Graphics.MeasureString(standarditem.Item.Title, e.Font);
                    return (int)encSize.Height + 9;
                }
            }

            // Any other GroupedButtonListItem subclass is measured as a single line.
            var mSize = e.Graphics.MeasureString(e.Item.Item.Title, e.Font);
            return (int)mSize.Height + 9;
        }

        /// <summary>
        /// Paints a header: a gradient shape with a rounded top-left corner, a 4 px colour strip
        /// along the bottom, an optional image, and a bold title cut off with an ellipsis.
        /// </summary>
        private void DrawHeader(GenericSizableListBoxDrawItemEventArgs<GroupedButtonListItem<T>> e, System.Drawing.Graphics offScreenGraphics)
        {
            using (System.Drawing.Brush brush = new System.Drawing.SolidBrush(_fontColor))
            {
                offScreenGraphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

                using (var arrowPath = new System.Drawing.Drawing2D.GraphicsPath())
                {
                    arrowPath.AddLine(e.Bounds.Width, e.Bounds.Height, 0, e.Bounds.Height);
                    // The arc's bounding square is half the row height, so a 28 px row gets a
                    // corner of radius 7. It sweeps from the left edge up to the top edge, and the
                    // path joins it to the neighbouring lines.
                    arrowPath.AddArc(new System.Drawing.Rectangle(System.Drawing.Point.Empty, new System.Drawing.Size(e.Bounds.Height / 2, e.Bounds.Height / 2)), 180, 90);
                    arrowPath.AddLine(e.Bounds.Width, 0, e.Bounds.Width - 2, 0);
                    arrowPath.CloseFigure();

                    // The gradient runs from the header colour merged with the background (weight
                    // 192) on the left to the plain background on the right.
                    using (var linear = new System.Drawing.Drawing2D.LinearGradientBrush(e.Bounds, Helper.ColorHelper.MergeTo(((GroupedButtonListHeader<T>)e.Item).Color, e.BackColor, 192), e.BackColor, System.Drawing.Drawing2D.LinearGradientMode.Horizontal))
                    {
                        offScreenGraphics.FillPath(linear, arrowPath);
                    }
                }

                // A 4 px strip at the bottom of the row that fades from the full header colour to
                // the background.
                var bottomShadow = new System.Drawing.Rectangle(0, e.Bounds.Height - 4, e.Bounds.Width, 4);

                using (var linear = new System.Drawing.Drawing2D.LinearGradientBrush(bottomShadow, ((GroupedButtonListHeader<T>)e.Item).Color, e.BackColor, System.Drawing.Drawing2D.LinearGradientMode.Horizontal))
                {
                    offScreenGraphics.FillRectangle(linear, bottomShadow);
                }

                T item = e.Item.Item;
                int left = 6;

                if (item.Image != null)
                {
                    var height = item.Image.Height;
                    var width = item.Image.Width;
                    var top = (e.Bounds.Height - height) / 2;

                    // The text starts 4 px right of the image, which is drawn at x = 6; with no
                    // image the text starts at 6.
                    left = 6 + width + 4;
                    offScreenGraphics.DrawImage(item.Image, 6, top, width, height);
                }

                using (var headerFont = new System.Drawing.Font(e.Font, System.Drawing.FontStyle.Bold))
                {
                    var width = e.Bounds.Width - left;
                    var size = e.Graphics.MeasureString(item.Title, headerFont);
                    // Vertical centring uses the bold font's measured height, and the text
                    // rectangle is exactly that tall.
                    var y = (e.Bounds.Height - size.Height) / 2;

                    using (var stringFormat = new System.Drawing.StringFormat())
                    {
                        stringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;
                        stringFormat.Alignment = System.Drawing.StringAlignment.Near;
                        stringFormat.LineAlignment = System.Drawing.StringAlignment.Center;
                        stringFormat.FormatFlags = System.Drawing.StringFormatFlags.LineLimit;

                        offScreenGraphics.DrawString(item.Title, headerFont, brush, new System.Drawing.RectangleF(left, y, width - 4, (int)size.Height), stringFormat);
                    }

                }

            }
        }

        /// <summary>
        /// Selected, non-inert rows get a rounded outline drawn in the background darkened by 64,
        /// filled with a vertical gradient. Every other row is cleared to the background colour.
        /// The image and title are then drawn on top.
        /// </summary>
        private void DrawNormalItem(GenericSizableListBoxDrawItemEventArgs<GroupedButtonListItem<T>> e, System.Drawing.Graphics offScreenGraphics)
        {
            var normalClientRectangle = new System.Drawing.Rectangle(System.Drawing.Point.Empty, e.Bounds.Size);
            using (System.Drawing.Brush brush = new System.Drawing.SolidBrush(_fontColor))
            {
                if ((e.State & System.Windows.Forms.DrawItemState.Selected) > 0 && !e.Item.IsInert)
                {
                    var darkenedBackground = Helper.ColorHelper.Darken(e.BackColor, 64);

                    // Masking with Left makes only the left button decide the case, whatever other
                    // buttons are held.
                    switch (e.MouseButtons & System.Windows.Forms.MouseButtons.Left)
                    {
                        case System.Windows.Forms.MouseButtons.Left:
                            {
                                // While the left button is held, the gradient runs from the
                                // background at the top to a colour darkened by 20 at the bottom;
                                // otherwise it runs from darkened by 30 at the top to the
                                // background.
                                var brighterBackground = Helper.ColorHelper.Darken(e.BackColor, 20);
                                using (var pen = new System.Drawing.Pen(darkenedBackground))
                                {
                                    using (var linear = new System.Drawing.Drawing2D.LinearGradientBrush(normalClientRectangle, e.BackColor, brighterBackground,
                                        System.Drawing.Drawing2D.LinearGradientMode.Vertical))
                                    {
                                        Helper.GraphicsHelper.RenderRoundedRect(offScreenGraphics, normalClientRectangle, pen, linear, true, true, 6, true);
                                    }
                                }
                                break;
                            }
                        default:
                            {
                                var darkerBackground = Helper.ColorHelper.Darken(e.BackColor, 30);
                                using (var pen = new System.Drawing.Pen(darkenedBackground))
                                {
                                    using (var linear = new System.Drawing.Drawing2D.LinearGradientBrush(normalClientRectangle, darkerBackground, e.BackColor,
                                        System.Drawing.Drawing2D.LinearGradientMode.Vertical))
                                    {
                                        Helper.GraphicsHelper.RenderRoundedRect(offScreenGraphics, normalClientRectangle, pen, linear, true, true, 6, true);
                                    }
                                }
                                break;
                            }
                    }
                }
                else
                {
                    offScreenGraphics.Clear(e.BackColor);
                }

                T item = e.Item.Item;

                int left = 6;
                if (item.Image != null)
                {
                    var height = item.Image.Height;
                    var width = item.Image.Width;
                    var top = (e.Bounds.Height - height) / 2;

                    left = 6 + width + 4;
                    offScreenGraphics.DrawImage(item.Image, 6, top, width, height);
                }

                // Keeps 4 px right of the text area, and the text rectangles below take 4 more.
                // With a 200 px row and a 16 px image: left = 26, drawableWidth = 170, and the
                // text box is 166 wide.
                var drawableWidth = e.Bounds.Width - (left + 4);
                if (e.Item.IsInert)
                {
                    using (var stringFormat = new System.Drawing.StringFormat())
                    {
                        // Inert titles are measured wrapped at drawableWidth so that the whole
                        // block can be centred vertically in the row.
                        stringFormat.Trimming = System.Drawing.StringTrimming.Word;

                        var size = e.Graphics.MeasureString(item.Title, e.Font,
                            drawableWidth, stringFormat);

                        float y = (e.Bounds.Height - size.Height) / 2;
                        offScreenGraphics.DrawString(item.Title, e.Font, brush, new System.Drawing.RectangleF(left, y, drawableWidth - 4, (int)size.Height));
                    }
                }

                else
                {
                    using (var stringFormat = new System.Drawing.StringFormat())
                    {
                        // Clickable titles stay on one line and are cut with an ellipsis when they
                        // are too long.
                        stringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;
                        stringFormat.Alignment = System.Drawing.StringAlignment.Near;
                        stringFormat.LineAlignment = System.Drawing.StringAlignment.Center;
                        stringFormat.FormatFlags = System.Drawing.StringFormatFlags.LineLimit;

                        var size = e.Graphics.MeasureString(item.Title, e.Font);
                        var y = (e.Bounds.Height - size.Height) / 2;

                        offScreenGraphics.DrawString(item.Title, e.Font, brush, new System.Drawing.RectangleF(left, y, drawableWidth - 4, (int)size.Height), stringFormat);
                    }
                }
            }
        }
        #endregion
    }
}
