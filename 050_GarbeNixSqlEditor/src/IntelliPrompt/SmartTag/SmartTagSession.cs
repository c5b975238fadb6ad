/*
 * Base for a smart-tag IntelliPrompt session that shows a WPF popup next to a tagged text range
 * and closes itself when editing moves on. Opening builds the subclass's content through
 * CreatePopupContent and wraps it in a drop shadow. A custom placement callback puts the popup
 * below or above the range, and Reposition keeps it clear of a parameter info popup. The session
 * also acts as a text-change and key-input sink. Edits other than backspace and the Escape key
 * close it, while Ctrl+period calls Activate, which closes the session and hands view, range and
 * position to OnActivated.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using GarbeNix.SqlEditor.EditorServices;

namespace GarbeNix.SqlEditor.IntelliPrompt.SmartTag
{
    public abstract class SmartTagSession 
        : IntelliPromptSessionBase, ISmartTagSession, IEditorDocumentTextChangeEventSink, IEditorViewKeyInputEventSink
    {
        private FrameworkElement _popupContent;
        private Popup _popup;
        /// <summary>
        /// Toggled between 0 and .0001 on each Reposition and added to the placement height, so
        /// consecutive PlacementRectangle values always differ.
        /// </summary>
        private double _placementOffset = .0001;
        /// <summary>
        /// Captured when the session opens; OnViewSelectionChanged tests the selection end against
        /// it.
        /// </summary>
        private TextSnapshotRange _snapshotRange;

        protected SmartTagSession()
        {
            // These registrations route the editor's text-change and key events to the Notify
            // methods below.
            RegisterService<IEditorDocumentTextChangeEventSink>(this);
            RegisterService<IEditorViewKeyInputEventSink>(this);
        }

        protected abstract FrameworkElement CreatePopupContent();
        protected abstract RestoreFocusMode OnActivated(IEditorView view, TextSnapshotRange range, Point? position, bool fromKeyboard);

        public override Rect? Bounds
        {
            get { return _popup == null ? null : GetPopupBounds(_popup); }
        }

        public override bool ClosesOnLostFocus
        {
            get { return true; }
        }

        public override IIntelliPromptSessionType SessionType
        {
            get { return IntelliPromptSessionTypes.SmartTag; }
        }

        protected override void OnClosed(CancelEventArgs e)
        {
            if (_popup != null)
            {
                // Unhooking before setting IsOpen to false keeps the popup's Closed event from
                // calling back into Close while the session is already closing.
                _popup.Closed -= OnPopupClosed;
                _popup.IsOpen = false;
                _popup.PlacementTarget = null;

                _popup = null;
            }
            base.OnClosed(e);
        }

        /// <summary>
        /// Handles the popup closing by itself. The IsOpen check prevents a second Close when the
        /// session closed the popup.
        /// </summary>
        private void OnPopupClosed(object sender, object e)
        {
            if(IsOpen)
                Close(true);
        }

        /// <summary>
        /// WPF tries these in order and uses the first that fits on screen: first directly below
        /// the placement rectangle, then with the popup's bottom at the rectangle's top. Example: a
        /// 20-high rectangle and a 60-high popup give Y offsets of 20 and -60, plus the offset
        /// passed in.
        /// </summary>
        private static CustomPopupPlacement[] PlacePopup(Size popupSize, Size targetSize, Point offset)
        {
            return new[] {
                new CustomPopupPlacement(new Point(0+offset.X, targetSize.Height+offset.Y), PopupPrimaryAxis.Horizontal),
                new CustomPopupPlacement(new Point(0+offset.X, -popupSize.Height+offset.Y), PopupPrimaryAxis.Horizontal)
            };
        }

        protected override void OnOpened(EventArgs e)
        {
            _snapshotRange = SnapshotRange;

            // Cache content of popup since it instantiates all child elements
            _popupContent = CreatePopupContent();

            // Initialize popup
            _popup = new Popup();
            
            // Browser-hosted content gets neither the shadow wrapper nor transparency.
            if (System.Windows.Interop.BrowserInteropHelper.IsBrowserHosted)
            {
                _popup.Child = _popupContent;
            }
            else
            {
                var dropShadow = new DropShadowChrome
                {
                    Child = _popupContent,
                    Margin = new Thickness(0, 0, 5, 5)
                };

                // Transparency lets the 5-pixel right and bottom margin show the shadow instead of
                // an opaque background.
                _popup.AllowsTransparency = true;
                _popup.Child = dropShadow;
            }

            _popup.StaysOpen = true;
            _popup.Placement = PlacementMode.Custom;
            _popup.CustomPopupPlacementCallback = PlacePopup;
            _popup.PlacementTarget = View.VisualElement;

            _popup.Closed += OnPopupClosed;

            // Placement is computed before IsOpen is set, so the first display already uses the
            // right rectangle.
            Reposition();

            _popup.IsOpen = true;
            
            // Call base implementation
            base.OnOpened(e);

            // Gives keyboard focus back to the editor when it is elsewhere, so typing and the key
            // sink keep working.
            if (View != null && View.VisualElement != null && !View.VisualElement.IsKeyboardFocusWithin)
                View.Focus();
        }

        /// <summary>
        /// Closes the session once the selection end leaves the range captured at opening.
        /// Selections in other views are ignored.
        /// </summary>
        protected virtual void OnViewSelectionChanged(IEditorView view, EditorViewSelectionEventArgs e)
        {
            if (view == null) throw new ArgumentNullException("view");

            if (view != View)
                return;
            if (!_snapshotRange.IntersectsWith(view.Selection.EndOffset))
                Close(true);
        }

        public void Cancel()
        {
            Close(true);
        }

        public override void Reposition()
        {
            if (_popup == null)
                return;

            // Adjust offset slightly to force popup to reposition
            _placementOffset = _placementOffset > 0 ? 0 : .0001;

            // An empty placement rectangle cancels the session rather than placing the popup.
            var placementRect = this.GetPlacementRectangle();
            if (placementRect.IsEmpty)
            {
                Cancel();
                return;
            }

            // If the parameter info session is open for this view, expand the placement rectangle so this popup is moved above the parameter info popup
            var paramInfoSession = View.SyntaxEditor.IntelliPrompt.Sessions[IntelliPromptSessionTypes.ParameterInfo];
            if (paramInfoSession != null)
            {
                var bounds = paramInfoSession.Bounds;
                if (bounds != null)
                {
                    if (!bounds.Value.IsEmpty)
                    {
                        var pBounds = bounds.Value;

                        // Expand the placement rectangle to include the parameter info popup bounds
                        var bottom = Math.Max(placementRect.Bottom, pBounds.Bottom);
                        // Example: a range from 100 to 120 with parameter info from 120 to 160
                        // gives Y 100 and height 60. The below placement then starts at 160 and
                        // the above placement ends at 100.
                        placementRect.Y = Math.Min(placementRect.Top, pBounds.Top);
                        placementRect.Height = bottom - placementRect.Y;
                    }
                }
            }

            // Apply offset
            placementRect.Height += _placementOffset;

            // With the offset applied, the height here alternates between values such as 60 and
            // 60.0001.
            _popup.PlacementRectangle = placementRect;
        }

        protected virtual TextSnapshotRange TranslateTrackedSnapshotRange(TextSnapshotRange snapshotRange, ITextSnapshot targetSnapshot)
        {
            // ExpandBothEdges makes text inserted at either end of the range part of the
            // translated range.
            return snapshotRange.TranslateTo(targetSnapshot, TextRangeTrackingModes.ExpandBothEdges);
        }

    
        public string Key
        {
            get { return "GarbeNix.SmartTagSession"; }
        }
        
        public System.Collections.Generic.IEnumerable<ActiproSoftware.Text.Utility.Ordering> Orderings
        {
            // Orders this session after the one keyed GarbeNix.SqlCompletion.
            get { return new[] { new ActiproSoftware.Text.Utility.Ordering("GarbeNix.SqlCompletion", ActiproSoftware.Text.Utility.OrderPlacement.After) }; }
        }

        public void Activate(bool fromKeyboard)
        {
            // OnClosed sets the popup to null, so view, range and Bounds are read before calling
            // Close.
            var view = View;
            var range = SnapshotRange;
            var bounds = Bounds;
            Point? position = bounds == null ? null : new Point?(bounds.Value.TopLeft);
            Close(false);
            var focusMode = OnActivated(view, range, position, fromKeyboard);
            // The view is refocused only when OnActivated returns Auto and focus is not already
            // inside the view.
            if (focusMode == RestoreFocusMode.Auto && view.VisualElement != null && !view.VisualElement.IsKeyboardFocusWithin)
                view.Focus();
        }
        
        public void NotifyDocumentTextChanged(SyntaxEditor editor, EditorSnapshotChangedEventArgs e)
        {
            if (editor == null) throw new ArgumentNullException("editor");
            if (e == null) throw new ArgumentNullException("e");
            // Backspace leaves the session open. Any other change closes every smart-tag session
            // on the editor, not just this one.
            if (e.TextChange.Type == TextChangeTypes.Backspace) return;
            
            editor.IntelliPrompt.CloseSessions(IntelliPromptSessionTypes.SmartTag);
        }

        public void NotifyDocumentTextChanging(SyntaxEditor editor, EditorSnapshotChangingEventArgs e)
        {
        }
        
        public void NotifyKeyDown(IEditorView view, System.Windows.Input.KeyEventArgs e)
        {
            if (view == null) throw new ArgumentNullException("view");
            if (e == null) throw new ArgumentNullException("e");
                                        
            // Only Escape and the period key matter here. The open session is looked up from the
            // editor, so it may be a different SmartTagSession instance from this sink.
            if (e.Key != System.Windows.Input.Key.Escape && e.Key != System.Windows.Input.Key.OemPeriod)
                return;

            var editor = view.GetEditor();
            if (editor == null)
                return;

            var sess = editor.IntelliPromptSession<SmartTagSession>();
            if (!(sess?.IsOpen ?? false))
                return;

            if (e.Key == System.Windows.Input.Key.Escape)
            {
                sess.Close(true);
                e.Handled = true;
            }
            else if (e.Key == System.Windows.Input.Key.OemPeriod
                && System.Windows.Input.Keyboard.Modifiers == System.Windows.Input.ModifierKeys.Control)
            {
                // Reached only when Control is the sole modifier; a period typed with no modifier
                // or with other modifiers is left for normal input.
                sess.Activate(true);
                e.Handled = true;
            }
        }

        public void NotifyKeyUp(IEditorView view, System.Windows.Input.KeyEventArgs e)
        {
        }
    }
}
