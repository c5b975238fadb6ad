// Stand-in for Actipro SyntaxEditor's view, adornment, outlining and IntelliPrompt service types
// (ActiproSoftware.Windows.Controls.SyntaxEditor and its .Adornments, .Outlining, .IntelliPrompt, .Implementation
// and .Primitives namespaces), written from what the SQL editor calls. Sessions show their content in a popup at
// the caret; adornments are kept per layer; outlining nodes are ranges of the snapshot.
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
using ActiproSoftware.Text;
using ActiproSoftware.Text.Tagging;
using ActiproSoftware.Text.Utility;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;

namespace ActiproSoftware.Windows.Controls.SyntaxEditor
{
    public interface ITextView
    {
        SyntaxEditor SyntaxEditor { get; }
        FrameworkElement VisualElement { get; }
    }

    public interface ITextViewLine
    {
        int StartOffset { get; }
        int EndOffset { get; }
        TextRange TextRange { get; }
        TextRange TextRangeIncludingLineTerminator { get; }
        double TranslationY { get; }
        TextBounds GetCharacterBounds(int offset);
        IList<TextBounds> GetTextBounds(TextRange textRange);
    }

    public interface IEditorViewLine : ITextViewLine
    {
        TextViewLineVisibility Visibility { get; }
    }

    /// <summary>The collapsed (outlined) regions of a view.</summary>
    public interface ICollapsedRegionManager
    {
        IEnumerable<TextSnapshotRange> GetCollapsedRanges(TextSnapshotRange snapshotRange);
    }

    public enum TextViewLineVisibility
    {
        Visible,
        Hidden
    }

    /// <summary>A rectangle of text in the text area.</summary>
    public struct TextBounds
    {
        public TextBounds(Rect rect)
            : this()
        {
            Rect = rect;
        }

        public Rect Rect { get; private set; }
        public double Left { get { return Rect.Left; } }
        public double Top { get { return Rect.Top; } }
        public double Width { get { return Rect.Width; } }
        public double Height { get { return Rect.Height; } }
        public double Bottom { get { return Rect.Bottom; } }
        public double Right { get { return Rect.Right; } }
    }

    public class EditorViewSelectionEventArgs : EventArgs
    {
        public EditorViewSelectionEventArgs(IEditorView view)
        {
            View = view;
        }

        public IEditorView View { get; private set; }
    }

    public class EditorDocumentChangedEventArgs : EventArgs
    {
        public EditorDocumentChangedEventArgs(IEditorDocument oldValue, IEditorDocument newValue)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }

        public IEditorDocument OldValue { get; private set; }
        public IEditorDocument NewValue { get; private set; }
    }

    public class TextViewTextAreaLayoutEventArgs : EventArgs
    {
        public TextViewTextAreaLayoutEventArgs(IEnumerable<ITextViewLine> addedOrUpdated, IEnumerable<ITextViewLine> removed, IEnumerable<ITextViewLine> translated)
        {
            AddedOrUpdatedViewLines = addedOrUpdated.ToList();
            RemovedViewLines = removed.ToList();
            TranslatedViewLines = translated.ToList();
        }

        public IList<ITextViewLine> AddedOrUpdatedViewLines { get; private set; }
        public IList<ITextViewLine> RemovedViewLines { get; private set; }
        public IList<ITextViewLine> TranslatedViewLines { get; private set; }
    }

    /// <summary>Options of a text change made through a view.</summary>
    public class EditorViewTextChangeOptions : ITextChangeOptions
    {
        public object CustomData { get; set; }
        public bool RetainSelection { get; set; }
    }

    public interface IEditorViewSelectionChangeEventSink
    {
        void NotifySelectionChanged(IEditorView view, EditorViewSelectionEventArgs e);
    }

    public interface IEditorViewKeyInputEventSink
    {
        void NotifyKeyDown(IEditorView view, System.Windows.Input.KeyEventArgs e);
        void NotifyKeyUp(IEditorView view, System.Windows.Input.KeyEventArgs e);
    }

    public interface ITextViewTaggerProvider
    {
        ITagger GetTagger(IEditorView view);
    }

    /// <summary>A list of open sessions that can be looked up by session type.</summary>
    public class IntelliPromptSessionCollection : IEnumerable<IIntelliPromptSession>
    {
        private readonly IList<IIntelliPromptSession> _sessions;

        internal IntelliPromptSessionCollection(IList<IIntelliPromptSession> sessions)
        {
            _sessions = sessions;
        }

        /// <summary>The open session of the type, or null.</summary>
        public IntelliPrompt.Implementation.IntelliPromptSessionBase this[IIntelliPromptSessionType sessionType]
        {
            get
            {
                return _sessions.OfType<IntelliPrompt.Implementation.IntelliPromptSessionBase>()
                    .FirstOrDefault(s => s.SessionType == sessionType);
            }
        }

        public IEnumerator<IIntelliPromptSession> GetEnumerator() { return _sessions.GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>The open IntelliPrompt sessions of an editor.</summary>
    public class IntelliPromptManager
    {
        private readonly List<IIntelliPromptSession> _sessions = new List<IIntelliPromptSession>();

        public IntelliPromptSessionCollection Sessions { get { return new IntelliPromptSessionCollection(_sessions.Where(s => s.IsOpen).ToList()); } }

        internal void Add(IIntelliPromptSession session)
        {
            if (!_sessions.Contains(session)) _sessions.Add(session);
        }

        internal void Remove(IIntelliPromptSession session)
        {
            _sessions.Remove(session);
        }

        public void CloseSessions(IIntelliPromptSessionType sessionType)
        {
            foreach (var session in Sessions.ToList())
            {
                var typed = session as IntelliPrompt.Implementation.IntelliPromptSessionBase;
                if (typed == null || typed.SessionType == sessionType) session.Close(true);
            }
        }

        public void RepositionAll()
        {
            foreach (var session in Sessions.OfType<IntelliPrompt.Implementation.IntelliPromptSessionBase>()) session.Reposition();
        }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Implementation
{
    /// <summary>An editing action run on a view.</summary>
    public abstract class EditActionBase
    {
        /// <summary>An action keyed by its type name.</summary>
        protected EditActionBase()
        {
            Key = GetType().Name;
        }

        protected EditActionBase(string key)
        {
            Key = key;
        }

        /// <summary>A binding that runs this action on the editor whose command it is.</summary>
        protected System.Windows.Input.CommandBinding CreateCommandBinding(System.Windows.Input.ICommand command)
        {
            return new System.Windows.Input.CommandBinding(command,
                (sender, e) =>
                {
                    var editor = sender as SyntaxEditor;
                    if (editor != null && CanExecute(editor.ActiveView)) Execute(editor.ActiveView);
                },
                (sender, e) =>
                {
                    var editor = sender as SyntaxEditor;
                    e.CanExecute = editor != null && CanExecute(editor.ActiveView);
                });
        }

        public string Key { get; private set; }

        public virtual bool CanExecute(IEditorView view)
        {
            return view != null;
        }

        public abstract void Execute(IEditorView view);
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Primitives
{
    /// <summary>The list a completion session shows.</summary>
    public class IntelliPromptCompletionList : ListBox
    {
        /// <summary>The element that hosts the filter buttons, where the template has one.</summary>
        public FrameworkElement FilterElement { get; set; }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Adornments
{
    public interface IAdornmentLayer
    {
        void AddAdornment(UIElement element, Point location, ITextViewLine viewLine, TextSnapshotRange snapshotRange, TextRangeTrackingModes trackingMode, object tag);
        IEnumerable<UIElement> FindAdornments(ITextViewLine viewLine);
        void RemoveAdornments(IEnumerable<UIElement> adornments);
        void RemoveAllAdornments();
    }

    public class AdornmentLayerDefinition
    {
        public AdornmentLayerDefinition(string key, Ordering[] orderings)
        {
            Key = key;
            Orderings = orderings ?? new Ordering[0];
        }

        public string Key { get; private set; }
        public IEnumerable<Ordering> Orderings { get; private set; }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Adornments
{
    /// <summary>The editor's own adornment layers, which language layers order themselves against.</summary>
    public static class AdornmentLayerDefinitions
    {
        public static readonly AdornmentLayerDefinition TextForeground = new AdornmentLayerDefinition("TextForeground", null);
        public static readonly AdornmentLayerDefinition Squiggle = new AdornmentLayerDefinition("Squiggle", null);
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Adornments.Implementation
{
    using ActiproSoftware.Windows.Controls.SyntaxEditor.Adornments;

    /// <summary>Owns one adornment layer of a view.</summary>
    public abstract class AdornmentManagerBase<T> where T : class, IEditorView
    {
        protected AdornmentManagerBase(T view, AdornmentLayerDefinition layerDefinition, bool isForLanguage)
        {
            View = view;
            AdornmentLayer = new LayerStore(layerDefinition);
        }

        public T View { get; private set; }
        public IAdornmentLayer AdornmentLayer { get; private set; }
        public bool IsActive { get; set; } = true;

        public void Close()
        {
            AdornmentLayer.RemoveAllAdornments();
            IsActive = false;
            OnClosed();
        }

        protected virtual void OnClosed()
        {
        }

        private sealed class LayerStore : IAdornmentLayer
        {
            private readonly List<Tuple<UIElement, ITextViewLine>> _adornments = new List<Tuple<UIElement, ITextViewLine>>();

            public LayerStore(AdornmentLayerDefinition definition)
            {
                Definition = definition;
            }

            public AdornmentLayerDefinition Definition { get; private set; }

            public void AddAdornment(UIElement element, Point location, ITextViewLine viewLine, TextSnapshotRange snapshotRange, TextRangeTrackingModes trackingMode, object tag)
            {
                _adornments.Add(Tuple.Create(element, viewLine));
            }

            public IEnumerable<UIElement> FindAdornments(ITextViewLine viewLine)
            {
                return _adornments.Where(a => ReferenceEquals(a.Item2, viewLine)).Select(a => a.Item1).ToList();
            }

            public void RemoveAdornments(IEnumerable<UIElement> adornments)
            {
                var remove = new HashSet<UIElement>(adornments);
                _adornments.RemoveAll(a => remove.Contains(a.Item1));
            }

            public void RemoveAllAdornments()
            {
                _adornments.Clear();
            }
        }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining
{
    public interface IOutliner
    {
        AutomaticOutliningUpdateTrigger UpdateTrigger { get; }
        IOutliningSource GetOutliningSource(ITextSnapshot snapshot);
    }

    public interface IOutliningSource
    {
        IEnumerable<IOutliningNode> Nodes { get; }
    }

    public interface IOutliningNode
    {
        IOutliningNodeDefinition Definition { get; }
        TextSnapshotRange SnapshotRange { get; }
    }

    public interface IOutliningNodeDefinition
    {
        string Key { get; }
        object GetCollapsedContent(IOutliningNode node);
    }

    public enum AutomaticOutliningUpdateTrigger
    {
        None,
        TextChanged,
        ParseDataChanged
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining.Implementation
{
    using ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining;

    public class OutliningNodeDefinition : IOutliningNodeDefinition
    {
        public OutliningNodeDefinition(string key)
        {
            Key = key;
            DefaultCollapsedContent = "...";
        }

        public string Key { get; private set; }
        public object DefaultCollapsedContent { get; set; }
        public bool IsImplementation { get; set; }

        public virtual object GetCollapsedContent(IOutliningNode node)
        {
            return DefaultCollapsedContent;
        }
    }

    /// <summary>An outlining source whose nodes are ranges added to it.</summary>
    public abstract class RangeOutliningSourceBase : IOutliningSource
    {
        private readonly List<IOutliningNode> _nodes = new List<IOutliningNode>();

        protected RangeOutliningSourceBase(ITextSnapshot snapshot)
        {
            Snapshot = snapshot;
        }

        public ITextSnapshot Snapshot { get; private set; }
        public IEnumerable<IOutliningNode> Nodes { get { return _nodes; } }

        /// <summary>Moves the nodes onto a later snapshot of the same document.</summary>
        public void TranslateTo(ITextSnapshot snapshot)
        {
            if (snapshot == null) throw new ArgumentNullException("snapshot");
            for (int i = 0; i < _nodes.Count; i++)
                _nodes[i] = new Node(_nodes[i].Definition, _nodes[i].SnapshotRange.TranslateTo(snapshot, TextRangeTrackingModes.Default));
            Snapshot = snapshot;
        }

        protected void AddNode(IOutliningNodeDefinition definition, TextRange textRange)
        {
            _nodes.Add(new Node(definition, new TextSnapshotRange(Snapshot, textRange)));
        }

        protected void AddNode(TextRange textRange, IOutliningNodeDefinition definition)
        {
            AddNode(definition, textRange);
        }

        private sealed class Node : IOutliningNode
        {
            public Node(IOutliningNodeDefinition definition, TextSnapshotRange range)
            {
                Definition = definition;
                SnapshotRange = range;
            }

            public IOutliningNodeDefinition Definition { get; private set; }
            public TextSnapshotRange SnapshotRange { get; private set; }
        }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor
{
    /// <summary>The editor's routed commands that keymaps bind to keys.</summary>
    public static class EditorCommands
    {
        public static readonly System.Windows.Input.RoutedUICommand CommentLines = Create("CommentLines");
        public static readonly System.Windows.Input.RoutedUICommand UncommentLines = Create("UncommentLines");
        public static readonly System.Windows.Input.RoutedUICommand RequestIntelliPromptQuickInfoSession = Create("RequestIntelliPromptQuickInfoSession");
        public static readonly System.Windows.Input.RoutedUICommand RequestIntelliPromptParameterInfoSession = Create("RequestIntelliPromptParameterInfoSession");
        public static readonly System.Windows.Input.RoutedUICommand RequestIntelliPromptSurroundWithSession = Create("RequestIntelliPromptSurroundWithSession");
        public static readonly System.Windows.Input.RoutedUICommand RequestIntelliPromptInsertSnippetSession = Create("RequestIntelliPromptInsertSnippetSession");

        private static System.Windows.Input.RoutedUICommand Create(string name)
        {
            return new System.Windows.Input.RoutedUICommand(name, name, typeof(EditorCommands));
        }
    }
}
