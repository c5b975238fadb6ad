/*
 * Runs a smart tag that offers one or more named editor actions. A single action activated by
 * mouse runs at once; in every other case a context menu lists every action, and a "-" entry
 * becomes a separator. ContextMenuSmartTagAction holds each action's text and callback, and builds
 * both the tip content and the menu item.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using GarbeNix.Common.Helper;

namespace GarbeNix.SqlEditor.IntelliPrompt.SmartTag
{
    internal class ContextMenuSmartTagSession : SqlSmartTagSession
    {
        private readonly IList<ContextMenuSmartTagAction> _actions;

        public ContextMenuSmartTagSession(int imageIndex, TextRange requestedRange, ContextMenuSmartTagAction action)
            : base(imageIndex, action != null ? action.CreateTipContent() : null, requestedRange)
        {
            _actions = new List<ContextMenuSmartTagAction> { action };
        }

        public ContextMenuSmartTagSession(int imageIndex, string tipContent, TextRange requestedRange,
            IEnumerable<ContextMenuSmartTagAction> actions)
            : base(imageIndex, tipContent, requestedRange)
        {
            _actions = actions.ToList();
        }

        protected override RestoreFocusMode OnActivated(IEditorView view, TextSnapshotRange range, Point? position, bool fromKeyboard)
        {
            if (view == null)
                throw new ArgumentNullException("view");

            // Keyboard activation still opens the menu, even when there is only one action.
            if (_actions.Count == 1 && !fromKeyboard)
            {
                _actions[0].Action.Raise(view, range);
                // The direct run returns Auto, while the menu path returns None.
                return RestoreFocusMode.Auto;
            }

            var popup = new ContextMenu();

            foreach (var action in _actions)
            {
                popup.Items.Add(action.CreateItem(view, range));
            }

            // With a position, the menu is placed at that offset relative to the editor's visual
            // element; without one, it opens at the mouse.
            if (position.HasValue)
            {
                popup.Placement = System.Windows.Controls.Primitives.PlacementMode.Relative;
                popup.PlacementTarget = ((ITextView) view).VisualElement;
                popup.HorizontalOffset = position.Value.X;
                popup.VerticalOffset = position.Value.Y;
            }
            else
            {
                popup.Placement = System.Windows.Controls.Primitives.PlacementMode.Mouse;
            }

            popup.IsOpen = true;

            // OfType skips separators, so focus goes to the first real menu item.
            var firstItem = popup.Items.OfType<MenuItem>().FirstOrDefault();
            if (firstItem != null)
                firstItem.Focus();

            return RestoreFocusMode.None;
        }
    }

    internal class ContextMenuSmartTagAction
    {
        public string Text { get; private set; }
        public Action<IEditorView, TextSnapshotRange> Action { get; private set; }

        public ContextMenuSmartTagAction(string text, Action<IEditorView, TextSnapshotRange> action)
        {
            // Blank or whitespace-only text is rejected, so every action has a visible label.
            if (string.IsNullOrWhiteSpace(text))
                throw new ArgumentNullException("text");
            if (action == null)
                throw new ArgumentNullException("action");

            Text = text;
            Action = action;
        }

        public string CreateTipContent()
        {
            return Helper.TipBuilder.StartWithHeading(Text, false).ToString();
        }

        public Control CreateItem(IEditorView view, TextSnapshotRange range)
        {
            // An exact "-" makes a separator, which has no click handler.
            if (Text.Equals("-"))
                return new Separator();

            var item = new MenuItem { Header = Text };
            // The handler captures the view and range from the time the menu is built, and passes
            // them to the action on click.
            item.Click += (sender, args) => Action.Raise(view, range);
            return item;
        }
    }
}
