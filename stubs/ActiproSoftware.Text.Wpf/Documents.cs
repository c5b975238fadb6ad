// Stand-in for Actipro's document model (ActiproSoftware.Text: ITextSnapshot, ITextSnapshotReader, ITextDocument,
// ICodeDocument, IEditorDocument; ActiproSoftware.Text.Implementation: CodeDocument, EditorDocument): a document
// holds immutable text snapshots; offsets and line/character positions convert both ways.
using System;
using System.Collections.Generic;
using ActiproSoftware.Text.IO;
using ActiproSoftware.Text.Implementation;

namespace ActiproSoftware.Text
{
    public interface ITextSnapshot
    {
        ITextDocument Document { get; }
        string Text { get; }
        int Length { get; }
        ITextVersion Version { get; }
        int LineCount { get; }
        TextPosition OffsetToPosition(int offset);
        int PositionToOffset(TextPosition position);
        string GetSubstring(TextRange textRange);
        string GetSubstring(int offset, int length);
        ITextSnapshotReader GetReader(int offset);
        ITextSnapshotReader GetReader(TextPosition position);
        ITextSnapshotLineCollection Lines { get; }
        ITextChange CreateTextChange(ITextChangeType type);
        ITextChange CreateTextChange(ITextChangeType type, ITextChangeOptions options);
    }

    /// <summary>The version of a snapshot within its document; the first snapshot is number 0.</summary>
    public interface ITextVersion
    {
        int Number { get; }
    }

    /// <summary>Options of a text change: data it carries and whether the selection is kept.</summary>
    public interface ITextChangeOptions
    {
        object CustomData { get; }
        bool RetainSelection { get; }
    }

    public interface ITextSnapshotLineCollection
    {
        int Count { get; }

        /// <summary>The line at the zero-based index.</summary>
        ITextSnapshotLine this[int index] { get; }

        /// <summary>The index of the line that holds the offset.</summary>
        int IndexOf(int offset);
    }

    /// <summary>One line of a snapshot; its range leaves out the line terminator.</summary>
    public interface ITextSnapshotLine
    {
        int Index { get; }
        int StartOffset { get; }
        int EndOffset { get; }
        TextRange TextRange { get; }
        string Text { get; }
    }

    /// <summary>Reads a snapshot's text from a moving offset.</summary>
    public interface ITextSnapshotReader
    {
        ITextSnapshot Snapshot { get; }
        ITextBufferReader BufferReader { get; }
        int Offset { get; set; }
        TextPosition Position { get; }
        bool IsAtSnapshotEnd { get; }
        bool IsAtSnapshotStart { get; }
        void GoToCurrentSnapshotLineEnd();
        void GoToCurrentSnapshotLineStart();
        char ReadCharacter();
        char ReadCharacterReverse();
        char PeekCharacter();

        /// <summary>The token at the reader's offset (from the document language's lexer), or null.</summary>
        Lexing.IToken Token { get; }

        /// <summary>Returns the token at the offset and moves past it; null at the end.</summary>
        Lexing.IToken ReadToken();

        /// <summary>Moves to the start of the token before the offset and returns it; null at the start.</summary>
        Lexing.IToken ReadTokenReverse();
    }

    public interface ITextDocument
    {
        ITextSnapshot CurrentSnapshot { get; }
        string Text { get; set; }
        bool IsReadOnly { get; set; }
        event EventHandler<TextSnapshotChangedEventArgs> TextChanged;
        void SetText(string text);
        bool SetText(ITextChangeType type, string text);
        bool InsertText(ITextChangeType type, int offset, string text);
        bool InsertText(ITextChangeType type, int offset, string text, ITextChangeOptions options);
        bool DeleteText(ITextChangeType type, int offset, int length);
        bool DeleteText(ITextChangeType type, int offset, int length, ITextChangeOptions options);
        bool ReplaceText(ITextChangeType type, TextRange textRange, string text);
        ITextChange CreateTextChange(ITextChangeType type);
    }

    public interface ICodeDocument : ITextDocument
    {
        ISyntaxLanguage Language { get; set; }
        string FileName { get; set; }
        IParseDataHolder ParseDataHolder { get; }
        System.Collections.Generic.IDictionary<object, object> Properties { get; }
        Parsing.IParseData ParseData { get; set; }
    }

    /// <summary>Where the last parse result of a code document is kept.</summary>
    public interface IParseDataHolder
    {
        object ParseData { get; set; }
    }

    public interface IEditorDocument : ICodeDocument
    {
        int TabSize { get; set; }
        IUndoHistory UndoHistory { get; }
        Tagging.Implementation.IndicatorManager IndicatorManager { get; }
    }

    /// <summary>The applied text changes of a document, newest first, that can be undone.</summary>
    public interface IUndoHistory
    {
        bool CanUndo { get; }
        ITextChangeStack UndoStack { get; }
        bool Undo();
    }

    /// <summary>Applied text changes, newest first.</summary>
    public interface ITextChangeStack : System.Collections.Generic.IEnumerable<ITextChange>
    {
        int Count { get; }

        /// <summary>The change at the index; 0 is the newest.</summary>
        ITextChange GetTextChange(int index);
    }

    /// <summary>The kind of a text change (typing, paste...).</summary>
    public interface ITextChangeType
    {
        string Key { get; }
    }

    public static class TextChangeTypes
    {
        public static readonly ITextChangeType Custom = new TextChangeType("Custom");
        public static readonly ITextChangeType Typing = new TextChangeType("Typing");
        public static readonly ITextChangeType Paste = new TextChangeType("Paste");
        public static readonly ITextChangeType Delete = new TextChangeType("Delete");
        public static readonly ITextChangeType Undo = new TextChangeType("Undo");
        public static readonly ITextChangeType Redo = new TextChangeType("Redo");
        public static readonly ITextChangeType AutoComplete = new TextChangeType("AutoComplete");
        public static readonly ITextChangeType ReplaceAll = new TextChangeType("ReplaceAll");
        public static readonly ITextChangeType AutoFormat = new TextChangeType("AutoFormat");
        public static readonly ITextChangeType AutoReplace = new TextChangeType("AutoReplace");
        public static readonly ITextChangeType Backspace = new TextChangeType("Backspace");

        private sealed class TextChangeType : ITextChangeType
        {
            public TextChangeType(string key) { Key = key; }
            public string Key { get; private set; }
            public override string ToString() { return Key; }
        }
    }

    public class TextSnapshotChangedEventArgs : EventArgs
    {
        public TextSnapshotChangedEventArgs(ITextSnapshot oldSnapshot, ITextSnapshot newSnapshot, ITextChangeType changeType)
        {
            OldSnapshot = oldSnapshot;
            NewSnapshot = newSnapshot;
            ChangeType = changeType;
        }

        public ITextSnapshot OldSnapshot { get; private set; }
        public ITextSnapshot NewSnapshot { get; private set; }
        public ITextChangeType ChangeType { get; private set; }
    }
}

namespace ActiproSoftware.Text.Implementation
{
    /// <summary>One version of a document's text.</summary>
    internal sealed class TextSnapshot : ITextSnapshot
    {
        private readonly string _text;
        private readonly List<int> _lineStarts = new List<int> { 0 };

        public TextSnapshot(ITextDocument document, string text, int version)
        {
            Document = document;
            _text = text ?? string.Empty;
            Version = new TextVersion(version);
            for (int i = 0; i < _text.Length; i++)
            {
                if (_text[i] == '\r' && i + 1 < _text.Length && _text[i + 1] == '\n') i++;
                if (_text[i] == '\n' || _text[i] == '\r') _lineStarts.Add(i + 1);
            }
        }

        public ITextDocument Document { get; private set; }
        public string Text { get { return _text; } }
        public int Length { get { return _text.Length; } }
        public ITextVersion Version { get; private set; }
        public int LineCount { get { return _lineStarts.Count; } }

        public TextPosition OffsetToPosition(int offset)
        {
            offset = Math.Max(0, Math.Min(offset, _text.Length));
            int line = _lineStarts.BinarySearch(offset);
            if (line < 0) line = ~line - 1;
            return new TextPosition(line, offset - _lineStarts[line]);
        }

        public int PositionToOffset(TextPosition position)
        {
            int line = Math.Max(0, Math.Min(position.Line, _lineStarts.Count - 1));
            int start = _lineStarts[line];
            int end = line + 1 < _lineStarts.Count ? _lineStarts[line + 1] : _text.Length;
            while (end > start && (_text[end - 1] == '\n' || _text[end - 1] == '\r')) end--;
            return Math.Min(start + Math.Max(0, position.Character), end);
        }

        internal int GetLineEndOffset(int line)
        {
            int start = _lineStarts[line];
            int end = line + 1 < _lineStarts.Count ? _lineStarts[line + 1] : _text.Length;
            while (end > start && (_text[end - 1] == '\n' || _text[end - 1] == '\r')) end--;
            return end;
        }

        internal int GetLineStartOffset(int line)
        {
            return _lineStarts[line];
        }

        public string GetSubstring(TextRange textRange)
        {
            return GetSubstring(textRange.FirstOffset, textRange.Length);
        }

        public string GetSubstring(int offset, int length)
        {
            offset = Math.Max(0, Math.Min(offset, _text.Length));
            length = Math.Max(0, Math.Min(length, _text.Length - offset));
            return _text.Substring(offset, length);
        }

        public ITextSnapshotReader GetReader(int offset)
        {
            return new TextSnapshotReader(this, offset);
        }

        public ITextSnapshotReader GetReader(TextPosition position)
        {
            return new TextSnapshotReader(this, PositionToOffset(position));
        }

        public ITextSnapshotLineCollection Lines { get { return new LineCollection(this); } }

        public ITextChange CreateTextChange(ITextChangeType type)
        {
            return new TextChange(this, type);
        }

        public ITextChange CreateTextChange(ITextChangeType type, ITextChangeOptions options)
        {
            var change = new TextChange(this, type);
            if (options != null) change.CustomData = options.CustomData;
            return change;
        }

        private sealed class TextVersion : ITextVersion
        {
            public TextVersion(int number) { Number = number; }
            public int Number { get; private set; }
            public override string ToString() { return Number.ToString(System.Globalization.CultureInfo.InvariantCulture); }
        }

        private List<Lexing.IToken> _tokens;

        /// <summary>The snapshot's tokens, read once with the document language's lexer (none without a lexer).</summary>
        internal List<Lexing.IToken> Tokens
        {
            get
            {
                if (_tokens != null) return _tokens;
                var tokens = new List<Lexing.IToken>();
                var codeDocument = Document as ICodeDocument;
                var lexer = codeDocument == null || codeDocument.Language == null ? null : codeDocument.Language.GetService<Lexing.ILexer>();
                if (lexer != null) lexer.Parse(new TextSnapshotRange(this, 0, Length), new TokenCollector(tokens));
                tokens.Sort((a, b) => a.StartOffset.CompareTo(b.StartOffset));
                return _tokens = tokens;
            }
        }

        private sealed class TokenCollector : Lexing.ILexerTarget, Lexing.ILexerContext
        {
            private readonly List<Lexing.IToken> _tokens;

            public TokenCollector(List<Lexing.IToken> tokens)
            {
                _tokens = tokens;
            }

            public Lexing.ILexicalScopeStateNode ScopeState { get { return null; } }

            public Lexing.ILexerContext OnPreParse(ref int offset)
            {
                return this;
            }

            public bool OnTokenParsed(Lexing.IToken token, Lexing.ILexicalScopeStateNode scopeState)
            {
                if (token != null && token.Length > 0) _tokens.Add(token);
                return true;
            }

            public void OnPostParse(int endOffset)
            {
            }
        }

        private sealed class LineCollection : ITextSnapshotLineCollection
        {
            private readonly TextSnapshot _snapshot;

            public LineCollection(TextSnapshot snapshot)
            {
                _snapshot = snapshot;
            }

            public int Count { get { return _snapshot.LineCount; } }

            public int IndexOf(int offset)
            {
                return _snapshot.OffsetToPosition(offset).Line;
            }

            public ITextSnapshotLine this[int index]
            {
                get
                {
                    if (index < 0 || index >= _snapshot.LineCount) throw new ArgumentOutOfRangeException("index");
                    return new Line(_snapshot, index);
                }
            }

            private sealed class Line : ITextSnapshotLine
            {
                private readonly TextSnapshot _snapshot;

                public Line(TextSnapshot snapshot, int index)
                {
                    _snapshot = snapshot;
                    Index = index;
                }

                public int Index { get; private set; }
                public int StartOffset { get { return _snapshot.GetLineStartOffset(Index); } }
                public int EndOffset { get { return _snapshot.GetLineEndOffset(Index); } }
                public TextRange TextRange { get { return new TextRange(StartOffset, EndOffset); } }
                public string Text { get { return _snapshot.GetSubstring(TextRange); } }
            }
        }

        public override string ToString()
        {
            return _text;
        }
    }

    internal sealed class TextSnapshotReader : ITextSnapshotReader
    {
        private readonly TextSnapshot _snapshot;
        private int _offset;

        public TextSnapshotReader(TextSnapshot snapshot, int offset)
        {
            _snapshot = snapshot;
            Offset = offset;
        }

        public ITextSnapshot Snapshot { get { return _snapshot; } }
        public ITextBufferReader BufferReader { get { return new StringBufferReader(_snapshot.Text, _offset); } }

        public int Offset
        {
            get { return _offset; }
            set { _offset = Math.Max(0, Math.Min(value, _snapshot.Length)); }
        }

        public TextPosition Position { get { return _snapshot.OffsetToPosition(_offset); } }
        public bool IsAtSnapshotEnd { get { return _offset >= _snapshot.Length; } }
        public bool IsAtSnapshotStart { get { return _offset == 0; } }

        public void GoToCurrentSnapshotLineEnd()
        {
            _offset = _snapshot.GetLineEndOffset(Position.Line);
        }

        public void GoToCurrentSnapshotLineStart()
        {
            _offset = _snapshot.GetLineStartOffset(Position.Line);
        }

        public char ReadCharacter()
        {
            return IsAtSnapshotEnd ? '\0' : _snapshot.Text[_offset++];
        }

        public char ReadCharacterReverse()
        {
            return _offset == 0 ? '\0' : _snapshot.Text[--_offset];
        }

        public char PeekCharacter()
        {
            return IsAtSnapshotEnd ? '\0' : _snapshot.Text[_offset];
        }

        public Lexing.IToken Token
        {
            get
            {
                foreach (var token in _snapshot.Tokens)
                {
                    if (token.StartOffset <= _offset && _offset < token.EndOffset) return token;
                    if (token.StartOffset > _offset) break;
                }
                return null;
            }
        }

        public Lexing.IToken ReadToken()
        {
            foreach (var token in _snapshot.Tokens)
            {
                if (token.EndOffset > _offset)
                {
                    _offset = Math.Min(token.EndOffset, _snapshot.Length);
                    return token;
                }
            }
            _offset = _snapshot.Length;
            return null;
        }

        public Lexing.IToken ReadTokenReverse()
        {
            var tokens = _snapshot.Tokens;
            for (int i = tokens.Count - 1; i >= 0; i--)
            {
                if (tokens[i].StartOffset < _offset)
                {
                    _offset = tokens[i].StartOffset;
                    return tokens[i];
                }
            }
            _offset = 0;
            return null;
        }
    }

    /// <summary>A set of insertions, deletions and replacements against one snapshot, applied together.</summary>
    internal sealed class TextChange : ITextChange
    {
        private readonly List<ITextChangeOperation> _operations = new List<ITextChangeOperation>();

        public TextChange(ITextSnapshot snapshot, ITextChangeType type)
        {
            Snapshot = snapshot;
            Type = type;
        }

        public ITextSnapshot Snapshot { get; private set; }
        public ITextChangeType Type { get; private set; }
        public IList<ITextChangeOperation> Operations { get { return _operations; } }
        public object CustomData { get; set; }

        public bool InsertText(int offset, string text)
        {
            _operations.Add(new TextChangeOperation(offset, 0, text));
            return true;
        }

        public bool DeleteText(int offset, int length)
        {
            _operations.Add(new TextChangeOperation(offset, length, string.Empty));
            return true;
        }

        public bool DeleteText(TextRange textRange)
        {
            return DeleteText(textRange.FirstOffset, textRange.Length);
        }

        public bool ReplaceText(TextRange textRange, string text)
        {
            _operations.Add(new TextChangeOperation(textRange.FirstOffset, textRange.Length, text));
            return true;
        }

        public bool ReplaceText(int offset, int length, string text)
        {
            return ReplaceText(new TextRange(offset, offset + length), text);
        }

        /// <summary>Applies the operations (offsets of this change's snapshot) to the document as one new snapshot.</summary>
        public bool Apply()
        {
            var document = Snapshot.Document;
            if (document == null || document.IsReadOnly || _operations.Count == 0) return false;
            var text = new System.Text.StringBuilder(Snapshot.Text);
            var ordered = new List<ITextChangeOperation>(_operations);
            ordered.Sort((a, b) => b.StartOffset.CompareTo(a.StartOffset));
            foreach (TextChangeOperation op in ordered)
            {
                int start = Math.Max(0, Math.Min(op.StartOffset, text.Length));
                int length = Math.Max(0, Math.Min(op.DeletionLength, text.Length - start));
                text.Remove(start, length).Insert(start, op.InsertedText ?? string.Empty);
            }
            var codeDocument = document as CodeDocument;
            if (codeDocument != null) return codeDocument.ApplyTextChange(this, text.ToString());
            document.SetText(text.ToString());
            return true;
        }
    }

    internal sealed class TextChangeOperation : ITextChangeRangedOperation
    {
        public TextChangeOperation(int startOffset, int deletionLength, string insertedText)
        {
            StartOffset = startOffset;
            DeletionLength = deletionLength;
            InsertedText = insertedText ?? string.Empty;
        }

        public int StartOffset { get; private set; }
        public int DeletionLength { get; private set; }
        public string InsertedText { get; private set; }
        public int InsertionLength { get { return InsertedText.Length; } }
        public bool HasDeletion { get { return DeletionLength > 0; } }
        public bool HasInsertion { get { return InsertedText.Length > 0; } }
        public int DeletionEndOffset { get { return StartOffset + DeletionLength; } }
        public int InsertionEndOffset { get { return StartOffset + InsertedText.Length; } }
    }

    /// <summary>A document whose text changes by whole new snapshots; carries a syntax language.</summary>
    public class CodeDocument : ICodeDocument
    {
        private ITextSnapshot _currentSnapshot;
        private ISyntaxLanguage _language;
        private readonly ParseDataStore _parseDataHolder = new ParseDataStore();

        public CodeDocument()
        {
            _currentSnapshot = new TextSnapshot(this, string.Empty, 0);
        }

        private readonly Dictionary<object, object> _properties = new Dictionary<object, object>();

        public ITextSnapshot CurrentSnapshot { get { return _currentSnapshot; } }
        public bool IsReadOnly { get; set; }
        public IDictionary<object, object> Properties { get { return _properties; } }

        public Parsing.IParseData ParseData
        {
            get { return _parseDataHolder.ParseData as Parsing.IParseData; }
            set { _parseDataHolder.ParseData = value; }
        }

        public ITextChange CreateTextChange(ITextChangeType type)
        {
            return _currentSnapshot.CreateTextChange(type);
        }

        internal bool ApplyTextChange(ITextChange change, string newText)
        {
            if (!ApplyChange(change.Type, newText)) return false;
            OnTextChangeApplied(change);
            return true;
        }

        /// <summary>Called after a text change was applied.</summary>
        protected virtual void OnTextChangeApplied(ITextChange change)
        {
        }
        public string FileName { get; set; }
        public IParseDataHolder ParseDataHolder { get { return _parseDataHolder; } }

        public string Text
        {
            get { return _currentSnapshot.Text; }
            set { SetText(value); }
        }

        public ISyntaxLanguage Language
        {
            get { return _language; }
            set
            {
                if (ReferenceEquals(_language, value)) return;
                var old = _language;
                _language = value;
                OnLanguageChanged(old, value);
            }
        }

        public event EventHandler<TextSnapshotChangedEventArgs> TextChanging;
        public event EventHandler<TextSnapshotChangedEventArgs> TextChanged;
        public event EventHandler LanguageChanged;

        public void SetText(string text)
        {
            ApplyChange(TextChangeTypes.Custom, text ?? string.Empty);
        }

        public bool InsertText(ITextChangeType type, int offset, string text)
        {
            offset = Math.Max(0, Math.Min(offset, _currentSnapshot.Length));
            return ApplyChange(type, _currentSnapshot.Text.Insert(offset, text ?? string.Empty));
        }

        public bool DeleteText(ITextChangeType type, int offset, int length)
        {
            return ReplaceText(type, new TextRange(offset, offset + length), string.Empty);
        }

        public bool DeleteText(ITextChangeType type, int offset, int length, ITextChangeOptions options)
        {
            return DeleteText(type, offset, length);
        }

        public bool InsertText(ITextChangeType type, int offset, string text, ITextChangeOptions options)
        {
            return InsertText(type, offset, text);
        }

        public bool SetText(ITextChangeType type, string text)
        {
            return ApplyChange(type, text ?? string.Empty);
        }

        public bool ReplaceText(ITextChangeType type, TextRange textRange, string text)
        {
            var current = _currentSnapshot.Text;
            int start = Math.Max(0, Math.Min(textRange.FirstOffset, current.Length));
            int end = Math.Max(start, Math.Min(textRange.LastOffset, current.Length));
            return ApplyChange(type, current.Substring(0, start) + (text ?? string.Empty) + current.Substring(end));
        }

        internal bool ApplyChange(ITextChangeType type, string newText)
        {
            var old = _currentSnapshot;
            if (old.Text == newText) return false;
            var snapshot = new TextSnapshot(this, newText, old.Version.Number + 1);
            var changing = TextChanging;
            if (changing != null) changing(this, new TextSnapshotChangedEventArgs(old, snapshot, type));
            _currentSnapshot = snapshot;
            OnTextChanged(new TextSnapshotChangedEventArgs(old, snapshot, type));
            return true;
        }

        protected virtual void OnTextChanged(TextSnapshotChangedEventArgs e)
        {
            var handler = TextChanged;
            if (handler != null) handler(this, e);
        }

        protected virtual void OnLanguageChanged(ISyntaxLanguage oldLanguage, ISyntaxLanguage newLanguage)
        {
            var handler = LanguageChanged;
            if (handler != null) handler(this, EventArgs.Empty);
        }

        private sealed class ParseDataStore : IParseDataHolder
        {
            public object ParseData { get; set; }
        }
    }

    /// <summary>The document a SyntaxEditor edits; it keeps the applied text changes so they can be undone.</summary>
    public class EditorDocument : CodeDocument, IEditorDocument
    {
        private readonly UndoHistoryStore _undoHistory;

        public EditorDocument()
        {
            TabSize = 4;
            _undoHistory = new UndoHistoryStore(this);
        }

        public int TabSize { get; set; }
        public IUndoHistory UndoHistory { get { return _undoHistory; } }
        public Tagging.Implementation.IndicatorManager IndicatorManager { get { return _indicatorManager ?? (_indicatorManager = new Tagging.Implementation.IndicatorManager(this)); } }
        private Tagging.Implementation.IndicatorManager _indicatorManager;

        protected override void OnTextChangeApplied(ITextChange change)
        {
            _undoHistory.Push(change);
        }

        private sealed class UndoHistoryStore : IUndoHistory
        {
            private readonly EditorDocument _document;
            private readonly LinkedList<ITextChange> _stack = new LinkedList<ITextChange>();

            public UndoHistoryStore(EditorDocument document)
            {
                _document = document;
            }

            public bool CanUndo { get { return _stack.Count > 0; } }
            public ITextChangeStack UndoStack { get { return new ChangeStack(new List<ITextChange>(_stack)); } }

            private sealed class ChangeStack : ITextChangeStack
            {
                private readonly List<ITextChange> _changes;

                public ChangeStack(List<ITextChange> changes)
                {
                    _changes = changes;
                }

                public int Count { get { return _changes.Count; } }
                public ITextChange GetTextChange(int index) { return _changes[index]; }
                public IEnumerator<ITextChange> GetEnumerator() { return _changes.GetEnumerator(); }
                System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
            }

            public void Push(ITextChange change)
            {
                _stack.AddFirst(change);
            }

            /// <summary>Goes back to the text the last change was made on.</summary>
            public bool Undo()
            {
                if (_stack.Count == 0) return false;
                var change = _stack.First.Value;
                _stack.RemoveFirst();
                _document.SetText(change.Snapshot.Text);
                return true;
            }
        }
    }
}

namespace ActiproSoftware.Text
{
    public interface ITextBufferReader
    {
        int Offset { get; set; }
        int Length { get; }
        bool IsAtEnd { get; }
        char Read();
        char Peek();
        string GetSubstring(int offset, int length);
    }

}

namespace ActiproSoftware.Text.IO
{
    internal sealed class StringBufferReader : ITextBufferReader
    {
        private readonly string _text;
        private int _offset;

        public StringBufferReader(string text, int offset)
        {
            _text = text ?? string.Empty;
            Offset = offset;
        }

        public int Offset
        {
            get { return _offset; }
            set { _offset = Math.Max(0, Math.Min(value, _text.Length)); }
        }

        public int Length { get { return _text.Length; } }
        public bool IsAtEnd { get { return _offset >= _text.Length; } }
        public char Read() { return IsAtEnd ? '\0' : _text[_offset++]; }
        public char Peek() { return IsAtEnd ? '\0' : _text[_offset]; }

        public string GetSubstring(int offset, int length)
        {
            offset = Math.Max(0, Math.Min(offset, _text.Length));
            return _text.Substring(offset, Math.Max(0, Math.Min(length, _text.Length - offset)));
        }
    }
}

namespace ActiproSoftware.Text
{
    /// <summary>Typed reads of a document's property dictionary.</summary>
    public static class PropertyDictionaryExtensions
    {
        public static bool TryGetValue<T>(this IDictionary<object, object> properties, object key, out T value)
        {
            object found;
            if (properties != null && properties.TryGetValue(key, out found) && found is T)
            {
                value = (T)found;
                return true;
            }
            value = default(T);
            return false;
        }
    }
}
