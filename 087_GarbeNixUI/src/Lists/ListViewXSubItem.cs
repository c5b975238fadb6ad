namespace GarbeNix.UI.Lists
{
    using System;
    using System.Drawing;
    using System.Drawing.Drawing2D;

    /// <summary>Base class for sub items of a ListViewX item.</summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage(
        "Microsoft.Naming", 
        "CA1702:CompoundWordsShouldBeCasedCorrectly",
        MessageId = "SubItem",
        Justification = "Changing this to 'Subitem' would reduce clarity.")]
    public abstract class ListViewXSubItem
    {
        /// <summary>
        /// Pixels left between the image and the text; ContentBounds starts this far to the right
        /// of the image.
        /// </summary>
        private const int ImageToContentSeperation = 2;
        private bool _hovered;
        private Image _imageCache;
        private int _imageRotation;
        /// <summary>
        /// Only stored here and invalidated on change; painting in this class never reads it.
        /// </summary>
        private bool _canOverflowToOtherColumns = true;
        /// <summary>
        /// -1 means no image by index; ImageTag takes priority over this when it is non-empty.
        /// </summary>
        private int _imageIndex = -1;
        private string _imageTag = string.Empty;
        private bool _visible = true;

        /// <summary>Called when the control needs to paint the content of the subitem.</summary>
        /// <param name="graphics">Graphics to paint with.</param>
        /// <param name="clipRect">Rectangle outside which the content should not be painted.</param>
        /// <param name="innerHeight">Height of the inner part of the item.</param>
        public abstract void ContentPaint(
            Graphics graphics, Rectangle clipRect, int innerHeight);

        /// <summary>Compares the subitem to another and returns a value stating how they relate.</summary>
        /// <param name="other">Item to compare with.</param>
        /// <returns>An index stating how the items relate.</returns>
        protected abstract int CompareToInternal(ListViewXSubItem other);

        /// <summary>Constructor.</summary>
        protected ListViewXSubItem()
        {
        }

        /// <summary>Gets the bound of the subitem.</summary>
        public Rectangle Bounds
        {
            get
            {
                // Throws InvalidOperationException when the subitem has not been added to an item,
                // so Bounds is only valid once attached.
                AssertItem();
                
                // A hidden subitem or a hidden column yields an empty rectangle, which keeps Paint
                // from drawing it.
                if (!_visible)
                {
                    return Rectangle.Empty;
                }

                if (!Column.Visible)
                {
                    return Rectangle.Empty;
                }

                Rectangle b = Item.Bounds;

                System.Collections.ObjectModel.ReadOnlyCollection<ListViewXColumn> columns = Item.VisibleReorderedColumns;
                int left = Item.GetSubItemLeft(this, columns);
                int width = Item.GetSubItemWidth(this, columns);

                // Padding is taken off each side, e.g. left 100, width 80 and padding 2 on every
                // side give X 102 and width 76.
                var r = new Rectangle(
                    left + Item.Padding.Left,
                    b.Top + Item.Padding.Top,
                    width - Item.Padding.Horizontal,
                    b.Height - Item.Padding.Vertical);

                // Clips to the item bounds so that padding or a wide column never pushes the
                // rectangle outside the item row.
                r.Intersect(b);
                return r;
            }
        }

        /// <summary>Gets or sets whether the subitem can overflow to other columns.</summary>
        public bool CanOverflowToOtherColumns
        {
            get
            {
                return _canOverflowToOtherColumns;
            }

            set
            {
                if (value != _canOverflowToOtherColumns)
                {
                    _canOverflowToOtherColumns = value;
                    Invalidate();
                }
            }
        }

        /// <summary>Gets the associated column.</summary>
        public ListViewXColumn Column
        {
            get
            {
                AssertItem();
                return Item.ColumnForSubItem(this);
            }
        }

        /// <summary>Gets or sets the content align to use over the column align or null to use column align.</summary>
        public ContentAlignment? ContentAlign
        {
            get
            {
                return Alignment;
            }

            set
            {
                // Alignment and ContentAlign share the same storage; null falls back to the column
                // alignment.
                Alignment = value;
                Invalidate();
            }
        }

        /// <summary>Gets the content bounds of the subitem all accounted for.</summary>
        public Rectangle ContentBounds
        {
            get
            {
                Rectangle b = Bounds;
                Image i = Image;

                if (i == null)
                {
                    return b;
                }

                // Content begins after the image plus the 2-pixel gap, e.g. a 16-pixel image at X
                // 10 gives content X 28 and width reduced by 18.
                return new Rectangle(
                    b.X + i.Width + ImageToContentSeperation,
                    b.Y,
                    b.Width - (i.Width + ImageToContentSeperation),
                    b.Height);
            }
        }

        /// <summary>Gets the image bound of the subitem.</summary>
        public Rectangle ImageBounds
        {
            get
            {
                AssertItem();

                Image i = Image;
                if (i == null)
                {
                    return Rectangle.Empty;
                }

                Rectangle b = Bounds;
                // Centres the image vertically and adds one pixel, e.g. bounds height 20 and image
                // height 16 give a top offset of 3.
                return new Rectangle(
                    b.X,
                    b.Y + ((Bounds.Height - i.Height) / 2) + 1,
                    i.Width,
                    i.Height);
            }
        }

        /// <summary> Gets or sets the index of the image. </summary>
        public int ImageIndex
        {
            get
            {
                return _imageIndex;
            }

            set
            {
                if (value != _imageIndex)
                {
                    _imageIndex = value;
                    // The cached image came from the old index, so it is dropped and looked up
                    // again on the next paint.
                    _imageCache = null;
                    Invalidate();
                }
            }
        }

        /// <summary>Gets or sets the image rotation.</summary>
        public int ImageRotation
        {
            get
            {
                // Normalises to 0..359 for angles above -360, e.g. -90 gives 270 and 450 gives 90.
                return ((_imageRotation < 0 ? 360 + _imageRotation : _imageRotation) % 360);
            }

            set
            {
                if (value != _imageRotation)
                {
                    _imageRotation = value;
                    // Rotation does not change the image itself, so only the image area is
                    // repainted and the cache is kept.
                    InvalidateImage();
                }
            }
        }

        /// <summary>Gets or sets the image tag.</summary>
        public string ImageTag
        {
            get
            {
                return _imageTag;
            }

            set
            {
                if (value != _imageTag)
                {
                    _imageTag = value;
                    _imageCache = null;
                    Invalidate();
                }
            }
        }

        /// <summary>Gets the associated parent item.</summary>
        public ListViewXItem ParentItem
        {
            get
            {
                AssertItem();
                return Item;
            }
        }

        /// <summary>Gets or sets whether the item is visible.</summary>
        public bool Visible
        {
            get
            {
                return _visible;
            }

            set
            {
                if (value != _visible)
                {
                    _visible = value;
                    // Item may be null before the subitem is attached, so the repaint is skipped
                    // in that case.
                    if (Item != null)
                    {
                        Item.Invalidate();
                    }
                }
            }
        }

        /// <summary>Gets or sets whether the subitem is currently hovered.</summary>
        internal bool HoveredInternal
        {
            get
            {
                return _hovered;
            }

            set
            {
                if (_hovered != value)
                {
                    _hovered = value;
                    // Reports a hover that is not caused by the mouse leaving; OnUnHovered handles
                    // that case.
                    OnHoveredChanged(value, false);
                }
            }
        }

        /// <summary>Gets or sets the associated item.</summary>
        internal ListViewXItem Item { get; set; }

        /// <summary>Gets or sets the alignment of the item subitem over the column align, or null to use column align.</summary>
        protected ContentAlignment? Alignment { get; set; }

        /// <summary>Gets the associated image or null if none exists.</summary>
        protected Image Image
        {
            get
            {
                AssertItem();

                // Returns the cached image without a new lookup; setting a new key or index clears
                // the cache.
                if (_imageCache != null)
                {
                    return _imageCache;
                }

                // Tag is checked first, so the index is ignored whenever a tag is set.
                if (!string.IsNullOrEmpty(_imageTag))
                {
                    _imageCache = Item.GetImageByKey(_imageTag);
                }
                else if (_imageIndex != -1)
                {
                    _imageCache = Item.GetImageByIndex(_imageIndex);
                }

                return _imageCache;
            }
        }

        /// <summary>Compares the subitem to another and returns a value stating how they relate.</summary>
        /// <param name="other">Item to compare with.</param>
        /// <returns>An index stating how the items relate.</returns>
        public int CompareTo(ListViewXSubItem other)
        {
            return CompareToInternal(other);
        }

        /// <summary>Invalidates the subitem bounds.</summary>
        public void Invalidate()
        {
            // Repaints are skipped while detached or hidden, since there are no bounds to
            // invalidate then.
            if (Item != null && _visible)
            {
                Item.InvalidateSubItem(this);
            }
        }

        /// <summary>Invalidates the subitem image.</summary>
        public void InvalidateImage()
        {
            if (Item != null && _visible)
            {
                Item.InvalidateSubItemImage(this);
            }
        }

        /// <summary>Paints the subitem.</summary>
        /// <param name="graphics">Graphics to paint with.</param>
        /// <param name="clipRect">Rectangle outside which the content should not be painted.</param>
        /// <param name="innerHeight">Height of the inner part of the item.</param>
        public void Paint(Graphics graphics, Rectangle clipRect, int innerHeight)
        {
            AssertItem();

            // Each part is tested against clipRect on its own so that a partial repaint draws only
            // the regions that changed.
            if (!Bounds.IntersectsWith(clipRect))
            {
                return;
            }

            if (ImageBounds.IntersectsWith(clipRect))
            {
                PaintImage(graphics);
            }

            if (!ContentBounds.IntersectsWith(clipRect))
            {
                return;
            }

            ContentPaint(graphics, clipRect, innerHeight);
        }

        /// <summary>Clears the cached image so a new will be created.</summary>
        internal void InvalidateImageCache()
        {
            _imageCache = null;
        }

        /// <summary>Raises the unhovered event.</summary>
        /// <param name="fromMouseOut">Whether the reason it is unhovered is because the mouse has left the item.</param>
        internal void OnUnHovered(bool fromMouseOut)
        {
            if (_hovered)
            {
                _hovered = false;
                OnHoveredChanged(false, fromMouseOut);
            }
        }

        /// <summary>Tests whether the item is added to a list item.</summary>
        protected void AssertItem()
        {
            if (Item == null)
            {
                throw new InvalidOperationException("Operation only valid when added to a list item.");
            }
        }

        /// <summary>Called when the hovered state changes.</summary>
        /// <param name="value">Whether the subitem is hovered or not.</param>
        /// <param name="fromMouseOut">Whether the item was unhoverd by the mouse leaving the control or by another item being hovered.</param>
        protected virtual void OnHoveredChanged(bool value, bool fromMouseOut)
        {
        }

        /// <summary>Notifies the item that a property used for sorting has changed.</summary>
        protected void OnSortPropertyChanged()
        {
            // Item is used without a null check here, so this must only be called once the subitem
            // is attached.
            if (Item.AddedToList)
            {
                Item.OnSortPropertyChanged(Column);
            }
        }

        private void PaintImage(Graphics graphics)
        {
            Image image = Image;
            if (image == null)
            {
                return;
            }

            Rectangle b = ImageBounds;

            // The current transform is saved and put back afterwards so the rotation does not
            // affect later drawing on the same Graphics.
            Matrix gt = graphics.Transform;
            using (var rotation = new Matrix())
            {
                // Rotates about the image centre so the image turns in place inside its bounds.
                rotation.RotateAt(ImageRotation, new PointF(b.Left + (image.Width / 2), b.Top + (image.Height / 2)));
                // This replaces the existing transform rather than combining with it, so any
                // scroll or offset already set on the Graphics does not apply while the image is
                // drawn.
                graphics.Transform = rotation;

                graphics.DrawImageUnscaled(image, b);
            }

            graphics.Transform = gt;
        }
    }
}
