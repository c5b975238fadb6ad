/*
 * Collects the edits and indicator tags of one refactoring against a single ITextChange, then
 * commits them together. Callers queue deletes, inserts and replacements using offsets in the
 * change's starting snapshot, and may add indicator tags. Apply registers the indicators, writes
 * the edits in descending start order, applies the change and resets the smart tag provider. The
 * class also exposes the editor's schema broker, its options and a token store provider built on
 * that same snapshot.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ActiproSoftware.Text;
using GarbeNix.SqlEditor.EditorServices.Indicators;
using GarbeNix.SqlEditor.IntelliPrompt.SmartTag;
using GarbeNix.SqlEditor.Options;
using GarbeNix.SqlEditor.SchemaHandling;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.Refactoring.ChangeHandling
{
    public class RefactoringTextChange
    {
        private readonly ITextChange _textChange;
        private readonly ISqlEditor _editor;
        private readonly List<System.Tuple<TextRange, SqlIndicatorTag>> _tags =
            new List<System.Tuple<TextRange, SqlIndicatorTag>>();
        private readonly List<TextChangeEntry> _changes = new List<TextChangeEntry>();

        public RefactoringTextChange(
            ITextChange textChange,
            ISqlEditor editor)
        {
            if (textChange == null)
            {
                throw new ArgumentNullException("textChange");
            }

            if (editor == null)
            {
                throw new ArgumentNullException("editor");
            }

            _textChange = textChange;
            _editor = editor;
            // Built once on the starting snapshot, so token lookups agree with the offsets that
            // queued edits use.
            TokenStoreProvider = new TokenStoreProvider(textChange.Snapshot, editor.Broker);
        }

        public void Apply()
        {
            // Indicators are registered against the snapshot before any edit is written.
            foreach (var tag in _tags)
            {
                _editor.AddRefactoringIndicator(new TextSnapshotRange(_textChange.Snapshot, tag.Item1),
                                                tag.Item2);
            }
            // Writing the highest offset first keeps lower offsets valid. With a replace at 10 and
            // an insert at 50, the insert goes first and the text before it does not move. Entries
            // with the same start offset keep their queued order.
            foreach (TextChangeEntry changeEntry in _changes
                .OrderByDescending(x => x.Range.StartOffset))
            {
                changeEntry.ApplyTo(_textChange);
            }
            _textChange.Apply();
            SmartTagProvider tagProvider = _editor.GetService<SmartTagProvider>();
            if (tagProvider != null)
            {
                tagProvider.Reset(_editor);
            }
        }

        public void AddRefactoringIndicator(TextRange textRange, SqlIndicatorTag tag)
        {
            _tags.Add(new System.Tuple<TextRange, SqlIndicatorTag>(textRange, tag));
        }

        public ISchemaBroker Broker
        {
            get { return _editor.Broker; }
        }

        public IOptionsProvider OptionsProvider
        {
            get { return _editor.OptionsProvider; }
        }

        public ITextSnapshot Snapshot
        {
            get { return _textChange.Snapshot; }
        }

        public ITokenStoreProvider TokenStoreProvider { get; private set; }

        public void DeleteText(TextRange textRange)
        {
            _changes.Add(new DeleteTextChangeEntry(textRange));
        }

        public void InsertText(int offset, string text)
        {
            _changes.Add(new InsertTextChangeEntry(offset, text));
        }

        public void ReplaceText(TextRange textRange, string insertText)
        {
            _changes.Add(new ReplaceTextChangeEntry(textRange, insertText));
        }
    }
}
