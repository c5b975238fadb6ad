// Stand-in for Actipro's indicator tags and taggers (ActiproSoftware.Text.Tagging.Implementation:
// IndicatorClassificationTagBase, IndicatorClassificationTaggerBase): marks over ranges that follow later snapshots,
// each able to draw a glyph in the indicator margin.
using System.Collections.Generic;
using System.Windows;
using ActiproSoftware.Text.Tagging;
using ActiproSoftware.Text.Utility;
using ActiproSoftware.Windows.Controls.SyntaxEditor;

namespace ActiproSoftware.Text.Tagging.Implementation
{
    /// <summary>An indicator (such as an error or refactoring mark) shown over a range.</summary>
    public abstract class IndicatorClassificationTagBase : IIndicatorTag
    {
        public abstract IClassificationType ClassificationType { get; }

        /// <summary>What a tooltip over the indicator shows; none by default.</summary>
        public ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.IContentProvider ContentProvider { get; set; }

        /// <summary>The glyph drawn for the indicator in the margin; none by default.</summary>
        public virtual FrameworkElement CreateGlyph(IEditorViewLine viewLine, TagSnapshotRange<IIndicatorTag> tagRange, Rect bounds)
        {
            return null;
        }
    }

    /// <summary>Holds the indicator tags of a document, each over a range that follows later snapshots.</summary>
    public abstract class IndicatorClassificationTaggerBase<T> : TaggerBase, ITagger<T>, IOrderable where T : IndicatorClassificationTagBase
    {
        private readonly List<TagVersionRange<T>> _tags = new List<TagVersionRange<T>>();
        private readonly List<Ordering> _orderings;

        protected IndicatorClassificationTaggerBase(string key, IEnumerable<Ordering> orderings, ICodeDocument document, bool isForLanguage)
            : base(document)
        {
            Key = key;
            _orderings = orderings == null ? new List<Ordering>() : new List<Ordering>(orderings);
        }

        public string Key { get; private set; }
        public IEnumerable<Ordering> Orderings { get { return _orderings; } }

        public void Add(TagVersionRange<T> tagRange)
        {
            _tags.Add(tagRange);
        }

        public void Clear()
        {
            _tags.Clear();
        }

        /// <summary>The tags with their ranges in the given snapshot.</summary>
        public IEnumerable<TagSnapshotRange<T>> GetTags(ITextSnapshot snapshot)
        {
            foreach (var tag in _tags) yield return new TagSnapshotRange<T>(tag.Translate(snapshot), tag.Tag);
        }
    }
}
