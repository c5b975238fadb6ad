/*
 * Code-behind for a busy indicator. It places DotCount dots on a circle of the given Radius inside
 * the Container canvas and spins that canvas with a repeating storyboard. The dots are rebuilt
 * whenever Radius or DotCount changes, and once when the control first loads. The storyboard is
 * assembled only on the first Loaded event; after that, visibility changes start and stop it.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Shapes;

namespace GarbeNix.SqlEditor.Helper
{
    public partial class LoadSpinner
    {
        /// <summary>
        /// Both properties share OnChanged, so changing either one rebuilds every dot.
        /// </summary>
        public static readonly DependencyProperty RadiusProperty =
            DependencyProperty.Register("Radius", typeof(double), typeof(LoadSpinner),
                                        new PropertyMetadata(10.0, OnChanged));

        public static readonly DependencyProperty DotCountProperty =
            DependencyProperty.Register("DotCount", typeof(int), typeof(LoadSpinner),
                                        new PropertyMetadata(24, OnChanged));

        /// <summary>
        /// DotRadius is half of DotDiameter. It is subtracted from each position so that each dot
        /// is centred on the circle rather than having its top-left corner there.
        /// </summary>
        private const double DotRadius = 1.5;
        private const double DotDiameter = 3;
        private const double Speed = 1;
        private const double TwoPi = 2 * Math.PI;
        private const double PiOver2 = Math.PI/2;

        private readonly Storyboard _storyBoard = new Storyboard();
        /// <summary>
        /// One full turn from 0 to 360 degrees per second while Speed is 1.
        /// </summary>
        private readonly DoubleAnimation _rotateAnimation = new DoubleAnimation(
            0, 360, new Duration(TimeSpan.FromSeconds(Speed)));

        public LoadSpinner()
        {
            InitializeComponent();

            Loaded += OnLoaded;
            IsVisibleChanged += OnIsVisibleChanged;
        }

        private void OnIsVisibleChanged(object sender, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            if (IsVisible)
                _storyBoard.Begin();
            else
                _storyBoard.Stop();
        }

        private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            // Unsubscribing means the animation is added to the storyboard only once, even if the
            // control is loaded again later.
            Loaded -= OnLoaded;
            InitializeControl();
        }

        public double Radius
        {
            get { return (double) GetValue(RadiusProperty); }
            set { SetValue(RadiusProperty, value); }
        }

        public int DotCount
        {
            get { return (int) GetValue(DotCountProperty); }
            set { SetValue(DotCountProperty, value); }
        }

        private static void OnChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            (d as LoadSpinner)?.CreateEllipses();
        }

        private void InitializeControl()
        {
            CreateEllipses();

            _rotateAnimation.RepeatBehavior = RepeatBehavior.Forever;
            _rotateAnimation.SpeedRatio = Speed;

            // The property path resolves only if Container's RenderTransform is a RotateTransform.
            Storyboard.SetTarget(_rotateAnimation, Container);
            Storyboard.SetTargetProperty(_rotateAnimation, new PropertyPath("(UIElement.RenderTransform).(RotateTransform.Angle)"));

            _storyBoard.Children.Add(_rotateAnimation);

            if (IsVisible)
                _storyBoard.Begin();
        }

        private void CreateEllipses()
        {
            // Clearing first stops a rebuild after a property change from duplicating dots; a
            // DotCount of zero or less leaves the canvas empty.
            Container.Children.Clear();
            for (var i = 0; i < DotCount; i++)
            {
                // The fraction i/DotCount runs from 0 up to just under 1, and opacity
                // 1−cos(fraction·π/2) rises along the ring to form a fading tail. With 24 dots,
                // dot 0 has opacity 0, dot 12 about 0.29 and dot 23 about 0.93.
                var completionGradient = (double)i / DotCount;
                var ellipse = new Ellipse
                {
                    Fill = Brushes.DodgerBlue,
                    Width = DotDiameter,
                    Height = DotDiameter,
                    Opacity = 1 - Math.Cos(completionGradient * PiOver2),
                };
                Container.Children.Add(ellipse);

                // Positions are relative to the canvas origin, so the ring surrounds Container's
                // (0,0). Example: radius 10, dot 6 of 24 gives angle π/2, x = −1.5 and y = 8.5.
                var angle = completionGradient * TwoPi;
                var x = Radius * Math.Cos(angle) - DotRadius;
                var y = Radius * Math.Sin(angle) - DotRadius;
                Canvas.SetLeft(ellipse, x);
                Canvas.SetTop(ellipse, y);
            }
        }
    }
}
