/*
 * Runs a smart tag that, when activated, opens a completion session over the tag's range. The
 * session holds the items captured when the tag was built.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;

namespace GarbeNix.SqlEditor.IntelliPrompt.SmartTag
{
    internal class CompletionListSmartTagSession : SqlSmartTagSession
    {
        private readonly IList<ISqlCompletionItem> _items;

        public CompletionListSmartTagSession(int imageIndex, string tipContent, TextRange requestRange, IEnumerable<ISqlCompletionItem> items)
            : base(imageIndex, tipContent, requestRange)
        {
            if (items == null)
                throw new ArgumentNullException("items");
            // Copies the sequence into a list once, so every activation works with the same items.
            _items = items.ToList();
        }

        protected override RestoreFocusMode OnActivated(IEditorView view, TextSnapshotRange range, Point? position, bool fromKeyboard)
        {
            // With no view there is nothing to open the list in, so activation does nothing.
            if (view == null)
                return RestoreFocusMode.None;

            var session = CompletionSessionFactory.CreateSession(_items, null);
            // This is set before Open, so it is already in effect when the list appears.
            session.AlwaysHandleCommitCharacter = true;
            session.Open(view, range);
            return RestoreFocusMode.None;
        }
    }
}
