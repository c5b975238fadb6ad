/*
 * Holds the geometry that ToolTipWindowLayoutFactory.CreateLayout computes for one tooltip: the
 * window's screen rectangle, where the text, image and body sit inside it, and the fill and
 * outline paths. Setters are private, so the values are fixed once constructed.
 */
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace GarbeNix.UI.ToolTip
{
    internal class ToolTipWindowLayout
    {
        /// <summary>
        /// The constructor takes mainRectangle before imageLocation; callers must pass arguments in
        /// this order, which differs from the order of the assignments below.
        /// </summary>
        public ToolTipWindowLayout(Rectangle displayRectangle, Rectangle textRectangle, Rectangle mainRectangle, Point imageLocation, GraphicsPath mainPath, GraphicsPath outlinePath)
        {
            this.DisplayRectangle = displayRectangle;
            this.TextRectangle = textRectangle;
            this.ImageLocation = imageLocation;
            this.MainRectangle = mainRectangle;
            this.MainPath = mainPath;
            this.OutlinePath = outlinePath;
        }

        #region Properties

        public Rectangle MainRectangle { get; private set; }
        public Rectangle DisplayRectangle { get; private set; }
        public Rectangle TextRectangle { get; private set; }
        public Point ImageLocation { get; private set; }
        /// <summary>
        /// The two paths are kept exactly as passed in; this class never creates or disposes them.
        /// </summary>
        public GraphicsPath MainPath { get; private set; }
        public GraphicsPath OutlinePath { get; private set; }

        #endregion
    }
}
