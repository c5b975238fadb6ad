/*
 * Keeps a list of text ranges, each paired with a factory that builds a WPF element, and draws
 * those elements over the ranges in one adornment layer of an editor view. Add stores a range and
 * draws it on the lines already visible. After that, the view's TextAreaLayout event redraws the
 * stored ranges on added or updated lines, shifts adornments on translated lines and drops them
 * from removed lines. Stored ranges are translated to the current snapshot lazily, during redraw.
 * Clear empties both the list and the layer, and closing also unhooks the layout event.
 */
namespace GarbeNix.SqlEditor.EditorServices.Adornments
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows;
    using ActiproSoftware.Text;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.Adornments;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.Adornments.Implementation;
    using ActiproSoftware.Windows.Extensions;

    public class TextRangeAdornmentLayerManager : AdornmentManagerBase<IEditorView>, ITextRangeAdornmentLayerManager
    {
        /// <summary>
        /// One tracking mode is used both for translating stored ranges and for registering
        /// adornments, so both follow edits the same way.
        /// </summary>
        private const TextRangeTrackingModes TrackingMode = (TextRangeTrackingModes)15;
        /// <summary>
        /// Pairs of range and element factory. Entries are overwritten in place when their range is
        /// translated, so order is kept and duplicate ranges stay as separate entries.
        /// </summary>
        private readonly List<KeyValuePair<TextSnapshotRange, Func<TextBounds, FrameworkElement>>> _ranges = new List<KeyValuePair<TextSnapshotRange, Func<TextBounds, FrameworkElement>>>();

        public TextRangeAdornmentLayerManager(IEditorView view, AdornmentLayerDefinition layerDefinition)
            : base(view, layerDefinition, true)
        {
            // A null view is rejected before the layout handler is attached; OnClosed detaches
            // that handler again.
            if (view == null)
            {
                throw new ArgumentNullException("view");
            }
            view.TextAreaLayout += OnViewTextAreaLayout;
        }

        /// <summary>
        /// The range is drawn at once on the visible lines, and lines laid out later get it through
        /// OnViewTextAreaLayout. It is stored as given, even if it belongs to an older snapshot.
        /// </summary>
        public void Add(Func<TextBounds, FrameworkElement> elementFactory, TextSnapshotRange range)
        {
            _ranges.Add(new KeyValuePair<TextSnapshotRange, Func<TextBounds, FrameworkElement>>(range, elementFactory));

            foreach (var viewLine in View.VisibleViewLines)
            {
                CreateAdornerForLine(viewLine, range, elementFactory);
            }
        }

        /// <summary>
        /// Pins the plain range to the view's current snapshot so it can be tracked through later
        /// edits.
        /// </summary>
        public void Add(Func<TextBounds, FrameworkElement> elementFactory, TextRange range)
        {
            Add(elementFactory, new TextSnapshotRange(View.CurrentSnapshot, range));
        }

        private void HandleAdornersForViewLine(ITextViewLine viewLine)
        {
            // An index loop is used because translated ranges are written back into the list
            // during the pass, which a foreach over the List would not allow.
            for (var i = 0; i < _ranges.Count; i++ )
            {
                var x = _ranges[i];
                var range = x.Key;
                var elementFactory = x.Value;

                // Only stale ranges are translated. For example, a range stored at version 3 while
                // the view shows version 5 is translated once and saved, so the next line finds it
                // already at version 5.
                if (range.Snapshot.Version.Number != View.CurrentSnapshot.Version.Number)
                {
                    range = range.TranslateTo(View.CurrentSnapshot, TrackingMode);
                    _ranges[i] = new KeyValuePair<TextSnapshotRange, Func<TextBounds, FrameworkElement>>(range, elementFactory);
                }

                CreateAdornerForLine(viewLine, range, elementFactory);
            }
        }

        /// <summary>
        /// Draws one range's part on one view line: the line, including its terminator, is
        /// intersected with the range, and one adornment is added for each text bounds of that
        /// overlap.
        /// </summary>
        private void CreateAdornerForLine(ITextViewLine viewLine, TextSnapshotRange snapshotRange,
                                          Func<TextBounds, FrameworkElement> factory)
        {
            var iRange = TextRange.Intersect(viewLine.TextRangeIncludingLineTerminator, snapshotRange.TextRange);
            // An empty intersection means the range misses this line, apart from the
            // end-of-document case handled below.
            if (!iRange.IsZeroLength)
            {
                // If the whole range lies inside a collapsed region, nothing is drawn because the
                // text is hidden. A range that only partly overlaps a collapsed region is still
                // drawn.
                if (View.CollapsedRegionManager != null)
                {
                    var ranges = View.CollapsedRegionManager.GetCollapsedRanges(snapshotRange);
                    if (ranges != null && ranges.Any(range => range.Contains(snapshotRange)))
                    {
                        // don't add the adornment
                        return;
                    }
                }

                // GetTextBounds can return several rectangles for one intersection, and each gets
                // its own element from the factory.
                var textBounds = viewLine.GetTextBounds(iRange);
                if (textBounds != null)
                {
                    foreach (var bounds in textBounds)
                    {
                        AddAdornment(viewLine, snapshotRange, factory, bounds);
                    }
                }
            }

            // Handles a range starting at the very end of the document on this line, such as a
            // zero-length range at offset 120 of a 120-character snapshot. Its intersection is
            // empty, so it was skipped above; here it is drawn only when exactly one bounds
            // rectangle comes back.
            if (!iRange.IsDeleted &&
                snapshotRange.StartOffset == viewLine.EndOffset &&
                snapshotRange.StartOffset == snapshotRange.Snapshot.Length)
            {

                var boundsList = viewLine.GetTextBounds(iRange);
                if (boundsList.Count == 1)
                {
                    AddAdornment(viewLine, snapshotRange, factory, boundsList[0]);
                }
            }
        }

        private void OnViewTextAreaLayout(object sender, TextViewTextAreaLayoutEventArgs e)
        {
            // New or re-laid-out lines are redrawn from the stored ranges, which also translates
            // any range still on an old snapshot.
            foreach (var viewLine in e.AddedOrUpdatedViewLines)
            {
                HandleAdornersForViewLine(viewLine);
            }

            // Lines that only moved keep their adornments, shifted vertically by the line's
            // TranslationY instead of being rebuilt.
            foreach (var viewLine in e.TranslatedViewLines)
            {
                foreach (var ad in AdornmentLayer.FindAdornments(viewLine))
                {
                    ad.Translate(0, viewLine.TranslationY);
                }
            }

            // Adornments on lines leaving the view are removed, and they are rebuilt from _ranges
            // if the line is laid out again.
            foreach (var viewLine in e.RemovedViewLines)
            {
                AdornmentLayer.RemoveAdornments(AdornmentLayer.FindAdornments(viewLine));
            }
        }

        /// <summary>
        /// Builds the element from the factory, gives it the bounds width, and places it according
        /// to its VerticalAlignment.
        /// </summary>
        private void AddAdornment(ITextViewLine viewLine, TextSnapshotRange range,
                                          Func<TextBounds, FrameworkElement> elementFactory,
                                          TextBounds bounds)
        {
            var element = elementFactory(bounds);
            element.Width = bounds.Width;
            var top = bounds.Top;

            // Stretch takes the line height, while Center and Bottom use the element's own Height,
            // and any other alignment keeps bounds.Top. For example, a 2-pixel element in bounds
            // with top 10 and height 16 sits at 17 when centred and at 24 when bottom-aligned.
            switch (element.VerticalAlignment)
            {
                case VerticalAlignment.Stretch:
                    element.Height = bounds.Height;
                    break;
                case VerticalAlignment.Center:
                    top = bounds.Top + ((bounds.Height - element.Height) / 2);
                    break;
                case VerticalAlignment.Bottom:
                    top = bounds.Bottom - element.Height;
                    break;
            }

            // The left edge is rounded to a whole pixel; the top is not.
            var point = new Point(Math.Round(bounds.Left), top);
            AdornmentLayer.AddAdornment(element, point, viewLine, range, TrackingMode, null);
        }

        /// <summary>
        /// Forgets all ranges as well as removing the layer's adornments, so nothing reappears on
        /// the next layout.
        /// </summary>
        public void Clear()
        {
            _ranges.Clear();
            AdornmentLayer.RemoveAllAdornments();
        }

        /// <summary>
        /// Each stored range is translated to the current snapshot for the test only, without being
        /// written back, and the method reports whether any of them intersects the given range. An
        /// empty list gives false.
        /// </summary>
        public bool OverlapsWith(TextRange textRange)
        {
            return _ranges
                .Any(x =>
                    {
                        var r = x.Key;
                        r = r.TranslateTo(View.CurrentSnapshot, TrackingMode);
                        return r.TextRange.IntersectsWith(textRange);
                    });
        }

        /// <summary>
        /// Clears first, then unhooks the layout event, then lets the base class finish closing.
        /// </summary>
        protected override void OnClosed()
        {
            Clear();
            View.TextAreaLayout -= OnViewTextAreaLayout;
            base.OnClosed();
        }

        /// <summary>
        /// Explicit implementation that exposes the base class's View through the interface.
        /// </summary>
        IEditorView ITextRangeAdornmentLayerManager.View
        {
            get { return View; }
        }
    }
}
