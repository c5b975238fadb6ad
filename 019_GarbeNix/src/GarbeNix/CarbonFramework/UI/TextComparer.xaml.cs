/*
 * Shows two property values side by side as line-level differences, with the two views scrolling
 * together. Setting Pair runs OnPairChanged, which passes the pair to SetComparisonPair. That
 * method clears both text blocks, diffs the left and right values, and appends one plain or shaded
 * Run per line to each side. ComparisonProvider is consulted only for Replace lines.
 */
namespace GarbeNix.CarbonFramework.UI
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Documents;
    using System.Windows.Media;

    using Common.Text.Differencing;

    using GarbeNix.CarbonFramework.UI.Properties;

    /// <summary>
    /// Interaction logic for TextComparer.xaml
    /// </summary>
    public partial class TextComparer
    {
        /// <summary>
        /// The default provider is created once in the metadata, so every TextComparer that does
        /// not set this property shares that instance. It has no change callback: setting it does
        /// not redraw the current Pair.
        /// </summary>
        public static readonly DependencyProperty ComparisonProviderProperty =
            DependencyProperty.Register(
                "ComparisonProvider",
                typeof(IComparisonProvider),
                typeof(TextComparer),
                new PropertyMetadata(new DefaultComparisonProvider(new SessionFilterProvider())));

        /// <summary>
        /// This is the only property with a change callback. Any new value, null included, rebuilds
        /// both text blocks.
        /// </summary>
        public static readonly DependencyProperty PairProperty =
            DependencyProperty.Register(
                "Pair",
                typeof(ICarbonPropertyComparisonPair),
                typeof(TextComparer),
                new FrameworkPropertyMetadata(null, OnPairChanged));

        public TextComparer()
        {
            this.InitializeComponent();
            // Each viewer copies its offsets onto the other, so matching lines stay level
            // whichever side is scrolled.
            this.scrollViewer1.ScrollChanged += this.ScrollViewer1OnScrollChanged;
            this.scrollViewer2.ScrollChanged += this.ScrollViewer2OnScrollChanged;

            // Pair defaults to null, and a default value does not fire OnPairChanged. The
            // placeholder that SetComparisonPair shows for null therefore has to be added here as
            // well.
            this.leftTextBlock.Inlines.Add(new Run(Strings.TextComparer_Select_a_property_to_view_it_s_values_));
        }

        public IComparisonProvider ComparisonProvider
        {
            get { return (IComparisonProvider)this.GetValue(ComparisonProviderProperty); }
            set { this.SetValue(ComparisonProviderProperty, value); }
        }

        public ICarbonPropertyComparisonPair Pair
        {
            get
            {
                return (ICarbonPropertyComparisonPair)this.GetValue(PairProperty);
            }

            set
            {
                this.SetValue(PairProperty, value);
            }
        }

        private static void OnPairChanged(DependencyObject source, DependencyPropertyChangedEventArgs e)
        {
            var view = source as TextComparer;
            if (view != null)
            {
                // A value that is not an ICarbonPropertyComparisonPair becomes null here, so the
                // placeholder is shown.
                view.SetComparisonPair(e.NewValue as ICarbonPropertyComparisonPair);
            }
        }

        /// <summary>
        /// Mirrors the scroll offset of the left viewer onto the right viewer.
        /// </summary>
        /// <param name="sender">Object sender</param>
        /// <param name="scrollChangedEventArgs">Scroll event parameters</param>
        private void ScrollViewer1OnScrollChanged(object sender, ScrollChangedEventArgs scrollChangedEventArgs)
        {
            // The right viewer's handler is detached while its offsets are set and reattached
            // afterwards, so these two calls are made without that handler attached.
            this.scrollViewer2.ScrollChanged -= this.ScrollViewer2OnScrollChanged;
            this.scrollViewer2.ScrollToHorizontalOffset(scrollChangedEventArgs.HorizontalOffset);
            this.scrollViewer2.ScrollToVerticalOffset(scrollChangedEventArgs.VerticalOffset);
            this.scrollViewer2.ScrollChanged += this.ScrollViewer2OnScrollChanged;
        }

        /// <summary>
        /// Mirrors the scroll offset of the right viewer onto the left viewer.
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="scrollChangedEventArgs">Scroll event parameters</param>
        private void ScrollViewer2OnScrollChanged(object sender, ScrollChangedEventArgs scrollChangedEventArgs)
        {
            // Same pattern in the other direction: the left viewer's handler is detached while its
            // offsets are set.
            this.scrollViewer1.ScrollChanged -= this.ScrollViewer1OnScrollChanged;
            this.scrollViewer1.ScrollToHorizontalOffset(scrollChangedEventArgs.HorizontalOffset);
            this.scrollViewer1.ScrollToVerticalOffset(scrollChangedEventArgs.VerticalOffset);
            this.scrollViewer1.ScrollChanged += this.ScrollViewer1OnScrollChanged;
        }

        private void SetComparisonPair(ICarbonPropertyComparisonPair pair)
        {
            // Both sides are cleared first, so a new pair never appends to the previous text.
            this.leftTextBlock.Inlines.Clear();
            this.rightTextBlock.Inlines.Clear();

            if (pair == null)
            {
                this.leftTextBlock.Inlines.Add(new Run(Strings.TextComparer_Select_a_property_to_view_it_s_values_));
                return;
            }

            // A missing side is diffed as empty text rather than skipped.
            var leftValue = new TextFile(pair.LeftProperty != null ? pair.LeftProperty.Value : string.Empty);
            var rightValue = new TextFile(pair.RightProperty != null ? pair.RightProperty.Value : string.Empty);

            var diffEngine = new DiffEngine();
            // Each reported span covers Length lines. They are read from the left file at
            // SourceIndex or from the right file at DestinationIndex, depending on Status.
            diffEngine.ProcessDiff(leftValue, rightValue, DiffEngineLevel.SlowPerfect);

            foreach (DiffResultSpan diff in diffEngine.DiffReport())
            {
                // Statuses other than these four add no lines to either side.
                switch (diff.Status)
                {
                    // Every case adds exactly one line to each block per iteration, blank on the
                    // side that has no text. This keeps both blocks at the same line count while
                    // they scroll together.
                    case DiffResultSpanStatus.DeleteSource:
                        for (var i = 0; i < diff.Length; i++)
                        {
                            var text = leftValue.GetByIndex(diff.SourceIndex + i).Line;

                            this.leftTextBlock.Inlines.Add(new Run(text + Environment.NewLine) { Background = Brushes.LightCoral });
                            this.rightTextBlock.Inlines.Add(new Run(Environment.NewLine));
                        }

                        break;
                    // Unchanged lines are read from the left file only and written to both sides.
                    case DiffResultSpanStatus.NoChange:
                        for (var i = 0; i < diff.Length; i++)
                        {
                            var text = leftValue.GetByIndex(diff.SourceIndex + i).Line;

                            this.leftTextBlock.Inlines.Add(new Run(text + Environment.NewLine));
                            this.rightTextBlock.Inlines.Add(new Run(text + Environment.NewLine));
                        }

                        break;
                    case DiffResultSpanStatus.AddDestination:
                        for (var i = 0; i < diff.Length; i++)
                        {
                            var text = rightValue.GetByIndex(diff.DestinationIndex + i).Line;
                            
                            this.rightTextBlock.Inlines.Add(new Run(text + Environment.NewLine) { Background = Brushes.LightGreen });
                            this.leftTextBlock.Inlines.Add(new Run(Environment.NewLine));
                        }

                        break;
                    case DiffResultSpanStatus.Replace:
                        for (var i = 0; i < diff.Length; i++)
                        {
                            var left = leftValue.GetByIndex(diff.SourceIndex + i).Line;
                            var right = rightValue.GetByIndex(diff.DestinationIndex + i).Line;

                            if (this.ComparisonProvider.ValuesAreEqual(left, right))
                            {
                                this.leftTextBlock.Inlines.Add(new Run(left + Environment.NewLine));
                                this.rightTextBlock.Inlines.Add(new Run(right + Environment.NewLine));
                            }
                            else
                            {
                                this.leftTextBlock.Inlines.Add(new Run(left + Environment.NewLine) { Background = Brushes.LightBlue });
                                this.rightTextBlock.Inlines.Add(new Run(right + Environment.NewLine) { Background = Brushes.LightBlue });
                            }
                        }
                        
                        break;
                }
            }
        }
    }
}
