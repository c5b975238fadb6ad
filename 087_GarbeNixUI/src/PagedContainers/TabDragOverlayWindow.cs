/*
 * Draws a floating, shadowed window shaped like a single tab header that follows the mouse while a
 * tab is dragged. The constructor shifts the tab rectangle right by half the tab height, sizes the
 * window around it and stores the cursor's offset from the window origin. DoMouseMove then moves
 * the window by each mouse movement relative to that offset. OnPaint fills the tab polygon in the
 * theme base color and hands border, image, text and close-button drawing to TabControlCore<T>. A
 * running left edge is carried from the image drawing to the text drawing.
 */
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using GarbeNix.UI.Theming;
using GarbeNix.UI.Windows;

namespace GarbeNix.UI.PagedContainers
{
    /// <summary>
    ///     Class for managing overlay during tab drag operations of <see cref="TabControl{TPage}" />.
    /// </summary>
    /// <typeparam name="T">The custom type of tab page.</typeparam>
    public class TabDragOverlayWindow<T> : ShadowedPathWindow where T : TabPage
    {
        private readonly Font _font;

        /// <summary>
        /// Extra top gap, passed through unchanged to TabControlCore&lt;T&gt;.DrawTabImage.
        /// </summary>
        private readonly int _imageGapTopExtra;
        private readonly T _page;
        /// <summary>
        /// Grab point: the cursor's position relative to the window's top-left at construction,
        /// including the pad + 1 shift of the tab rectangle.
        /// </summary>
        private Point _loc;
        private Rectangle _tabRect;

        /// <summary>
        ///     Required designer variable.
        /// </summary>
        private IContainer components;

        #region Constructors

        /// <summary>
        ///     Initializes a new instance of the <see cref="TabDragOverlayWindow{TPage}" /> class.
        /// </summary>
        /// <param name="screenLocation">The screen location of the tab page left top corner.</param>
        /// <param name="tabRect">The rectangle of the tab header.</param>
        /// <param name="page">tab page to draw.</param>
        /// <param name="font">The tab drawing font.</param>
        public TabDragOverlayWindow(
            Point screenLocation,
            Rectangle tabRect,
            T page,
            Font font, int imageGapTopExtra)
        {
            InitializeComponent();
            // The left of the tab rectangle and the window width both grow by half the tab height
            // plus one. A 120x24 tab gives pad 12, a tab rectangle at x 13 and a 133x25 window.
            var pad = tabRect.Height / 2;
            _tabRect = new Rectangle(pad + 1,
                                     0,
                                     tabRect.Width,
                                     tabRect.Height);

            _page = page;
            _font = font;
            _imageGapTopExtra = imageGapTopExtra;

            _loc = new Point(Cursor.Position.X - screenLocation.X + (pad + 1),
                             Cursor.Position.Y - screenLocation.Y);

            Width = tabRect.Width + 1 + pad;
            Height = tabRect.Height + 1;

            // The window's Path is the tab polygon built from the shifted rectangle; DrawTabBorder
            // fills that same path.
            Path = TabControlCore<T>.CreateTabPolygon(_tabRect);

            StartPosition = FormStartPosition.Manual;

            // Manual start position keeps the Location assigned here when the window is shown.
            Location = screenLocation;
        }

        #endregion

        /// <summary>
        /// True so the overlay appears without taking focus from the active window.
        /// </summary>
        protected override bool ShowWithoutActivation
        {
            get { return true; }
        }

        /// <summary>
        /// Reports the whole client area as the usable bounds to ShadowedPathWindow.
        /// </summary>
        protected override Rectangle UsableBounds { get { return ClientRectangle; } }

        #region Methods

        /// <summary>
        /// Shifts the window by the mouse point's distance from _loc, which keeps the grab point
        /// under the cursor. For example, _loc (30, 10) and a mouse at (35, 12) move the window 5
        /// right and 2 down. This only holds when mea uses the same coordinate frame as _loc.
        /// </summary>
        internal void DoMouseMove(MouseEventArgs mea)
        {
            Location = new Point(Location.X + (mea.X - _loc.X),
                                 Location.Y + (mea.Y - _loc.Y));
        }


        [SuppressMessage("Microsoft.Design",
            "CA1062:Validate arguments of public methods",
            MessageId = "0",
            Justification = "PaintEventArgs is never null according to R#")]
        protected override void OnPaint(PaintEventArgs e)
        {
            // The background is drawn first so the border, image, text and close button land on
            // top of the filled tab shape.
            DrawTabBorder(e.Graphics);

            TabControlCore<T>.DrawTabBorder(_tabRect, _page, e.Graphics, true, false);


            // Add the padding to the left edge.
            var left =
                (_tabRect.Left
                 + (-5)
                 + (_tabRect.Height / 2));

            // And to the right edge.
            var right = _tabRect.Right - 3;

            // left starts 5 px before the tab rectangle's left plus half its height, e.g. 13 - 5 +
            // 12 = 20 for a 24 px tab. It is passed by ref so the text starts wherever
            // DrawTabImage leaves it. right sits 3 px inside the tab's right edge.
            TabControlCore<T>.DrawTabImage(_tabRect,
                                                 _page,
                                                 e.Graphics,
                                                 right,
                                                 _imageGapTopExtra,
                                                 ref left,
                                                 true,
                                                 false, false);

            TabControlCore<T>.DrawTabText(_tabRect,
                                                _page,
                                                e.Graphics,
                                                _font,
                                                ThemeManager.CurrentTheme.EffectiveBaseColor,
                                                right,
                                                left, false);

            TabControlCore<T>.DrawTabCloseButton(_tabRect,
                                                       e.Graphics,
                                                       true,
                                                       _page.Selected,
                                                       false, true);
        }

        /// <summary>
        /// Fills the window path and outlines it in the same theme color, so the outline blends
        /// into the fill.
        /// </summary>
        private void DrawTabBorder(Graphics g)
        {
            var backColor = ThemeManager.CurrentTheme.EffectiveBaseColor;

            using (Brush br = new SolidBrush(backColor))
            {
                using (var penBord = new Pen(backColor))
                {
                    g.FillPath(br, Path);
                    g.DrawPath(penBord, Path);
                }
            }
        }
        #endregion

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

        private void InitializeComponent()
        {
            components = new Container();
            AutoScaleMode = AutoScaleMode.Font;
        }

        #endregion
    }
}
