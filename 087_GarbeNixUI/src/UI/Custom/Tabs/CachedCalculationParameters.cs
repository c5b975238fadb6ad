/*
 * Holds a fixed set of layout values: three rectangles, an image point and two graphics paths, all
 * supplied once through the constructor and readable afterward.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace UI.Custom.Tabs
{
    class CachedCalculationParameters
    {
        /// <summary>
        /// The values are stored as given, with no checks; GraphicsPath is a class, so the object
        /// keeps references to the caller's paths rather than copies.
        /// </summary>
        public CachedCalculationParameters(Rectangle displayRectangle, Rectangle textRectangle, Rectangle mainRectangle, Point imageLocation, GraphicsPath mainPath, GraphicsPath outlinePath)
        {
            this.DisplayRectangle = displayRectangle;
            this.TextRectangle = textRectangle;
            this.ImageLocation = imageLocation;
            this.MainRectangle = mainRectangle;
            this.MainPath = mainPath;
            this.OutlinePath = outlinePath;
        }

        public Rectangle DisplayRectangle { get; private set; }
        public Rectangle TextRectangle { get; private set; }
        public Point ImageLocation { get; private set; }
        public Rectangle MainRectangle { get; private set; }
        /// <summary>
        /// Private setters stop outside writes to the property, but the referenced path itself can
        /// still be changed or disposed elsewhere.
        /// </summary>
        public GraphicsPath MainPath { get; private set; }
        public GraphicsPath OutlinePath { get; private set; }

    }
}
