// Stand-in for Actipro's text changes, tag ranges, indicators and line commenting (ActiproSoftware.Text,
// .Tagging(.Implementation), .Analysis(.Implementation)), written from what the SQL editor calls.
using System;
using System.Collections.Generic;
using ActiproSoftware.Text.Utility;

namespace ActiproSoftware.Text
{
    public interface ITextChangeOperation
    {
        int StartOffset { get; }
        string InsertedText { get; }
    }

    public interface ITextChangeRangedOperation : ITextChangeOperation
    {
        bool HasDeletion { get; }
        bool HasInsertion { get; }
        int DeletionLength { get; }
        int DeletionEndOffset { get; }
        int InsertionEndOffset { get; }
    }

    /// <summary>Edits to one snapshot, applied to its document together by Apply.</summary>
    public interface ITextChange
    {
        ITextSnapshot Snapshot { get; }
        ITextChangeType Type { get; }
        IList<ITextChangeOperation> Operations { get; }
        object CustomData { get; set; }
        bool InsertText(int offset, string text);
        bool DeleteText(int offset, int length);
        bool DeleteText(TextRange textRange);
        bool ReplaceText(TextRange textRange, string text);
        bool ReplaceText(int offset, int length, string text);
        bool Apply();
    }
}

namespace ActiproSoftware.Text.Tagging
{
    /// <summary>A tag over a range of a snapshot.</summary>
    public class TagSnapshotRange<T> where T : ITag
    {
        public TagSnapshotRange(TextSnapshotRange snapshotRange, T tag)
        {
            SnapshotRange = snapshotRange;
            Tag = tag;
        }

        public TextSnapshotRange SnapshotRange { get; private set; }
        public T Tag { get; private set; }
    }

    public interface IIndicatorTag : IClassificationTag { }
}

namespace ActiproSoftware.Text.Tagging.Implementation
{
    using ActiproSoftware.Text.Tagging;

    /// <summary>A tag over a range that follows the document's later snapshots.</summary>
    public class TagVersionRange<T> where T : ITag
    {
        public TagVersionRange(TextSnapshotRange snapshotRange, TextRangeTrackingModes trackingModes, T tag)
        {
            SnapshotRange = snapshotRange;
            TrackingModes = trackingModes;
            Tag = tag;
        }

        public T Tag { get; private set; }

        public TextSnapshotRange SnapshotRange { get; private set; }
        public TextRangeTrackingModes TrackingModes { get; private set; }

        public TextSnapshotRange Translate(ITextSnapshot snapshot)
        {
            return SnapshotRange.TranslateTo(snapshot, TrackingModes);
        }
    }

}

namespace ActiproSoftware.Text.Analysis
{
    public interface ILineCommenter
    {
    }

    public interface IWordBreakFinder
    {
    }
}

namespace ActiproSoftware.Text.Analysis.Implementation
{
    /// <summary>Finds word breaks; WordContainsAdditionalCharacters lists characters that count as word characters.</summary>
    public class DefaultWordBreakFinder : ActiproSoftware.Text.Analysis.IWordBreakFinder
    {
        private readonly List<char> _additional = new List<char>();

        public IList<char> WordContainsAdditionalCharacters { get { return _additional; } }

        public bool IsWordCharacter(char c)
        {
            return char.IsLetterOrDigit(c) || _additional.Contains(c);
        }
    }

    /// <summary>Comments lines by putting StartDelimiter at their start.</summary>
    public class LineBasedLineCommenter : ActiproSoftware.Text.Analysis.ILineCommenter
    {
        public string StartDelimiter { get; set; }
        public bool CanCommentEmptyLines { get; set; }
    }
}

namespace ActiproSoftware.Text.Tagging.Implementation
{
    /// <summary>The indicator taggers of a document, made from its language's tagger providers.</summary>
    public class IndicatorManager
    {
        private readonly ICodeDocument _document;
        private readonly Dictionary<Type, object> _taggers = new Dictionary<Type, object>();

        public IndicatorManager(ICodeDocument document)
        {
            _document = document;
        }

        /// <summary>The document's tagger of type TTagger, made through the language's CodeDocumentTaggerProvider.</summary>
        public TTagger GetTagger<TTagger>() where TTagger : class, ITagger
        {
            object tagger;
            if (_taggers.TryGetValue(typeof(TTagger), out tagger)) return (TTagger)tagger;
            var provider = _document.Language == null ? null : _document.Language.GetService<CodeDocumentTaggerProvider<TTagger>>();
            var made = provider == null ? null : provider.GetTagger(_document) as TTagger;
            if (made != null) _taggers[typeof(TTagger)] = made;
            return made;
        }

        /// <summary>Removes every indicator (TTag) of the tagger.</summary>
        public void Clear<TTagger, TTag>() where TTagger : class, ITagger<TTag> where TTag : IIndicatorTag
        {
            var tagger = GetTagger<TTagger>();
            var clear = tagger == null ? null : tagger.GetType().GetMethod("Clear", Type.EmptyTypes);
            if (clear != null) clear.Invoke(tagger, null);
        }
    }
}
