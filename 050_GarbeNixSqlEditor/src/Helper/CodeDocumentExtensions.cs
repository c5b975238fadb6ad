/*
 * Extension helpers over the editor's document and snapshot types that read clamped text, hold a
 * per-document TokenTrackers container, and export a highlighted range as HTML. All tracker
 * accessors go through GetTokenTrackers. It creates one TokenTrackers on first use and stores it
 * in the document's Properties under "OutliningNodeTrackers", so later calls for the same document
 * share that instance and its state. The snapshot substring and HTML helpers share GetSafeRange,
 * which clamps the requested range to the snapshot before any text is read.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Exporters;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using GarbeNix.SqlEditor.EditorServices.Outlining;

namespace GarbeNix.SqlEditor.Helper
{
    internal static class CodeDocumentExtensions
    {
        /// <summary>
        /// Clamps the range to 0..length of the document's current snapshot before reading. A range
        /// with no positive length after clamping yields an empty string instead of a read.
        /// Example: range 5..50 on a 20-character snapshot reads 5..20.
        /// </summary>
        public static string GetSafeSubstring(this ICodeDocument document, TextRange range)
        {
            var startOffset = range.StartOffset;
            var endOffset = range.EndOffset;

            if (startOffset < 0)
                startOffset = 0;
            if (endOffset > document.CurrentSnapshot.Length)
                endOffset = document.CurrentSnapshot.Length;

            return endOffset <= startOffset
                ? string.Empty
                : document.CurrentSnapshot.GetSubstring(new TextRange(startOffset, endOffset));
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Performance critical.")]
        public static TokenTracker GetBatchNodeTracker(this ICodeDocument document)
        {
            return document.GetTokenTrackers(x => x.BatchNodeTracker);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Performance critical.")]
        public static TokenTracker GetTemporaryObjectNodeTracker(this ICodeDocument document)
        {
            return document.GetTokenTrackers(x => x.TemporaryObjectNodeTracker);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Performance critical.")]
        public static TokenTracker GetTemporaryObjectNodeTracker(this ITextDocument document)
        {
            // The 'as' cast turns a text document that is not an ICodeDocument into null, so the
            // result is then null.
            return (document as ICodeDocument).GetTemporaryObjectNodeTracker();
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Performance critical.")]
        public static TokenTracker GetCursorKeywordNodeTracker(this ICodeDocument document)
        {
            return document.GetTokenTrackers(x => x.CursorKeywordNodeTracker);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Performance critical.")]
        public static bool HasRollbackStatements(this ICodeDocument document)
        {
            // A null document yields default(bool), which is false.
            return document.GetTokenTrackers(x => x.RollbackNodeTracker.HasEntries);
        }

        public static TokenTrackers GetTokenTrackers(this ITextDocument document)
        {
            // The 'as' cast gives null for a document that is not a code document, and the
            // overload below then returns null.
            return (document as ICodeDocument).GetTokenTrackers();
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Performance critical.")]
        public static TokenTrackers GetTokenTrackers(this ICodeDocument document)
        {
            if (document == null)
                return null;

            object trackers;
            // An existing container is reused only if the stored value really is a TokenTrackers.
            // Any other value under that key is overwritten by the new container below.
            if (document.Properties.TryGetValue("OutliningNodeTrackers", out trackers))
            {
                var container = trackers as TokenTrackers;
                if (container != null)
                    return container;
            }

            var newTokenTrackers = new TokenTrackers();
            document.Properties["OutliningNodeTrackers"] = newTokenTrackers;

            return newTokenTrackers;
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Performance critical.")]
        private static T GetTokenTrackers<T>(this ICodeDocument document, Func<TokenTrackers, T> selector)
        {
            var trackers = document.GetTokenTrackers();
            if (trackers == null)
                return default(T);

            return selector(trackers);
        }

        public static string GetSafeSubstring(this ITextSnapshot snapshot, TextRange range)
        {
            var safeRange = GetSafeRange(snapshot, range);

            // A clamped range with no positive length returns an empty string instead of being
            // read.
            return safeRange.Length <= 0 ? string.Empty : snapshot.GetSubstring(safeRange);
        }

        public static string GetSafeSubstring(this ITextSnapshot snapshot, TextRange range, int maxLength)
        {
            var safeRange = GetSafeRange(snapshot, range);

            // Truncates to maxLength characters counted from the clamped start, with no ellipsis;
            // e.g. range 0..500 with maxLength 100 reads 0..100.
            if (safeRange.Length > maxLength)
                return snapshot.GetSubstring(new TextRange(safeRange.StartOffset, safeRange.StartOffset + maxLength));

            return safeRange.Length <= 0 ? string.Empty : snapshot.GetSubstring(safeRange);
        }

        /// <summary>
        /// Only raises a negative start to 0 and lowers an end past the snapshot to its length; the
        /// order of the two offsets is not checked here.
        /// </summary>
        private static TextRange GetSafeRange(ITextSnapshot snapshot, TextRange range)
        {
            var startOffset = range.StartOffset;
            var endOffset = range.EndOffset;

            if (startOffset < 0)
                startOffset = 0;
            if (endOffset > snapshot.Length)
                endOffset = snapshot.Length;

            return new TextRange(startOffset, endOffset);
        }

        public static string GetHtmlContent(this IEditorView view, TextRange requestedRange, int maxLength)
        {
            // Uses the editor's own highlighting style registry, so the exported HTML matches the
            // colors shown in the view.
            return view.CurrentSnapshot.GetHtmlContent(view.SyntaxEditor.HighlightingStyleRegistry, requestedRange, maxLength);
        }

        public static string GetHtmlContent(this ITextSnapshot snapshot,
            ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.IHighlightingStyleRegistry styles,
            TextRange requestedRange, int maxLength)
        {
            var safeRange = GetSafeRange(snapshot, requestedRange);

            var factory = new TextExporterFactory(styles);

            // Over-long ranges export only the first maxLength characters and append "..."; e.g. a
            // 250-character range with maxLength 200 exports 200 characters plus the ellipsis.
            if (safeRange.Length > maxLength)
            {
                return
                    factory.CreateHtmlInlineFragment().Export(snapshot,
                        (ICollection<TextRange>)new[] { new TextRange(safeRange.StartOffset, safeRange.StartOffset + maxLength) }) + "...";
            }

            return factory.CreateHtmlInlineFragment().Export(snapshot, (ICollection<TextRange>)new[] { safeRange });
        }
    }
}
