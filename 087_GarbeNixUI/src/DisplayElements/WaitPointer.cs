using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.DisplayElements
{
    /// <summary>
    /// A busy indicator: four segments chase each other round a circle while Active. With
    /// ProgressShown the percentage is written in the middle; with ProgressSegmentShown a pie
    /// segment fills with ProgressPercent.
    /// </summary>
    public class WaitPointer : Control
    {
        private readonly Timer _timer;
        private bool _active;
        private int _angle;
        private int _progressPercent;

        public WaitPointer()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.SupportsTransparentBackColor, true);
            SetStyle(ControlStyles.Selectable, false);
            ProgressColor = Color.FromArgb(0, 130, 164);
            SegmentWidth = 14;
            SegmentBottomWidth = 7;
            _timer = new Timer { Interval = 50 };
            _timer.Tick += (s, e) =>
            {
                _angle = (_angle + 345) % 360;
                Invalidate();
            };
        }

        /// <summary>
        /// Fill-docked (as beside the Find Local Servers link of the database connector), the pointer
        /// takes its cell's size and asks the table for none. With the designer's fixed height counted,
        /// Mono's TableLayout made the row taller than the link measures itself there, and the link's
        /// auto-size and the row then resized each other without end, so the dialog never painted.
        /// </summary>
        protected override void OnDockChanged(EventArgs e)
        {
            if (Dock == DockStyle.Fill)
            {
                AutoSize = true;
            }

            base.OnDockChanged(e);
        }

        public override Size GetPreferredSize(Size proposedSize)
        {
            return Dock == DockStyle.Fill ? Size.Empty : base.GetPreferredSize(proposedSize);
        }

        [DefaultValue(false)]
        public bool Active
        {
            get { return _active; }
            set
            {
                _active = value;
                _timer.Enabled = value;
                Invalidate();
            }
        }

        public Color ProgressColor { get; set; }

        [DefaultValue(0)]
        public int ProgressPercent
        {
            get { return _progressPercent; }
            set
            {
                _progressPercent = Math.Max(0, Math.Min(100, value));
                Invalidate();
            }
        }

        [DefaultValue(false)]
        public bool ProgressSegmentShown { get; set; }

        [DefaultValue(false)]
        public bool ProgressShown { get; set; }

        public int SegmentBottomWidth { get; set; }

        public int SegmentWidth { get; set; }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                _timer.Dispose();
            }

            base.Dispose(disposing);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.SmoothingMode = SmoothingMode.HighQuality;
            int size = Math.Min(ClientSize.Width, ClientSize.Height);
            var middle = new Point(ClientSize.Width / 2, ClientSize.Height / 2);

            if (ProgressSegmentShown)
            {
                float radius = size * 7 / 24f;
                using (var brush = new SolidBrush(ColorHelper.MergeTo(ProgressColor, BackColor.A == 0 ? Color.White : BackColor, 190)))
                {
                    e.Graphics.FillPie(brush, middle.X - radius, middle.Y - radius, radius * 2, radius * 2, -90, 360f * _progressPercent / 100f);
                }
            }

            if (_active)
            {
                for (int i = 3; i >= 0; i--)
                {
                    using (var brush = new SolidBrush(Color.FromArgb(255 - i * 55, ProgressColor)))
                    {
                        DrawSegment(e.Graphics, brush, _angle + i * 15, middle, size);
                    }
                }
            }

            if (ProgressShown)
            {
                TextRenderer.DrawText(e.Graphics, _progressPercent + "%", Font, ClientRectangle, ProgressColor,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine);
            }
        }

        private void DrawSegment(Graphics graphics, Brush brush, int angle, Point middle, int size)
        {
            double radians = angle * Math.PI / 180;
            int outerX = (int)(Math.Sin(radians) * (size * 2 / 5f)) + middle.X;
            int outerY = (int)(Math.Cos(radians) * (size * 2 / 5f)) + middle.Y;
            int innerX = (int)(Math.Sin(radians) * (size * 7 / 24f)) + middle.X;
            int innerY = (int)(Math.Cos(radians) * (size * 7 / 24f)) + middle.Y;
            using (var path = new GraphicsPath())
            {
                path.AddArc(outerX - SegmentWidth / 2, outerY - SegmentWidth / 2, Math.Max(1, SegmentWidth), Math.Max(1, SegmentWidth), 360 - angle, 180);
                path.AddArc(innerX - SegmentBottomWidth / 2, innerY - SegmentBottomWidth / 2, Math.Max(1, SegmentBottomWidth), Math.Max(1, SegmentBottomWidth), 360 - angle + 180, 180);
                path.CloseFigure();
                graphics.FillPath(brush, path);
            }
        }
    }
}
