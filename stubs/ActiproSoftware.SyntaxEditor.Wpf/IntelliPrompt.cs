// Stand-in for Actipro's IntelliPrompt (ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt and
// .IntelliPrompt.Implementation): completion lists, quick info, parameter info and smart tag sessions shown in a
// popup at the caret, their providers, content providers and code snippet folders.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Utility;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Primitives;

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt
{
    public interface IIntelliPromptSessionType
    {
        string Key { get; }
    }

    public static class IntelliPromptSessionTypes
    {
        public static readonly IIntelliPromptSessionType Completion = new SessionType("Completion");
        public static readonly IIntelliPromptSessionType QuickInfo = new SessionType("QuickInfo");
        public static readonly IIntelliPromptSessionType ParameterInfo = new SessionType("ParameterInfo");
        public static readonly IIntelliPromptSessionType SmartTag = new SessionType("SmartTag");

        private sealed class SessionType : IIntelliPromptSessionType
        {
            public SessionType(string key) { Key = key; }
            public string Key { get; private set; }
        }
    }

    public interface IIntelliPromptSession
    {
        bool IsOpen { get; }
        IEditorView View { get; }
        TextSnapshotRange SnapshotRange { get; }
        void Close(bool cancelled);
    }

    public interface ICompletionItem
    {
        string Text { get; }
        string AutoCompletePreText { get; }
        string AutoCompletePostText { get; }
    }

    public interface ICompletionSession : IIntelliPromptSession
    {
        IList<ICompletionItem> Items { get; }
        Implementation.CompletionSelection Selection { get; }
    }

    public interface IQuickInfoSession : IIntelliPromptSession { }

    public interface IParameterInfoSession : IIntelliPromptSession
    {
        void Close();
        Rect? Bounds { get; }
    }

    public interface ISmartTagSession : IIntelliPromptSession
    {
        Rect? Bounds { get; }
    }

    public interface IContentProvider : Implementation.IntelliPromptContentProvider
    {
    }

    public interface IParameterizedContentProvider : IContentProvider
    {
        int? ParameterIndex { get; set; }
    }

    public interface IImageSourceProvider
    {
        ImageSource GetImageSource();
    }

    public interface ICodeSnippetMetadata
    {
        string Title { get; }
        string Shortcut { get; }
        string Description { get; }
    }

    public interface ICodeSnippetFolder
    {
        string Name { get; }
        IList<ICodeSnippetFolder> Folders { get; }
        IList<ICodeSnippetMetadata> Items { get; }
    }

    public interface ICompletionProvider : IOrderable
    {
        bool RequestSession(IEditorView view, bool canCommitWithoutPopup);
    }

    public interface IQuickInfoProvider : IOrderable
    {
        object GetContext(IEditorView view, int offset);
    }

    public interface IParameterInfoProvider : IOrderable
    {
        bool RequestSession(IEditorView view);
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation
{
    /// <summary>A session that shows its content in a popup at the caret.</summary>
    public abstract class IntelliPromptSessionBase : IIntelliPromptSession
    {
        private Popup _popup;
        private readonly Dictionary<Type, object> _services = new Dictionary<Type, object>();

        /// <summary>Registers a service of the session (such as an event sink) under its type.</summary>
        protected void RegisterService<T>(T service) where T : class
        {
            if (service == null) throw new ArgumentNullException("service");
            _services[typeof(T)] = service;
        }

        /// <summary>The session's service of type T, or null.</summary>
        public T GetService<T>() where T : class
        {
            object service;
            return _services.TryGetValue(typeof(T), out service) ? service as T : null;
        }

        /// <summary>The screen bounds of a popup's content, or null where it is not shown.</summary>
        protected static Rect? GetPopupBounds(Popup popup)
        {
            if (popup == null || !popup.IsOpen || popup.Child == null || PresentationSource.FromVisual(popup.Child) == null) return null;
            var topLeft = popup.Child.PointToScreen(new Point(0, 0));
            return new Rect(topLeft, popup.Child.RenderSize);
        }

        public bool IsOpen { get { return _popup != null && _popup.IsOpen; } }
        public IEditorView View { get; private set; }
        public TextSnapshotRange SnapshotRange { get; protected set; }
        public abstract IIntelliPromptSessionType SessionType { get; }
        public virtual bool ClosesOnLostFocus { get { return true; } }
        public virtual Rect? Bounds { get { return _popup == null || _popup.Child == null ? (Rect?)null : new Rect(_popup.Child.RenderSize); } }
        protected virtual Rect? PlacementRectangle { get { return null; } }

        public event EventHandler Opened;
        public event EventHandler Closed;

        public void Open(IEditorView view, TextRange textRange)
        {
            if (view == null) throw new ArgumentNullException("view");
            View = view;
            SnapshotRange = new TextSnapshotRange(view.CurrentSnapshot, textRange);
            var editor = view.SyntaxEditor;
            _popup = new Popup { PlacementTarget = editor, Placement = PlacementMode.RelativePoint, StaysOpen = !ClosesOnLostFocus, Child = MakePopupContent() };
            Reposition();
            _popup.IsOpen = true;
            editor.IntelliPrompt.Add(this);
            OnOpened(EventArgs.Empty);
        }

        public void Open(IEditorView view, TextSnapshotRange snapshotRange)
        {
            Open(view, snapshotRange.TextRange);
        }

        internal virtual FrameworkElement MakePopupContent()
        {
            return CreatePopupContent();
        }

        public void Open(IEditorView view)
        {
            Open(view, new TextRange(view.SyntaxEditor.CaretIndex));
        }

        internal void Reopen()
        {
            if (_popup == null) return;
            _popup.Child = MakePopupContent();
            Reposition();
        }

        public void Close(bool cancelled)
        {
            if (!IsOpen) return;
            var args = new CancelEventArgs(cancelled);
            _popup.IsOpen = false;
            if (View != null) View.SyntaxEditor.IntelliPrompt.Remove(this);
            OnClosed(args);
        }

        public virtual void Reposition()
        {
            if (_popup == null || View == null) return;
            var editor = View.SyntaxEditor;
            _popup.PlacementRectangle = PlacementRectangle ?? editor.GetRectFromCharacterIndex(Math.Min(Math.Max(0, SnapshotRange.StartOffset), editor.Text.Length), true);
        }

        protected virtual FrameworkElement CreatePopupContent()
        {
            return new ContentControl();
        }

        protected virtual void OnOpened(EventArgs e)
        {
            var handler = Opened;
            if (handler != null) handler(this, e);
        }

        protected virtual void OnClosed(CancelEventArgs e)
        {
            var handler = Closed;
            if (handler != null) handler(this, e);
        }
    }

    public class CompletionItem : ICompletionItem
    {
        public CompletionItem(string text, IImageSourceProvider imageSourceProvider, IContentProvider descriptionProvider, string autoCompletePreText, string autoCompletePostText)
        {
            Text = text;
            ImageSourceProvider = imageSourceProvider;
            DescriptionProvider = descriptionProvider;
            AutoCompletePreText = autoCompletePreText ?? text;
            AutoCompletePostText = autoCompletePostText;
        }

        public string Text { get; private set; }
        public IImageSourceProvider ImageSourceProvider { get; private set; }
        public IContentProvider DescriptionProvider { get; private set; }
        public string AutoCompletePreText { get; private set; }
        public string AutoCompletePostText { get; private set; }

        public override string ToString()
        {
            return Text;
        }
    }

    public enum CompletionSelectionState
    {
        Partial,
        Full,
        Selected
    }

    public class CompletionSelection
    {
        public CompletionSelection(ICompletionItem item, CompletionSelectionState state)
        {
            Item = item;
            State = state;
        }

        public ICompletionItem Item { get; private set; }
        public CompletionSelectionState State { get; private set; }
    }

    public enum CompletionFilterDisplayMode
    {
        Hidden,
        Collapsed,
        Expanded
    }

    /// <summary>A named filter; items for which the predicate returns true are hidden while it is active.</summary>
    public class CompletionFilter
    {
        public CompletionFilter(string key, Func<ICompletionSession, ICompletionItem, bool> filter)
        {
            Key = key;
            Filter = filter;
        }

        public string Key { get; private set; }
        public Func<ICompletionSession, ICompletionItem, bool> Filter { get; private set; }
        public bool IsActive { get; set; }
        public object Content { get; set; }
        public CompletionFilterDisplayMode DisplayMode { get; set; }
    }

    [Flags]
    public enum CompletionMatchOptions
    {
        None = 0,
        IsCaseInsensitive = 1,
        UseAcronyms = 2,
        UseShorthand = 4,
        TargetsDisplayText = 8
    }

    public interface ICompletionItemMatcher
    {
        string Key { get; }
        CompletionSelection Match(ICompletionSession session, IEnumerable<ICompletionItem> items, string text, bool allowPartialMatch);
    }

    /// <summary>Matches items whose text fits the regular expression made from the typed text.</summary>
    public abstract class RegexCompletionItemMatcherBase : ICompletionItemMatcher
    {
        public abstract string Key { get; }

        protected abstract Regex GetRegex(string text);

        /// <summary>The first item whose text fits the regular expression made from the text.</summary>
        public CompletionSelection Match(ICompletionSession session, IEnumerable<ICompletionItem> items, string text, bool allowPartialMatch)
        {
            var regex = GetRegex(text ?? string.Empty);
            if (regex == null || items == null) return null;
            foreach (var item in items)
            {
                var match = regex.Match(item.Text ?? string.Empty);
                if (!match.Success) continue;
                if (match.Length == (item.Text ?? string.Empty).Length) return new CompletionSelection(item, CompletionSelectionState.Full);
                if (allowPartialMatch) return new CompletionSelection(item, CompletionSelectionState.Partial);
            }
            return null;
        }
    }

    /// <summary>A completion list: typed text selects the best matching item; Enter or Tab commits it.</summary>
    public class CompletionSession : IntelliPromptSessionBase, ICompletionSession, ActiproSoftware.Windows.Controls.SyntaxEditor.IEditorDocumentTextChangeEventSink
    {
        private readonly List<ICompletionItem> _items = new List<ICompletionItem>();
        private readonly List<char> _allowedCharacters = new List<char>();
        private readonly List<CompletionFilter> _filters = new List<CompletionFilter>();
        private readonly List<ICompletionItemMatcher> _itemMatchers = new List<ICompletionItemMatcher>();
        private IntelliPromptCompletionList _list;

        public CompletionSession()
        {
            for (char c = 'a'; c <= 'z'; c++) { _allowedCharacters.Add(c); _allowedCharacters.Add(char.ToUpperInvariant(c)); }
            for (char c = '0'; c <= '9'; c++) _allowedCharacters.Add(c);
            _allowedCharacters.Add('_');
            _allowedCharacters.Add('(');
        }

        public override IIntelliPromptSessionType SessionType { get { return IntelliPromptSessionTypes.Completion; } }
        public IList<ICompletionItem> Items { get { return _items; } }
        public IList<char> AllowedCharacters { get { return _allowedCharacters; } }
        public IList<CompletionFilter> Filters { get { return _filters; } }
        public IList<ICompletionItemMatcher> ItemMatchers { get { return _itemMatchers; } }

        /// <summary>Whether a request that matches one item commits it without showing the list.</summary>
        public bool CanCommitWithoutPopup { get; set; }
        public CompletionMatchOptions MatchOptions { get; set; }
        public CompletionSelection Selection { get; set; }

        /// <summary>The text typed since the session opened.</summary>
        public string TypedText
        {
            get
            {
                if (View == null) return string.Empty;
                int start = SnapshotRange.StartOffset, end = View.SyntaxEditor.CaretIndex;
                return end > start ? View.CurrentSnapshot.GetSubstring(start, end - start) : string.Empty;
            }
        }

        public event EventHandler Committed;

        internal override FrameworkElement MakePopupContent()
        {
            return CreatePopupContent();
        }

        protected new virtual IntelliPromptCompletionList CreatePopupContent()
        {
            _list = new IntelliPromptCompletionList { ItemsSource = VisibleItems(), DisplayMemberPath = "Text", MaxHeight = 240, MinWidth = 160 };
            _list.MouseDoubleClick += (s, e) => Commit();
            _list.KeyDown += (s, e) =>
            {
                if (e.Key == Key.Enter || e.Key == Key.Tab) { Commit(); e.Handled = true; }
                else if (e.Key == Key.Escape) { Close(true); e.Handled = true; }
            };
            _list.SelectionChanged += (s, e) => Selection = _list.SelectedItem == null ? null : new CompletionSelection((ICompletionItem)_list.SelectedItem, CompletionSelectionState.Selected);
            if (_list.Items.Count > 0) _list.SelectedIndex = 0;
            return _list;
        }

        private List<ICompletionItem> VisibleItems()
        {
            return _items.Where(i => !_filters.Any(f => f.IsActive && f.Filter != null && f.Filter(this, i))).ToList();
        }

        /// <summary>Selects the first item that starts with the typed text.</summary>
        protected virtual void OnDocumentTextChanged(SyntaxEditor editor, EditorSnapshotChangedEventArgs e)
        {
            if (!IsOpen) return;
            var typed = TypedText;
            var comparison = (MatchOptions & CompletionMatchOptions.IsCaseInsensitive) != 0 ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
            var match = VisibleItems().FirstOrDefault(i => (i.Text ?? string.Empty).StartsWith(typed, comparison));
            Selection = match == null ? null : new CompletionSelection(match, string.Equals(match.Text, typed, comparison) ? CompletionSelectionState.Full : CompletionSelectionState.Partial);
            if (_list != null && match != null) _list.SelectedItem = match;
        }

        protected virtual void OnCommitted(EventArgs e)
        {
            var handler = Committed;
            if (handler != null) handler(this, e);
        }

        public void Commit()
        {
            var item = Selection == null ? null : Selection.Item;
            if (item == null || View == null) return;
            var editor = View.SyntaxEditor;
            string pre = item.AutoCompletePreText ?? string.Empty;
            int start = Math.Min(SnapshotRange.StartOffset, editor.Text.Length);
            int end = Math.Max(start, Math.Min(editor.CaretIndex, editor.Text.Length));
            editor.Document.ReplaceText(TextChangeTypes.AutoComplete, new TextRange(start, end), pre + (item.AutoCompletePostText ?? string.Empty));
            editor.CaretIndex = start + pre.Length;
            Close(false);
            OnCommitted(EventArgs.Empty);
            editor.Focus();
        }

        void ActiproSoftware.Windows.Controls.SyntaxEditor.IEditorDocumentTextChangeEventSink.NotifyDocumentTextChanging(SyntaxEditor editor, EditorSnapshotChangingEventArgs e)
        {
        }

        void ActiproSoftware.Windows.Controls.SyntaxEditor.IEditorDocumentTextChangeEventSink.NotifyDocumentTextChanged(SyntaxEditor editor, EditorSnapshotChangedEventArgs e)
        {
            OnDocumentTextChanged(editor, e);
        }
    }

    public class QuickInfoSession : IntelliPromptSessionBase, IQuickInfoSession
    {
        public override IIntelliPromptSessionType SessionType { get { return IntelliPromptSessionTypes.QuickInfo; } }
        public object Context { get; set; }
        public object Content { get; set; }

        protected override FrameworkElement CreatePopupContent()
        {
            return new Border { Background = SystemColors.InfoBrush, BorderBrush = SystemColors.ActiveBorderBrush, BorderThickness = new Thickness(1), Padding = new Thickness(4), Child = new ContentControl { Content = Content } };
        }
    }

    /// <summary>One signature shown by a parameter info session.</summary>
    public class SignatureItem
    {
        public SignatureItem(IContentProvider contentProvider, object tag)
        {
            ContentProvider = contentProvider;
            Tag = tag;
        }

        public IContentProvider ContentProvider { get; private set; }
        public object Tag { get; private set; }
    }

    public class ParameterInfoSession : IntelliPromptSessionBase, IParameterInfoSession
    {
        private readonly List<SignatureItem> _items = new List<SignatureItem>();

        public override IIntelliPromptSessionType SessionType { get { return IntelliPromptSessionTypes.ParameterInfo; } }
        public IList<SignatureItem> Items { get { return _items; } }
        public SignatureItem Selection { get; set; }

        /// <summary>The one-based number of the selected signature (1 where none is selected and there are items).</summary>
        public int DisplaySelectedIndex
        {
            get
            {
                if (_items.Count == 0) return 0;
                int index = Selection == null ? 0 : _items.IndexOf(Selection);
                return Math.Max(0, index) + 1;
            }
        }

        /// <summary>Shows the content again, for example after the current parameter changed.</summary>
        public void Refresh()
        {
            if (IsOpen) Reopen();
        }

        public void Close()
        {
            Close(false);
        }

        protected override FrameworkElement CreatePopupContent()
        {
            var item = Selection ?? _items.FirstOrDefault();
            return new Border { Background = SystemColors.InfoBrush, BorderThickness = new Thickness(1), BorderBrush = SystemColors.ActiveBorderBrush, Padding = new Thickness(4), Child = new ContentControl { Content = item == null || item.ContentProvider == null ? null : item.ContentProvider.GetContent() } };
        }
    }

    /// <summary>Provides completion sessions; subclasses open them.</summary>
    public abstract class CompletionProviderBase : ICompletionProvider
    {
        protected CompletionProviderBase(string key, params Ordering[] orderings)
        {
            Key = key;
            Orderings = orderings ?? new Ordering[0];
        }

        public string Key { get; private set; }
        public IEnumerable<Ordering> Orderings { get; private set; }
        public abstract bool RequestSession(IEditorView view, bool canCommitWithoutPopup);
    }

    public abstract class ParameterInfoProviderBase : IParameterInfoProvider
    {
        protected ParameterInfoProviderBase(string key, params Ordering[] orderings)
        {
            Key = key;
            Orderings = orderings ?? new Ordering[0];
        }

        public string Key { get; private set; }
        public IEnumerable<Ordering> Orderings { get; private set; }
        public abstract bool RequestSession(IEditorView view);
    }

    /// <summary>Provides quick info: GetContext finds what is at an offset, RequestSession shows it.</summary>
    public abstract class QuickInfoProviderBase : IQuickInfoProvider
    {
        protected QuickInfoProviderBase(string key, params Ordering[] orderings)
        {
            Key = key;
            Orderings = orderings ?? new Ordering[0];
        }

        protected QuickInfoProviderBase()
            : this("QuickInfo")
        {
        }

        public string Key { get; private set; }
        public IEnumerable<Ordering> Orderings { get; private set; }
        protected abstract IEnumerable<Type> ContextTypes { get; }
        public abstract object GetContext(IEditorView view, int offset);
        protected abstract bool RequestSession(IEditorView view, object context);

        public bool RequestSession(IEditorView view, int offset)
        {
            var context = GetContext(view, offset);
            return context != null && RequestSession(view, context);
        }
    }

    /// <summary>Quick info for the indicators under the mouse.</summary>
    public class IndicatorQuickInfoProvider : QuickInfoProviderBase
    {
        protected override IEnumerable<Type> ContextTypes { get { return new Type[0]; } }
        public override object GetContext(IEditorView view, int offset) { return null; }
        protected override bool RequestSession(IEditorView view, object context) { return false; }
    }

    /// <summary>Turns a small HTML-like snippet into text content (tags left out).</summary>
    public class HtmlContentProvider : IContentProvider
    {
        private readonly string _htmlSnippet;

        public HtmlContentProvider(string htmlSnippet)
        {
            _htmlSnippet = htmlSnippet ?? string.Empty;
        }

        public static string Escape(string text)
        {
            return WebUtility.HtmlEncode(text ?? string.Empty);
        }

        public object GetContent()
        {
            var text = Regex.Replace(_htmlSnippet, @"<br\s*/?>", Environment.NewLine, RegexOptions.IgnoreCase);
            foreach (Match image in Regex.Matches(text, @"<img\s+src=""([^""]*)""[^>]*>", RegexOptions.IgnoreCase)) GetImage(image.Groups[1].Value);
            return new TextBlock { Text = WebUtility.HtmlDecode(Regex.Replace(text, @"<[^>]+>", string.Empty)), TextWrapping = TextWrapping.Wrap };
        }

        protected virtual System.Windows.Controls.Image GetImage(string source)
        {
            return null;
        }
    }

    /// <summary>Gives the content an IntelliPrompt popup shows.</summary>
    public interface IntelliPromptContentProvider
    {
        object GetContent();
    }

    /// <summary>The code snippets a language offers, in folders.</summary>
    public class CodeSnippetProvider
    {
        public ICodeSnippetFolder RootFolder { get; set; }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation
{
    /// <summary>A folder of code snippets: the *.snippet files of a directory and its subfolders.</summary>
    public class CodeSnippetFolder : ICodeSnippetFolder
    {
        private readonly List<ICodeSnippetFolder> _folders = new List<ICodeSnippetFolder>();
        private readonly List<ICodeSnippetMetadata> _items = new List<ICodeSnippetMetadata>();

        public CodeSnippetFolder(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
        public IList<ICodeSnippetFolder> Folders { get { return _folders; } }
        public IList<ICodeSnippetMetadata> Items { get { return _items; } }

        /// <summary>Reads a directory into a folder, named as given or after the directory.</summary>
        public static CodeSnippetFolder LoadFrom(string path, string name)
        {
            var folder = new CodeSnippetFolder(name ?? System.IO.Path.GetFileName(path));
            foreach (var file in System.IO.Directory.GetFiles(path, "*.snippet"))
                folder._items.Add(new CodeSnippetFile(file));
            foreach (var directory in System.IO.Directory.GetDirectories(path))
                folder._folders.Add(LoadFrom(directory, null));
            return folder;
        }

        private sealed class CodeSnippetFile : ICodeSnippetMetadata
        {
            public CodeSnippetFile(string path)
            {
                Path = path;
                Title = System.IO.Path.GetFileNameWithoutExtension(path);
                try
                {
                    var header = System.Xml.Linq.XDocument.Load(path).Descendants().FirstOrDefault(e => e.Name.LocalName == "Header");
                    if (header == null) return;
                    Title = HeaderValue(header, "Title") ?? Title;
                    Shortcut = HeaderValue(header, "Shortcut");
                    Description = HeaderValue(header, "Description");
                }
                catch (System.Xml.XmlException)
                {
                }
            }

            private static string HeaderValue(System.Xml.Linq.XElement header, string name)
            {
                var element = header.Elements().FirstOrDefault(e => e.Name.LocalName == name);
                return element == null ? null : element.Value;
            }

            public string Path { get; private set; }
            public string Title { get; private set; }
            public string Shortcut { get; private set; }
            public string Description { get; private set; }
        }
    }
}
