/*
 * Adds a small drag handle centred on the bottom border of a control so the user can change the
 * control's height by dragging. The adorner owns one Thumb as its only visual child. Dragging sets
 * the control's Height, size changes of the control re-position the handle, and the handle
 * collapses while the control is not visible.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;

namespace GarbeNix.LegiTest.VsExtension.Helper
{
    [ComVisible(false)]
    public class ResizingAdorner : Adorner
    {
        private readonly Control _adornedElement;
        private readonly Thumb _thumb;
        private readonly VisualCollection _visualChildren;
        
        /// <summary>
        /// Set only while HandleDrag assigns Height, so a SizeChanged raised during that assignment
        /// skips the re-arrange.
        /// </summary>
        private bool _internalChange;

        public ResizingAdorner(Control adornedElement)
            : base(adornedElement)
        {
            if (adornedElement == null)
            {
                throw new ArgumentNullException("adornedElement");
            }

            _adornedElement = adornedElement;
            _visualChildren = new VisualCollection(this);

            _thumb = new Thumb
            {
                Cursor = Cursors.SizeNS, 
                Height = 5, 
                Width = 30, 
                Opacity = 1, 
                Background = adornedElement.BorderBrush,
            };

            // A "ThumbStyle" resource reachable from the control replaces the look set above;
            // without one, the thumb keeps the border brush as its background.
            Style thumbStyle = adornedElement.TryFindResource("ThumbStyle") as Style;
            if (thumbStyle != null)
            {
                _thumb.Style = thumbStyle;
            }
            _visualChildren.Add(_thumb);
            _thumb.DragDelta += HandleDrag;

            adornedElement.SizeChanged += AdornedElementOnSizeChanged;
            adornedElement.IsVisibleChanged += AdornedElementOnIsVisibleChanged;
        }

        private void AdornedElementOnIsVisibleChanged(object sender, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            _thumb.Visibility = _adornedElement.IsVisible ? Visibility.Visible : Visibility.Collapsed;
        }

        private void AdornedElementOnSizeChanged(object sender, SizeChangedEventArgs sizeChangedEventArgs)
        {
            if (_internalChange)
            {
                return;
            }
            Arrange();
        }

        private void HandleDrag(object sender, DragDeltaEventArgs args)
        {
            FrameworkElement current = AdornedElement as FrameworkElement;
            if (current == null)
            {
                return;
            }

            _internalChange = true;

            // Uses ActualHeight when Height is NaN (auto-sized) and never goes below MinHeight:
            // ActualHeight 120 with a change of -30 gives 90, while -100 gives 50 when MinHeight
            // is 50.
            current.Height = Math.Max(current.MinHeight, args.VerticalChange + (double.IsNaN(current.Height) ? current.ActualHeight : current.Height));

            _internalChange = false;
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            Arrange();
            return finalSize;
        }
        private void Arrange()
        {
            // place thumb horizontally centered on the bottom border of the element
            double x = (_adornedElement.ActualWidth - DesiredSize.Width)/2;
            double border = _adornedElement.BorderThickness.Bottom;
            double arrangeHeight = (DesiredSize.Height - border)/2;
            // With ActualWidth 200, a desired size of 30 by 5 and a bottom border of 1, x is 85,
            // arrangeHeight is 2 and y is ActualHeight minus 3, so the handle straddles the
            // border.
            double y = _adornedElement.ActualHeight - border - arrangeHeight;

            _thumb.Arrange(new Rect(x, y, DesiredSize.Width, DesiredSize.Height));
        }

        protected override int VisualChildrenCount
        {
            get { return _visualChildren.Count; }
        }

        protected override Visual GetVisualChild(int index)
        {
            return _visualChildren[index];
        }
    }
}
