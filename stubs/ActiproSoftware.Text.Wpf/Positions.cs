// Stand-in for Actipro's ActiproSoftware.Text position types: TextPosition (line/character), TextRange (offsets),
// TextPositionRange and TextSnapshotRange (a range of one snapshot).
using System;
using System.Globalization;

namespace ActiproSoftware.Text
{
    public struct TextPosition : IEquatable<TextPosition>, IComparable<TextPosition>
    {
        public TextPosition(int line, int character)
            : this()
        {
            Line = line;
            Character = character;
        }

        public int Line { get; private set; }
        public int Character { get; private set; }

        public static TextPosition Zero { get { return new TextPosition(0, 0); } }

        public bool Equals(TextPosition other) { return Line == other.Line && Character == other.Character; }
        public override bool Equals(object obj) { return obj is TextPosition && Equals((TextPosition)obj); }
        public override int GetHashCode() { return (Line << 16) ^ Character; }
        public int CompareTo(TextPosition other) { return Line != other.Line ? Line.CompareTo(other.Line) : Character.CompareTo(other.Character); }
        public static bool operator ==(TextPosition a, TextPosition b) { return a.Equals(b); }
        public static bool operator !=(TextPosition a, TextPosition b) { return !a.Equals(b); }
        public static bool operator <(TextPosition a, TextPosition b) { return a.CompareTo(b) < 0; }
        public static bool operator >(TextPosition a, TextPosition b) { return a.CompareTo(b) > 0; }
        public static bool operator <=(TextPosition a, TextPosition b) { return a.CompareTo(b) <= 0; }
        public static bool operator >=(TextPosition a, TextPosition b) { return a.CompareTo(b) >= 0; }
        public override string ToString() { return string.Format(CultureInfo.InvariantCulture, "({0},{1})", Line, Character); }
    }

    public struct TextRange : IEquatable<TextRange>
    {
        public TextRange(int offset)
            : this(offset, offset)
        {
        }

        public TextRange(int startOffset, int endOffset)
            : this()
        {
            StartOffset = startOffset;
            EndOffset = endOffset;
        }

        public int StartOffset { get; private set; }
        public int EndOffset { get; private set; }
        public int FirstOffset { get { return Math.Min(StartOffset, EndOffset); } }
        public int LastOffset { get { return Math.Max(StartOffset, EndOffset); } }
        public int Length { get { return LastOffset - FirstOffset; } }
        public bool IsZeroLength { get { return StartOffset == EndOffset; } }

        public static TextRange Deleted { get { return new TextRange(-1, -1); } }
        public bool IsDeleted { get { return StartOffset < 0 || EndOffset < 0; } }

        public bool Contains(int offset) { return offset >= FirstOffset && offset < LastOffset; }

        /// <summary>The overlap of two ranges, or a zero-length range at the second's start where they do not meet.</summary>
        public static TextRange Intersect(TextRange first, TextRange second)
        {
            int start = Math.Max(first.FirstOffset, second.FirstOffset);
            int end = Math.Min(first.LastOffset, second.LastOffset);
            return end < start ? new TextRange(second.FirstOffset) : new TextRange(start, end);
        }

        public bool Contains(TextRange other) { return other.FirstOffset >= FirstOffset && other.LastOffset <= LastOffset; }
        public bool IntersectsWith(TextRange other) { return FirstOffset <= other.LastOffset && other.FirstOffset <= LastOffset; }
        public bool OverlapsWith(TextRange other) { return FirstOffset < other.LastOffset && other.FirstOffset < LastOffset; }

        public bool Equals(TextRange other) { return StartOffset == other.StartOffset && EndOffset == other.EndOffset; }
        public override bool Equals(object obj) { return obj is TextRange && Equals((TextRange)obj); }
        public override int GetHashCode() { return (StartOffset << 16) ^ EndOffset; }
        public static bool operator ==(TextRange a, TextRange b) { return a.Equals(b); }
        public static bool operator !=(TextRange a, TextRange b) { return !a.Equals(b); }
        public override string ToString() { return string.Format(CultureInfo.InvariantCulture, "{0}-{1}", StartOffset, EndOffset); }
    }

    public struct TextPositionRange : IEquatable<TextPositionRange>
    {
        public TextPositionRange(TextPosition position)
            : this(position, position)
        {
        }

        public TextPositionRange(TextPosition startPosition, TextPosition endPosition)
            : this()
        {
            StartPosition = startPosition;
            EndPosition = endPosition;
        }

        public TextPositionRange(int startLine, int startCharacter, int endLine, int endCharacter)
            : this(new TextPosition(startLine, startCharacter), new TextPosition(endLine, endCharacter))
        {
        }

        public TextPosition StartPosition { get; private set; }
        public TextPosition EndPosition { get; private set; }
        public TextPosition FirstPosition { get { return StartPosition <= EndPosition ? StartPosition : EndPosition; } }
        public TextPosition LastPosition { get { return StartPosition <= EndPosition ? EndPosition : StartPosition; } }
        public bool IsZeroLength { get { return StartPosition == EndPosition; } }
        public bool IsMultiLine { get { return StartPosition.Line != EndPosition.Line; } }

        public bool Contains(TextPosition position) { return position >= FirstPosition && position < LastPosition; }

        public bool Equals(TextPositionRange other) { return StartPosition == other.StartPosition && EndPosition == other.EndPosition; }
        public override bool Equals(object obj) { return obj is TextPositionRange && Equals((TextPositionRange)obj); }
        public override int GetHashCode() { return StartPosition.GetHashCode() ^ (EndPosition.GetHashCode() << 3); }
        public static bool operator ==(TextPositionRange a, TextPositionRange b) { return a.Equals(b); }
        public static bool operator !=(TextPositionRange a, TextPositionRange b) { return !a.Equals(b); }
        public override string ToString() { return StartPosition + "-" + EndPosition; }
    }

    /// <summary>A range of offsets in one snapshot.</summary>
    public struct TextSnapshotRange : IEquatable<TextSnapshotRange>
    {
        public TextSnapshotRange(ITextSnapshot snapshot, int offset)
            : this(snapshot, new TextRange(offset))
        {
        }

        public TextSnapshotRange(ITextSnapshot snapshot, int startOffset, int endOffset)
            : this(snapshot, new TextRange(startOffset, endOffset))
        {
        }

        public TextSnapshotRange(ITextSnapshot snapshot, TextRange textRange)
            : this()
        {
            if (snapshot == null) throw new ArgumentNullException("snapshot");
            Snapshot = snapshot;
            TextRange = textRange;
        }

        public TextSnapshotRange(ITextSnapshot snapshot, TextPositionRange positionRange)
            : this(snapshot, new TextRange(snapshot.PositionToOffset(positionRange.StartPosition), snapshot.PositionToOffset(positionRange.EndPosition)))
        {
        }

        public ITextSnapshot Snapshot { get; private set; }
        public TextRange TextRange { get; private set; }
        public int StartOffset { get { return TextRange.StartOffset; } }
        public int EndOffset { get { return TextRange.EndOffset; } }
        public int Length { get { return TextRange.Length; } }
        public bool IsZeroLength { get { return TextRange.IsZeroLength; } }
        public bool IsDeleted { get { return Snapshot == null; } }
        public TextPosition StartPosition { get { return Snapshot.OffsetToPosition(StartOffset); } }
        public TextPosition EndPosition { get { return Snapshot.OffsetToPosition(EndOffset); } }
        public TextPositionRange PositionRange { get { return new TextPositionRange(StartPosition, EndPosition); } }
        public string Text { get { return Snapshot == null ? string.Empty : Snapshot.GetSubstring(TextRange); } }

        public static TextSnapshotRange Deleted { get { return default(TextSnapshotRange); } }

        public string GetText()
        {
            return Text;
        }

        /// <summary>The text with its line ends written as the given terminator.</summary>
        public string GetText(LineTerminator lineTerminator)
        {
            var text = Text.Replace("\r\n", "\n").Replace('\r', '\n');
            switch (lineTerminator)
            {
                case LineTerminator.CarriageReturnNewline: return text.Replace("\n", "\r\n");
                case LineTerminator.CarriageReturn: return text.Replace('\n', '\r');
                default: return text;
            }
        }

        public bool IntersectsWith(TextSnapshotRange other)
        {
            return TextRange.IntersectsWith(other.TextRange);
        }

        public bool IntersectsWith(TextRange other)
        {
            return TextRange.IntersectsWith(other);
        }

        public bool IntersectsWith(int offset)
        {
            return offset >= TextRange.FirstOffset && offset <= TextRange.LastOffset;
        }

        public bool Contains(int offset)
        {
            return TextRange.Contains(offset);
        }

        public bool Contains(TextSnapshotRange other)
        {
            return other.TextRange.FirstOffset >= TextRange.FirstOffset && other.TextRange.LastOffset <= TextRange.LastOffset;
        }

        public static implicit operator TextRange(TextSnapshotRange snapshotRange)
        {
            return snapshotRange.TextRange;
        }

        /// <summary>This range moved to another snapshot of the same document (offsets kept within its length).</summary>
        public TextSnapshotRange TranslateTo(ITextSnapshot snapshot, TextRangeTrackingModes trackingModes)
        {
            if (snapshot == null) throw new ArgumentNullException("snapshot");
            int start = Math.Min(StartOffset, snapshot.Length), end = Math.Min(EndOffset, snapshot.Length);
            if ((trackingModes & TextRangeTrackingModes.RightEdgeGreedy) != 0 && EndOffset == (Snapshot == null ? 0 : Snapshot.Length)) end = snapshot.Length;
            return new TextSnapshotRange(snapshot, start, end);
        }

        public bool Equals(TextSnapshotRange other) { return ReferenceEquals(Snapshot, other.Snapshot) && TextRange == other.TextRange; }
        public override bool Equals(object obj) { return obj is TextSnapshotRange && Equals((TextSnapshotRange)obj); }
        public override int GetHashCode() { return TextRange.GetHashCode(); }
        public static bool operator ==(TextSnapshotRange a, TextSnapshotRange b) { return a.Equals(b); }
        public static bool operator !=(TextSnapshotRange a, TextSnapshotRange b) { return !a.Equals(b); }
        public override string ToString() { return TextRange.ToString(); }
    }

    public enum LineTerminator
    {
        CarriageReturnNewline,
        Newline,
        CarriageReturn
    }

    /// <summary>How a range follows the text when the text around it changes.</summary>
    [Flags]
    public enum TextRangeTrackingModes
    {
        Default = 0,
        LeftEdgeGreedy = 1,
        RightEdgeGreedy = 2,
        ExpandFirstEdge = LeftEdgeGreedy,
        ExpandLastEdge = RightEdgeGreedy,
        ExpandBothEdges = LeftEdgeGreedy | RightEdgeGreedy,
        DeleteWhenZeroLength = 4,
        TrackExactRange = Default,
        ExclusiveStartExclusiveEnd = Default,
        ExclusiveBeginningPointTracking = Default,
        ExclusiveEndingPointTracking = Default
    }
}
