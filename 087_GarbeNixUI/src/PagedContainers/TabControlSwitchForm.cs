/*
 * Shows a switcher window for choosing among tab pages supplied in order of recent use, driven by
 * Ctrl+Tab and Ctrl+Shift+Tab. The constructor copies the pages, preselects one by direction and
 * fills a ListViewX with one row per page. _currentIndex is the single selection state shared by
 * the list, the key handlers and painting. OnPaint combines a cached background with the selected
 * page's big image, screen preview and title text. Releasing Ctrl or double-clicking commits the
 * highlighted page, while Escape or losing activation closes with default(T). Callers read
 * SelectedPage after the form closes.
 */
#region

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using GarbeNix.Common;
using GarbeNix.UI.Branding;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Lists;
using GarbeNix.UI.Theming;
using Font = System.Drawing.Font;

#endregion

namespace GarbeNix.UI.PagedContainers
{
    /// <summary>
    ///     Form for switching between tab pages.
    /// </summary>
    /// <typeparam name="T">The type of page to switch between.</typeparam>
    public class TabControlSwitchForm<T> : Form where T : ITabPage
    {
        /// <summary>
        /// Copy of the constructor's sequence; its indices match both the list row indices and the
        /// image-list indices.
        /// </summary>
        private readonly List<T> _pageStack;
        /// <summary>
        /// Header band, separator and icon, rendered once on first paint and reused by every later
        /// paint.
        /// </summary>
        private Bitmap _backgroundImage;
        /// <summary>
        /// Set by the first CloswWithSelection call so that later calls can't replace SelectedPage
        /// or call Close again.
        /// </summary>
        private bool _closing;
        /// <summary>
        /// Index of the highlighted page; every paint and commit reads the page at this index.
        /// </summary>
        private int _currentIndex;

        #region Construtor

        /// <summary>
        ///     Initializes a new instance of the <see cref="TabControlSwitchForm{T}" /> class.
        /// </summary>
        /// <param name="pageStack">The pages in the order or recent usage.</param>
        /// <param name="direction">The direction to switch.</param>
        public TabControlSwitchForm(IEnumerable<T> pageStack, TabControlSwitchDirection direction)
        {
            if (pageStack == null)
            {
                throw new ArgumentNullException("pageStack");
            }

            InitializeComponent();
            _pageStack = new List<T>(pageStack);

            switch (direction)
            {
                case TabControlSwitchDirection.Forward:
                    // Forward preselects the previously used page, at index 1. With a single page
                    // it falls back to index 0.
                    _currentIndex = _pageStack.Count > 1 ? 1 : 0;
                    break;
                case TabControlSwitchDirection.Back:
                    // Back preselects the last page in the sequence.
                    _currentIndex = _pageStack.Count - 1;
                    break;
            }

            // Images are added in the same order as the rows, so row i's sub-item uses image index
            // i. Pages without an Image get a blank placeholder so the indices stay aligned.
            listViewImageList.Images.Clear();
            var col = new ListViewXColumn(string.Empty, ContentAlignment.MiddleLeft);

            listViewX1.Columns.Add(col);
            // A single column spanning the list's width; the designer hides its header.
            col.Width = listViewX1.Width;

            for (var i = 0; i < _pageStack.Count; i++)
            {
                listViewImageList.Images.Add(_pageStack[i].Image ?? Properties.Resources.Blank);
                var item = new ListViewXItem();

                var subItem = new ListViewXTextSubItem(_pageStack[i].DisplayTitle);
                subItem.ImageIndex = i;

                item.SubItems.Add(subItem);

                if (i == _currentIndex)
                {
                    item.Selected = true;
                }
                listViewX1.Items.Add(item);
            }
        }

        #endregion Construtor

        #region Public Properties

        /// <summary>
        ///     Gets the page that was ultimately selected.
        /// </summary>
        public T SelectedPage { get; private set; }

        #endregion Public Properties

        #region Overridden Methods

        /// <summary>
        /// Losing activation closes with default(T), unless a page was already committed.
        /// </summary>
        protected override void OnDeactivate(EventArgs e)
        {
            CloswWithSelection(default(T));
        }

        [SuppressMessage("Microsoft.Design",
            "CA1062:Validate arguments of public methods",
            MessageId = "0",
            Justification = "PaintEventArgs is never null according to R#")]
        protected override void OnPaint(PaintEventArgs e)
        {
            // Darkened theme color shared by the header band and the frame around the screen
            // preview.
            var titleBackColor = ColorHelper.Darken(ThemeManager.CurrentTheme.EffectiveBaseColor, 30);

            float factor;
            // Built once at the client size on first paint; later paints copy it instead of
            // redrawing the header and icon.
            if (_backgroundImage == null)
            {
                var workWidth = ClientSize.Width;
                var workHeight = ClientSize.Height;

                _backgroundImage = new Bitmap(workWidth, workHeight, e.Graphics);
                using (var g = Graphics.FromImage(_backgroundImage))
                {
                    g.SmoothingMode = SmoothingMode.None;
                    g.Clear(ThemeManager.CurrentTheme.EffectiveBaseColor);

                    // 64 px header band with a white separator at y 64; the title text is later
                    // centered vertically inside this band.
                    var blockRect = new Rectangle(0, 0, workWidth, 64);
                    using (Brush bkgBrush = new SolidBrush(titleBackColor))
                    {
                        g.FillRectangle(bkgBrush, blockRect);
                    }

                    g.DrawLine(Pens.White, 0, 64, workWidth, 64);

                    g.SmoothingMode = SmoothingMode.HighQuality;
                    WorkbenchIcon.Draw(g, new SizeF(150, 150), new PointF(74, Height - 175), 255, Color.White);
                }
            }

            // Background and page images are composed off-screen, then copied to the screen in one
            // draw.
            using (var b = new Bitmap(ClientSize.Width, ClientSize.Height, e.Graphics))
            {
                using (var g = Graphics.FromImage(b))
                {
                    g.DrawImageUnscaled(_backgroundImage, 0, 0);
                    g.SmoothingMode = SmoothingMode.HighQuality;
                    var image = _pageStack[_currentIndex].BigImage;
                    if (image != null)
                    {
                        // The big page image is scaled to 48x48 at the header's left.
                        g.DrawImage(image, 16, 8, 48, 48);
                    }

                    var screenImage = _pageStack[_currentIndex].ScreenImage;

                    if (screenImage != null)
                    {
                        // The preview gets a 10 px margin and is centered in a 270 px column
                        // starting at x 12, left of the list at x 298. For example, a 200x150
                        // screen image gives a 220x170 block at x 37, with the image drawn at (47,
                        // 88).
                        var blockHeight = screenImage.Height + 20;

                        var blockWidth = screenImage.Width + 20;

                        var blockX = 12 + (270 - blockWidth) / 2;
                        var blockRect = new Rectangle(blockX, 78, blockWidth, blockHeight);
                        using (Brush blockBrush = new SolidBrush(titleBackColor))
                        {
                            g.FillRectangle(blockBrush, blockRect);
                        }

                        g.DrawImageUnscaled(screenImage, blockX + 10, 88);
                    }
                }

                e.Graphics.DrawImageUnscaled(b, 0, 0);
            }

            /* Draw title text */
            factor = ControlHelper.GetAutoScaleModeFontSizeFactor(this, e.Graphics);
            // Font sizes are multiplied by the form's auto-scale font factor so the text matches
            // the scaled layout.
            using (var fontTitle = new Font("Segoe UI", 12f * factor, FontStyle.Regular, GraphicsUnit.Point))
            {
                using (var fontSubtitle = new Font("Segoe UI", 9f * factor, FontStyle.Regular, GraphicsUnit.Point))
                {
                    var title = _pageStack[_currentIndex].DisplayTitle;
                    var subtitle = _pageStack[_currentIndex].Subtitle;

                    var titleSize = TextRenderer.MeasureText(e.Graphics,
                        title,
                        fontTitle,
                        new Size(0, 0),
                        TextFormatFlags.NoPadding);
                    var subtitleSize = string.IsNullOrEmpty(subtitle)
                                           ? new Size(0, 0)
                                           : TextRenderer.MeasureText(e.Graphics,
                                               title,
                                               fontSubtitle,
                                               new Size(0, 0),
                                               TextFormatFlags.NoPadding);

                    // Title and subtitle are stacked and centered in the 64 px header; e.g.
                    // heights 22 and 15 total 37, so the block starts at y 13. The block starts at
                    // x 80, right of the icon, and keeps a 16 px right margin.
                    var totalHeight = titleSize.Height + subtitleSize.Height;

                    var blockRect = new Rectangle(80,
                                                  (64 - totalHeight) / 2,
                                                  ClientRectangle.Width - 96,
                                                  totalHeight);

                    TextRenderer.DrawText(e.Graphics,
                                          title,
                                          fontTitle,
                                          blockRect,
                                          Color.WhiteSmoke,
                                          TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis |
                                          TextFormatFlags.NoPadding);
                    // The subtitle is drawn below the title only when it is non-empty, matching
                    // the zero height measured for that case.
                    if (!string.IsNullOrEmpty(subtitle))
                    {
                        Rectangle r = new Rectangle(blockRect.Left,
                                                          blockRect.Top + titleSize.Height,
                                                          blockRect.Width,
                                                          subtitleSize.Height);

                        TextRenderer.DrawText(e.Graphics,
                                                    subtitle,
                                                    fontSubtitle,
                                                    r,
                                                    ColorHelper.Darken(Color.WhiteSmoke, 16),
                                                    TextFormatFlags.WordBreak | TextFormatFlags.WordEllipsis |
                                                    TextFormatFlags.NoPadding);
                    }
                }
            }
        }

        /// <summary>
        /// Left empty because OnPaint covers the client area with its composed bitmap, so no
        /// separate background erase is needed.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }

        #endregion Overridden Methods

        #region Private Methods

        /// <summary>
        /// Records the outcome and closes once. The _closing flag makes the first call win, so a
        /// later call, such as from OnDeactivate while the form closes, can't overwrite the result.
        /// </summary>
        private void CloswWithSelection(T page)
        {
            if (!_closing)
            {
                SelectedPage = page;
                _closing = true;
                Close();
            }
        }

        private void ListViewDoubleClick(object sender, EventArgs e)
        {
            // Commits the page at _currentIndex.
            CloswWithSelection(_pageStack[_currentIndex]);
        }

        private void ListViewSelectedIndexChanged(object sender, EventArgs e)
        {
            // Keeps _currentIndex in step with mouse or keyboard selection in the list. A null
            // selection keeps the last index, so painting and commit still have a page.
            if (listViewX1.SelectedItem != null)
            {
                _currentIndex = listViewX1.SelectedItem.Index;
                Invalidate();
            }
        }

        /// <summary>
        /// Moves the highlight one page, wrapping at either end. With 4 pages, Forward from index 3
        /// gives 0 and Back from 0 gives 3. The row is then selected and scrolled into view, and
        /// the preview is repainted.
        /// </summary>
        private void Select(TabControlSwitchDirection direction)
        {
            switch (direction)
            {
                case TabControlSwitchDirection.Forward:
                    _currentIndex++;
                    if (_currentIndex >= _pageStack.Count)
                    {
                        _currentIndex = 0;
                    }
                    break;
                case TabControlSwitchDirection.Back:
                    _currentIndex--;
                    if (_currentIndex < 0)
                    {
                        _currentIndex = _pageStack.Count - 1;
                    }
                    break;
            }

            listViewX1.Items[_currentIndex].Selected = true;

            listViewX1.MakeItemVisible(listViewX1.Items[_currentIndex]);

            Invalidate();
        }

        private void TabControlSwitchFormKeyDown(object sender, KeyEventArgs e)
        {
            // Ctrl+Shift+Tab is tested first because a Ctrl+Tab test alone would also match it.
            // KeyPreview lets the form see these keys before the list does.
            if (e.Control && e.Shift && (e.KeyCode == Keys.Tab))
            {
                Select(TabControlSwitchDirection.Back);
            }
            else if (e.Control && (e.KeyCode == Keys.Tab))
            {
                Select(TabControlSwitchDirection.Forward);
            }
            else if (e.KeyCode == Keys.Escape)
            {
                // Escape cancels with no selection; suppressing the key press keeps it from
                // reaching the list.
                e.SuppressKeyPress = true;
                CloswWithSelection(default(T));
            }
        }

        private void TabControlSwitchFormKeyUp(object sender, KeyEventArgs e)
        {
            // Releasing Ctrl commits the highlighted page, so the user holds Ctrl while pressing
            // Tab to cycle and lets go to choose.
            if (e.KeyCode == Keys.ControlKey)
            {
                CloswWithSelection(_pageStack[_currentIndex]);
            }
        }

        #endregion Private Methods

        #region Deisgner

        /// <summary>
        ///     Required designer variable.
        /// </summary>
        private IContainer components;

        private ListViewX listViewX1;

        private ImageList listViewImageList;

        #endregion Deisgner

        #region Windows designer code

        /// <summary>
        ///     Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing">
        ///     <c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only
        ///     unmanaged resources.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The list fills the right part of the 645x440 client area, beside the 270 px preview
        /// column that OnPaint lays out.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            listViewImageList = new ImageList(components);
            listViewX1 = new ListViewX();
            SuspendLayout();
            //
            // listViewImageList
            //
            listViewImageList.ColorDepth = ColorDepth.Depth32Bit;
            listViewImageList.ImageSize = new Size(16, 16);
            listViewImageList.TransparentColor = Color.Transparent;
            //
            // listViewX1
            //
            listViewX1.BackColor = Color.Transparent;
            listViewX1.HeadersStyle = ColumnHeadersStyle.Invisible;
            listViewX1.InnerPadding = new Padding(4);
            listViewX1.Location = new Point(298, 78);
            listViewX1.Font = new Font("Segoe UI", 10F);
            listViewX1.Name = "listViewX1";
            listViewX1.NonSelectedItemImagesHaveReducedSaturation = true;
            listViewX1.Size = new Size(335, 350);
            listViewX1.ForeColor = Color.White;
            listViewX1.SmallImages = listViewImageList;
            listViewX1.TabIndex = 3;
            listViewX1.DoubleClick += ListViewDoubleClick;
            listViewX1.SelectedIndexChanged += ListViewSelectedIndexChanged;
            //
            // TabControlSwitchForm
            //
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.WhiteSmoke;
            ClientSize = new Size(645, 440);
            Controls.Add(listViewX1);
            DoubleBuffered = true;
            FormBorderStyle = FormBorderStyle.None;
            KeyPreview = true;
            Name = "TabControlSwitchForm";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = string.Empty;
            KeyUp += TabControlSwitchFormKeyUp;
            KeyDown += TabControlSwitchFormKeyDown;
            ResumeLayout(false);
        }

        #endregion
    }
}
