/*
 * Supplies factory functions that take a range's text bounds and return a new WPF element to draw
 * as an adornment over that range. Three of them return the coloured span-indicator boxes, Fade
 * returns a rectangle filled with a shared white-based brush, and Squiggle returns a zig-zag line
 * as wide as the range. Each call of a delegate builds a new element, so no element is shared
 * between two adornments, while the Fade brush is shared by every rectangle.
 */
using System;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Adornments;
using ActiproSoftware.Windows.Extensions;
using System.Windows;
using System.Windows.Media;
using System.Windows.Shapes;
using GarbeNix.SqlEditor.Helper;

namespace GarbeNix.SqlEditor.EditorServices.Adornments
{

    internal static class AdornmentFactory
    {
        /// <summary>
        /// Built once from white with ToTransparent(0.5f) and reused as the fill of every Fade
        /// rectangle.
        /// </summary>
        static readonly SolidColorBrush TransparentWhiteBrush = Colors.White.ToTransparent(0.5f).ToSolidColorBrush();

        public static Func<TextBounds, FrameworkElement> Fade
        {
            get { return bounds => new Rectangle { Fill = TransparentWhiteBrush }; }
        }

        public static Func<TextBounds, FrameworkElement> FirstColumn
        {
            get { return bounds => new SpanIndicatorFirstColumn(); }
        }

        public static Func<TextBounds, FrameworkElement> SecondColumn
        {
            get { return bounds => new SpanIndicatorSecondColumn(); }
        }

        public static Func<TextBounds, FrameworkElement> Source
        {
            get { return bounds => new SpanIndicatorSource(); }
        }

        /// <summary>
        /// The colour is captured once; the width is read from the bounds on every call, so each
        /// squiggle matches the range it is drawn for.
        /// </summary>
        public static Func<TextBounds, FrameworkElement> Squiggle(Color color)
        {
            return bounds => Create(color, bounds.Width);
        }


        /// <summary>
        /// Draws a polyline whose y values cycle through the offset pattern every 4 units of x. For
        /// width 5 the points are (0,1.5), (1.5,0.5), (2.5,1.5), (3.5,2.5), (4.5,1.5). For a width
        /// of 1 or less the loop adds no segment and only the start point remains.
        /// </summary>
        private static Path Create(Color color, double width)
        {
            var pathFigure = new PathFigure();
            var pathGeometry = new PathGeometry();
            var path = new Path();
            double[] offsetPattern = { 1.5, 0.5, 1.5, 2.5 };

            pathFigure.StartPoint = new Point(0, offsetPattern[0]);

            for (int i = 1; i < width; i++)
                pathFigure.Segments.Add(new LineSegment { Point = new Point(i + 0.5, offsetPattern[i % offsetPattern.Length]) });

            pathGeometry.Figures.Add(pathFigure);

            path.StrokeStartLineCap = PenLineCap.Flat;
            path.StrokeEndLineCap = PenLineCap.Flat;
            path.StrokeThickness = .5;
            path.Data = pathGeometry;
            path.Stroke = color.ToSolidColorBrush();
            // Bottom alignment with a height of 3 keeps the line on the lower edge of the bounds,
            // and all y values from 0.5 to 2.5 fall inside that height.
            path.VerticalAlignment = VerticalAlignment.Bottom;
            path.Height = 3;
            return path;
        }
    }
}
