/*
 * Supplies a text decoration for a bool binding: false, or any non-bool value, yields a tiled red
 * zigzag underline, and true yields a transparent zero-width decoration. Both collections are
 * built once per converter instance, and the same objects are returned on every call.
 */
namespace GarbeNix.CarbonFramework.UI.Converters
{
    using System;
    using System.Windows;
    using System.Windows.Data;
    using System.Windows.Media;
    using System.Windows.Shapes;
    using System.Collections.Generic;

    public class BoolToTextDecorationsConverter : IValueConverter
    {
        /// <summary>
        /// The zigzag runs through (0,1), (1,0), (2,2) and (3,1) inside a 3 by 2 viewbox. The
        /// viewport scales each copy to 6 by 4 units, starts it 0.8 below the decoration origin and
        /// tiles it along the text, and a 6-unit pen draws it.
        /// </summary>
        private readonly TextDecorationCollection _displayValue = new TextDecorationCollection
        {
            new TextDecoration
            {
                Pen = new Pen
                {
                    Brush = new VisualBrush
                    {
                        Visual = new Path
                        {
                            Data = new PathGeometry(new List<PathFigure>
                            {
                                new PathFigure(new Point(0, 1),
                                    new List<PathSegment>
                                    {
                                        new LineSegment(new Point(1, 0), true),
                                        new LineSegment(new Point(2, 2), true),
                                        new LineSegment(new Point(3, 1), true)
                                    }, false)}),

                            Stroke = Brushes.Red,
                            StrokeThickness = 0.2,
                            StrokeStartLineCap = PenLineCap.Square,
                            StrokeEndLineCap = PenLineCap.Square,
                        },
                        Viewbox = new Rect(0, 0, 3, 2),
                        ViewboxUnits = BrushMappingMode.Absolute,
                        Viewport = new Rect(0.0, 0.8, 6, 4),
                        ViewportUnits = BrushMappingMode.Absolute,
                        TileMode = TileMode.Tile
                    },
                    Thickness = 6.0
                },
            }
        };

        /// <summary>
        /// A transparent pen of thickness 0 keeps a decoration in place but draws nothing, so a
        /// true value hides the underline.
        /// </summary>
        private readonly TextDecorationCollection _hiddenValue = new TextDecorationCollection { new TextDecoration { Pen = new Pen(new SolidColorBrush(Colors.Transparent), 0) } };

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (!(value is bool))
            {
                return _displayValue;
            }

            return !((bool)value) ? _displayValue : _hiddenValue;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
