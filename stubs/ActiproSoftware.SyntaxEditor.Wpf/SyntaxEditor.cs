// Stand-in for Actipro's SyntaxEditor WPF control (ActiproSoftware.Windows.Controls.SyntaxEditor): a TextBox whose
// text is kept in step with an EditorDocument (which carries the syntax language), plus the editor-side helpers
// the languages register (views, view tagger providers, delimiter highlighting, display item classification types).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Tagging;

[assembly: XmlnsDefinition("http://schemas.actiprosoftware.com/winfx/xaml/syntaxeditor", "ActiproSoftware.Windows.Controls.SyntaxEditor")]
[assembly: XmlnsPrefix("http://schemas.actiprosoftware.com/winfx/xaml/syntaxeditor", "syntaxeditor")]

namespace ActiproSoftware.Windows.Controls.SyntaxEditor
{
    public enum PasteDragDropAction
    {
        KeyboardPaste,
        MenuPaste,
        DragEnter,
        DragOver,
        DragDrop
    }

    public class PasteDragDropEventArgs : RoutedEventArgs
    {
        public PasteDragDropEventArgs(RoutedEvent routedEvent, IDataObject dataObject, PasteDragDropAction action)
            : base(routedEvent)
        {
            DataObject = dataObject;
            Action = action;
        }

        public IDataObject DataObject { get; private set; }
        public PasteDragDropAction Action { get; private set; }
        public string Text { get; set; }
    }

    /// <summary>A view of an editor's document.</summary>
    public interface IEditorView : ITextView
    {
        ITextSnapshot CurrentSnapshot { get; }
        EditorViewSelection Selection { get; }
        string SelectedText { get; }
        event EventHandler<TextViewTextAreaLayoutEventArgs> TextAreaLayout;
        Rect TransformFromTextArea(Rect rect);
        IEditorViewLine GetViewLine(int offset);
        string GetHtmlContent();
        bool Focus();
        ICollapsedRegionManager CollapsedRegionManager { get; }
        IEnumerable<ITextViewLine> VisibleViewLines { get; }
        string GetHtmlContent(TextRange textRange, int maximumLength);

        /// <summary>A reader of the current snapshot, at the caret.</summary>
        ITextSnapshotReader GetReader();
    }

    /// <summary>The selected range of a view.</summary>
    public class EditorViewSelection
    {
        private readonly SyntaxEditor _editor;

        internal EditorViewSelection(SyntaxEditor editor)
        {
            _editor = editor;
        }

        public int StartOffset { get { return _editor.SelectionStart; } }
        public int EndOffset { get { return _editor.SelectionStart + _editor.SelectionLength; } }
        public TextRange TextRange { get { return new TextRange(StartOffset, EndOffset); } }
        public TextSnapshotRange SnapshotRange { get { return new TextSnapshotRange(_editor.Document.CurrentSnapshot, TextRange); } }
        public int Length { get { return _editor.SelectionLength; } }
        public TextPosition FirstPosition { get { return _editor.Document.CurrentSnapshot.OffsetToPosition(StartOffset); } }
        public TextPosition LastPosition { get { return _editor.Document.CurrentSnapshot.OffsetToPosition(EndOffset); } }
    }

    /// <summary>The caret of an editor.</summary>
    public class EditorCaret
    {
        private readonly SyntaxEditor _editor;

        internal EditorCaret(SyntaxEditor editor)
        {
            _editor = editor;
        }

        public int Offset
        {
            get { return _editor.CaretIndex; }
            set { _editor.CaretIndex = value; }
        }

        public TextPosition Position
        {
            get { return _editor.Document.CurrentSnapshot.OffsetToPosition(Offset); }
            set { Offset = _editor.Document.CurrentSnapshot.PositionToOffset(value); }
        }
    }

    public class EditorSnapshotChangingEventArgs : TextSnapshotChangedEventArgs
    {
        public EditorSnapshotChangingEventArgs(ITextSnapshot oldSnapshot, ITextSnapshot newSnapshot, ITextChangeType changeType, string typedText)
            : base(oldSnapshot, newSnapshot, changeType)
        {
            TypedText = typedText;
            TextChange = oldSnapshot == null ? null : oldSnapshot.CreateTextChange(changeType);
        }

        /// <summary>The change (its type and snapshot).</summary>
        public ITextChange TextChange { get; private set; }

        /// <summary>True where the typed text starts with a word character (a letter or underscore).</summary>
        public bool IsTypedWordStart
        {
            get { return !string.IsNullOrEmpty(TypedText) && (char.IsLetter(TypedText[0]) || TypedText[0] == '_'); }
        }

        public bool Handled { get; set; }

        /// <summary>The text typed by the user where the change is typing, else null.</summary>
        public string TypedText { get; private set; }
        public bool Cancel { get; set; }
    }

    public class EditorSnapshotChangedEventArgs : TextSnapshotChangedEventArgs
    {
        public EditorSnapshotChangedEventArgs(ITextSnapshot oldSnapshot, ITextSnapshot newSnapshot, ITextChangeType changeType, string typedText)
            : base(oldSnapshot, newSnapshot, changeType)
        {
            TypedText = typedText;
            TextChange = oldSnapshot == null ? null : oldSnapshot.CreateTextChange(changeType);
        }

        /// <summary>The change (its type and snapshot).</summary>
        public ITextChange TextChange { get; private set; }

        /// <summary>True where the typed text starts with a word character (a letter or underscore).</summary>
        public bool IsTypedWordStart
        {
            get { return !string.IsNullOrEmpty(TypedText) && (char.IsLetter(TypedText[0]) || TypedText[0] == '_'); }
        }

        public bool Handled { get; set; }

        /// <summary>The text typed by the user where the change is typing, else null.</summary>
        public string TypedText { get; private set; }
    }

    /// <summary>A language service told of every text change made in an editor.</summary>
    public interface IEditorDocumentTextChangeEventSink
    {
        void NotifyDocumentTextChanging(SyntaxEditor editor, EditorSnapshotChangingEventArgs e);
        void NotifyDocumentTextChanged(SyntaxEditor editor, EditorSnapshotChangedEventArgs e);
    }

    public class SyntaxEditor : TextBox
    {
        public static readonly DependencyProperty DocumentProperty = DependencyProperty.Register(
            "Document", typeof(IEditorDocument), typeof(SyntaxEditor), new PropertyMetadata(null, OnDocumentChanged));

        public static readonly DependencyProperty IsDelimiterHighlightingEnabledProperty =
            DependencyProperty.Register("IsDelimiterHighlightingEnabled", typeof(bool), typeof(SyntaxEditor), new PropertyMetadata(true));

        public static readonly DependencyProperty HighlightingStyleRegistryProperty = DependencyProperty.Register(
            "HighlightingStyleRegistry", typeof(Highlighting.IHighlightingStyleRegistry), typeof(SyntaxEditor), new PropertyMetadata(null));

        public static readonly DependencyProperty IsLineNumberMarginVisibleProperty = DependencyProperty.Register("IsLineNumberMarginVisible", typeof(bool), typeof(SyntaxEditor), new PropertyMetadata(false));
        public static readonly DependencyProperty IsIndicatorMarginVisibleProperty = DependencyProperty.Register("IsIndicatorMarginVisible", typeof(bool), typeof(SyntaxEditor), new PropertyMetadata(false));
        public static readonly DependencyProperty IsCurrentLineHighlightingEnabledProperty = DependencyProperty.Register("IsCurrentLineHighlightingEnabled", typeof(bool), typeof(SyntaxEditor), new PropertyMetadata(false));
        public static readonly DependencyProperty CanSplitVerticallyProperty = DependencyProperty.Register("CanSplitVertically", typeof(bool), typeof(SyntaxEditor), new PropertyMetadata(false));
        public static readonly DependencyProperty AreLineModificationMarksVisibleProperty = DependencyProperty.Register("AreLineModificationMarksVisible", typeof(bool), typeof(SyntaxEditor), new PropertyMetadata(false));
        public static readonly DependencyProperty AreIndentationGuidesVisibleProperty = DependencyProperty.Register("AreIndentationGuidesVisible", typeof(bool), typeof(SyntaxEditor), new PropertyMetadata(false));

        public static readonly RoutedEvent DocumentParseDataChangedEvent = EventManager.RegisterRoutedEvent(
            "DocumentParseDataChanged", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(SyntaxEditor));

        public static readonly RoutedEvent PasteDragDropEvent = EventManager.RegisterRoutedEvent(
            "PasteDragDrop", RoutingStrategy.Bubble, typeof(EventHandler<PasteDragDropEventArgs>), typeof(SyntaxEditor));

        private bool _syncing;
        private readonly EditorView _view;
        private EditorCaret _caret;
        private readonly IntelliPromptManager _intelliPrompt = new IntelliPromptManager();

        public SyntaxEditor()
        {
            AcceptsReturn = true;
            AcceptsTab = true;
            _view = new EditorView(this);
            Document = new EditorDocument();
            DataObject.AddPastingHandler(this, (s, e) => RaisePasteDragDrop(e.DataObject, PasteDragDropAction.KeyboardPaste));
        }

        public IEditorDocument Document
        {
            get { return (IEditorDocument)GetValue(DocumentProperty); }
            set { SetValue(DocumentProperty, value); }
        }

        public bool IsDelimiterHighlightingEnabled
        {
            get { return (bool)GetValue(IsDelimiterHighlightingEnabledProperty); }
            set { SetValue(IsDelimiterHighlightingEnabledProperty, value); }
        }

        public IEditorView ActiveView { get { return _view; } }

        public IntelliPromptManager IntelliPrompt { get { return _intelliPrompt; } }

        public Highlighting.IHighlightingStyleRegistry HighlightingStyleRegistry
        {
            get { return (Highlighting.IHighlightingStyleRegistry)GetValue(HighlightingStyleRegistryProperty); }
            set { SetValue(HighlightingStyleRegistryProperty, value); }
        }

        public bool IsLineNumberMarginVisible { get { return (bool)GetValue(IsLineNumberMarginVisibleProperty); } set { SetValue(IsLineNumberMarginVisibleProperty, value); } }
        public bool IsIndicatorMarginVisible { get { return (bool)GetValue(IsIndicatorMarginVisibleProperty); } set { SetValue(IsIndicatorMarginVisibleProperty, value); } }
        public bool IsCurrentLineHighlightingEnabled { get { return (bool)GetValue(IsCurrentLineHighlightingEnabledProperty); } set { SetValue(IsCurrentLineHighlightingEnabledProperty, value); } }
        public bool CanSplitVertically { get { return (bool)GetValue(CanSplitVerticallyProperty); } set { SetValue(CanSplitVerticallyProperty, value); } }
        public bool AreLineModificationMarksVisible { get { return (bool)GetValue(AreLineModificationMarksVisibleProperty); } set { SetValue(AreLineModificationMarksVisibleProperty, value); } }
        public bool AreIndentationGuidesVisible { get { return (bool)GetValue(AreIndentationGuidesVisibleProperty); } set { SetValue(AreIndentationGuidesVisibleProperty, value); } }

        public event EventHandler<EditorSnapshotChangingEventArgs> DocumentTextChanging;
        public event EventHandler<EditorSnapshotChangedEventArgs> DocumentTextChanged;
        public event EventHandler<EditorDocumentChangedEventArgs> DocumentChanged;

        public event RoutedEventHandler DocumentParseDataChanged
        {
            add { AddHandler(DocumentParseDataChangedEvent, value); }
            remove { RemoveHandler(DocumentParseDataChangedEvent, value); }
        }

        public EditorCaret Caret { get { return _caret ?? (_caret = new EditorCaret(this)); } }

        public event EventHandler<PasteDragDropEventArgs> PasteDragDrop
        {
            add { AddHandler(PasteDragDropEvent, value); }
            remove { RemoveHandler(PasteDragDropEvent, value); }
        }

        protected override void OnTextChanged(TextChangedEventArgs e)
        {
            base.OnTextChanged(e);
            if (_syncing || Document == null) return;
            string typedText = null;
            if (e.Changes.Count == 1)
            {
                foreach (var change in e.Changes)
                {
                    if (change.AddedLength > 0 && change.RemovedLength == 0 && change.Offset + change.AddedLength <= Text.Length)
                        typedText = Text.Substring(change.Offset, change.AddedLength);
                }
            }
            var changeType = typedText != null ? TextChangeTypes.Typing : TextChangeTypes.Custom;
            var oldSnapshot = Document.CurrentSnapshot;
            var sinks = Document.Language == null ? new IEditorDocumentTextChangeEventSink[0] : System.Linq.Enumerable.ToArray(Document.Language.GetServices<IEditorDocumentTextChangeEventSink>());
            var changing = new EditorSnapshotChangingEventArgs(oldSnapshot, null, changeType, typedText);
            foreach (var sink in sinks) sink.NotifyDocumentTextChanging(this, changing);
            var changingHandler = DocumentTextChanging;
            if (changingHandler != null) changingHandler(this, changing);
            _syncing = true;
            try { Document.SetText(Text); }
            finally { _syncing = false; }
            var changed = new EditorSnapshotChangedEventArgs(oldSnapshot, Document.CurrentSnapshot, changeType, typedText);
            foreach (var sink in sinks) sink.NotifyDocumentTextChanged(this, changed);
            var changedHandler = DocumentTextChanged;
            if (changedHandler != null) changedHandler(this, changed);
            ParseDocument();
        }

        protected override void OnDrop(DragEventArgs e)
        {
            RaisePasteDragDrop(e.Data, PasteDragDropAction.DragDrop);
            base.OnDrop(e);
        }

        private void RaisePasteDragDrop(IDataObject data, PasteDragDropAction action)
        {
            RaiseEvent(new PasteDragDropEventArgs(PasteDragDropEvent, data, action));
        }

        private static void OnDocumentChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var editor = (SyntaxEditor)d;
            var oldDocument = e.OldValue as IEditorDocument;
            var newDocument = e.NewValue as IEditorDocument;
            if (oldDocument != null) oldDocument.TextChanged -= editor.OnDocumentTextChanged;
            var documentChanged = editor.DocumentChanged;
            if (documentChanged != null) documentChanged(editor, new EditorDocumentChangedEventArgs(oldDocument, newDocument));
            if (newDocument == null) return;
            newDocument.TextChanged += editor.OnDocumentTextChanged;
            editor.ShowDocumentText(newDocument.Text);
        }

        /// <summary>Parses the document with its language's parser and tells the listeners.</summary>
        private void ParseDocument()
        {
            var document = Document;
            var parser = document == null || document.Language == null ? null : document.Language.GetService<ActiproSoftware.Text.Parsing.IParser>();
            if (parser == null) return;
            var request = new ActiproSoftware.Text.Parsing.Implementation.ParseRequest(parser.Key, document.CurrentSnapshot);
            Action<ActiproSoftware.Text.Parsing.IParseData> completed = data => Dispatcher.BeginInvoke(new Action(() =>
            {
                document.ParseData = data;
                RaiseEvent(new RoutedEventArgs(DocumentParseDataChangedEvent, this));
            }));
            var dispatcher = ActiproSoftware.Text.Parsing.AmbientParseRequestDispatcherProvider.Dispatcher;
            if (dispatcher != null) dispatcher.QueueRequest(request, parser, completed);
            else
            {
                document.ParseData = parser.Parse(request);
                RaiseEvent(new RoutedEventArgs(DocumentParseDataChangedEvent, this));
            }
        }

        private void OnDocumentTextChanged(object sender, TextSnapshotChangedEventArgs e)
        {
            ShowDocumentText(e.NewSnapshot.Text);
        }

        private void ShowDocumentText(string text)
        {
            if (_syncing || Text == text) return;
            _syncing = true;
            try
            {
                IsReadOnly = Document != null && Document.IsReadOnly;
                Text = text;
            }
            finally { _syncing = false; }
        }

        private sealed class EditorView : IEditorView
        {
            public EditorView(SyntaxEditor editor)
            {
                SyntaxEditor = editor;
            }

            public SyntaxEditor SyntaxEditor { get; private set; }

            public ITextSnapshot CurrentSnapshot { get { return SyntaxEditor.Document == null ? null : SyntaxEditor.Document.CurrentSnapshot; } }

            public FrameworkElement VisualElement { get { return SyntaxEditor; } }

            public bool Focus()
            {
                return SyntaxEditor.Focus();
            }

            /// <summary>The text box shows every line; nothing is collapsed.</summary>
            public ICollapsedRegionManager CollapsedRegionManager { get { return null; } }

            public IEnumerable<ITextViewLine> VisibleViewLines
            {
                get
                {
                    var snapshot = CurrentSnapshot;
                    int first = Math.Max(0, SyntaxEditor.GetFirstVisibleLineIndex()), last = SyntaxEditor.GetLastVisibleLineIndex();
                    if (last < 0) last = snapshot.LineCount - 1;
                    for (int line = first; line <= last && line < snapshot.LineCount; line++)
                        yield return new ViewLine(SyntaxEditor, snapshot.PositionToOffset(new TextPosition(line, 0)), snapshot.PositionToOffset(new TextPosition(line, int.MaxValue)));
                }
            }

            public EditorViewSelection Selection { get { return new EditorViewSelection(SyntaxEditor); } }

            public string SelectedText { get { return SyntaxEditor.SelectedText; } }

            public event EventHandler<TextViewTextAreaLayoutEventArgs> TextAreaLayout;

            internal void RaiseTextAreaLayout()
            {
                var handler = TextAreaLayout;
                if (handler != null) handler(this, new TextViewTextAreaLayoutEventArgs(new ITextViewLine[0], new ITextViewLine[0], new ITextViewLine[0]));
            }

            /// <summary>The text area is the text box itself, so its coordinates are the view's.</summary>
            public Rect TransformFromTextArea(Rect rect)
            {
                return rect;
            }

            public IEditorViewLine GetViewLine(int offset)
            {
                var snapshot = CurrentSnapshot;
                int line = snapshot.OffsetToPosition(offset).Line;
                int start = snapshot.PositionToOffset(new TextPosition(line, 0));
                return new ViewLine(SyntaxEditor, start, snapshot.PositionToOffset(new TextPosition(line, int.MaxValue)));
            }

            /// <summary>The document text as HTML (encoded, in a pre block).</summary>
            public string GetHtmlContent()
            {
                return "<pre>" + System.Net.WebUtility.HtmlEncode(SyntaxEditor.Text) + "</pre>";
            }

            /// <summary>The range's text as HTML, cut to maximumLength characters.</summary>
            public string GetHtmlContent(TextRange textRange, int maximumLength)
            {
                var text = CurrentSnapshot.GetSubstring(textRange);
                if (maximumLength > 0 && text.Length > maximumLength) text = text.Substring(0, maximumLength);
                return "<pre>" + System.Net.WebUtility.HtmlEncode(text) + "</pre>";
            }

            public ITextSnapshotReader GetReader()
            {
                var snapshot = CurrentSnapshot;
                return snapshot == null ? null : snapshot.GetReader(SyntaxEditor.CaretIndex);
            }
        }
    }

    internal sealed class ViewLine : IEditorViewLine
    {
        public TextViewLineVisibility Visibility { get { return TextViewLineVisibility.Visible; } }
        public double TranslationY { get { return GetCharacterBounds(StartOffset).Top; } }

        private readonly SyntaxEditor _editor;

        public ViewLine(SyntaxEditor editor, int startOffset, int endOffset)
        {
            _editor = editor;
            StartOffset = startOffset;
            EndOffset = endOffset;
        }

        public int StartOffset { get; private set; }
        public int EndOffset { get; private set; }
        public TextRange TextRange { get { return new TextRange(StartOffset, EndOffset); } }

        public TextRange TextRangeIncludingLineTerminator
        {
            get
            {
                int end = EndOffset;
                var text = _editor.Text;
                if (end < text.Length && text[end] == '\r') end++;
                if (end < text.Length && text[end] == '\n') end++;
                return new TextRange(StartOffset, end);
            }
        }

        public TextBounds GetCharacterBounds(int offset)
        {
            return new TextBounds(_editor.GetRectFromCharacterIndex(Math.Max(0, Math.Min(offset, _editor.Text.Length))));
        }

        public IList<TextBounds> GetTextBounds(TextRange textRange)
        {
            var first = GetCharacterBounds(textRange.FirstOffset).Rect;
            var last = GetCharacterBounds(textRange.LastOffset).Rect;
            return new List<TextBounds> { new TextBounds(Rect.Union(first, last)) };
        }
    }

    /// <summary>Makes a tagger of the given type for an editor view (through its IEditorView constructor).</summary>
    public class TextViewTaggerProvider<T> : ITextViewTaggerProvider where T : ITagger
    {
        private readonly Type _taggerType;

        public TextViewTaggerProvider(Type taggerType)
        {
            if (taggerType == null) throw new ArgumentNullException("taggerType");
            _taggerType = taggerType;
        }

        public ITagger GetTagger(IEditorView view)
        {
            return (ITagger)Activator.CreateInstance(_taggerType, view);
        }
    }

    /// <summary>Tags the bracket pairs around the caret of a view.</summary>
    public class DelimiterHighlightTagger : ITagger
    {
        public DelimiterHighlightTagger(IEditorView view)
        {
            View = view;
        }

        public IEditorView View { get; private set; }
    }

    /// <summary>The classification types of the editor's own display items (such as matched delimiters).</summary>
    public class DisplayItemClassificationTypeProvider
    {
        private static readonly IClassificationType _delimiterMatching = new ClassificationType("DelimiterMatching", "Matched delimiter");

        public IClassificationType DelimiterMatching { get { return _delimiterMatching; } }

        /// <summary>Registers the display item types with default styles in the ambient highlighting registry.</summary>
        public void RegisterAll()
        {
            Highlighting.Implementation.AmbientHighlightingStyleRegistry.Instance.Register(_delimiterMatching,
                new Highlighting.Implementation.HighlightingStyle(null, System.Windows.Media.Brushes.LightGray));
        }
    }
}
