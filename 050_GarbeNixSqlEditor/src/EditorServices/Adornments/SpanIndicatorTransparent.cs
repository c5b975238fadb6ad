/*
 * Defines three bordered box adornments in orange, dark blue and dark green. They share one
 * abstract base that builds both the fill and the border brush from a single colour.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using ActiproSoftware.Windows.Extensions;
using GarbeNix.SqlEditor.Helper;

namespace GarbeNix.SqlEditor.EditorServices.Adornments
{
    public class SpanIndicatorFirstColumn : SpanIndicatorTransparent
    {
        public SpanIndicatorFirstColumn()
            : base(Colors.Orange)
        {
        }
    }
    internal class SpanIndicatorSecondColumn : SpanIndicatorTransparent
    {
        public SpanIndicatorSecondColumn()
            : base(Colors.DarkBlue)
        {
        }
    }
    internal class SpanIndicatorSource : SpanIndicatorTransparent
    {
        public SpanIndicatorSource()
            : base(Colors.DarkGreen)
        {
        }
    }

    public abstract class SpanIndicatorTransparent : Border
    {
        protected SpanIndicatorTransparent(Color baseColor)
        {
            // Fill and border come from the same base colour, with factor 0.125 for the fill and
            // 0.50 for the border.
            Background = baseColor.ToTransparent(0.125f).ToSolidColorBrush();
            BorderThickness = new Thickness(1);
            BorderBrush = baseColor.ToTransparent(0.50f).ToSolidColorBrush();
            // Stretch makes the box fill the full height of the bounds the adornment layer gives
            // it.
            VerticalAlignment = VerticalAlignment.Stretch;
        }
    }
}
