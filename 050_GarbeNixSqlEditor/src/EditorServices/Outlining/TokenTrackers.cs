/*
 * Sends lexer tokens to four trackers chosen by token id: rollback keywords, GO batch keywords,
 * cursor keywords, and identifiers that start with "#" or "[#". Each accepted token is stored as a
 * SnapshotToken bound to the snapshot it was lexed from. Callers then use BringUpToDate to move
 * every tracker to a newer snapshot, or Clear to empty them all. Both act on the four trackers in
 * the same fixed order.
 */
using System;
using ActiproSoftware.Text.Lexing;
using GarbeNix.SqlEditor.Helper;
using ActiproSoftware.Text;


namespace GarbeNix.SqlEditor.EditorServices.Outlining
{
    internal class TokenTrackers
    {


        /// <summary>
        /// Three independent ReservedWordTokenTracker instances are created, so batch, rollback and
        /// cursor tokens never remove each other's entries in AddNode.
        /// </summary>
        public TokenTrackers()
        {
            BatchNodeTracker = new ReservedWordTokenTracker();
            RollbackNodeTracker = new ReservedWordTokenTracker();
            TemporaryObjectNodeTracker = new TemporaryTableTokenTracker();
            CursorKeywordNodeTracker = new ReservedWordTokenTracker();
        }


        public ReservedWordTokenTracker BatchNodeTracker { get; private set; }

        public ReservedWordTokenTracker RollbackNodeTracker { get; private set; }

        public TemporaryTableTokenTracker TemporaryObjectNodeTracker { get; private set; }

        public ReservedWordTokenTracker CursorKeywordNodeTracker { get; private set; }



        /// <summary>
        /// Null tokens and tokens with any other id are ignored.
        /// </summary>
        public void TrackToken(ITextSnapshot snapshot, IToken token)
        {

            if (token == null) return;
            int tid = token.Id;

            switch (tid)
            {
                case (int)PlSql.RollbackKeyword:
                    RollbackNodeTracker.AddNode(new SnapshotToken(token.Id, new TextSnapshotRange(snapshot, token.TextRange)));
                    break;
                case (int)PlSql.GoBatchKeyword:
                    BatchNodeTracker.AddNode(new SnapshotToken(token.Id, new TextSnapshotRange(snapshot, token.TextRange)));
                    break;
                case (int)PlSql.CursorKeyword:
                    CursorKeywordNodeTracker.AddNode(new SnapshotToken(token.Id, new TextSnapshotRange(snapshot, token.TextRange)));
                    break;
                case (int)PlSql.IdentifierOrKeyword:
                    // The text is read through GetSafeSubstring. The prefix test is the same one
                    // TemporaryTableTokenTracker applies, so a token added here passes that
                    // tracker's validity check until its text changes.
                    var text = CodeDocumentExtensions.GetSafeSubstring(snapshot, token.TextRange);
                    if (text.StartsWith("#", StringComparison.Ordinal) || text.StartsWith("[#", StringComparison.Ordinal))
                    {
                        TemporaryObjectNodeTracker.AddNode(new SnapshotToken(token.Id, new TextSnapshotRange(snapshot, token.TextRange)));
                    }
                    break;
            }
        }


        /// <summary>
        /// Moves all four trackers to the same snapshot, so their ranges stay in step with one
        /// another.
        /// </summary>
        internal void BringUpToDate(ITextSnapshot snapshot)
        {
            BatchNodeTracker.BringUpToDate(snapshot);
            RollbackNodeTracker.BringUpToDate(snapshot);
            TemporaryObjectNodeTracker.BringUpToDate(snapshot);
            CursorKeywordNodeTracker.BringUpToDate(snapshot);
        }

        internal void Clear()
        {
            BatchNodeTracker.Clear();
            RollbackNodeTracker.Clear();
            TemporaryObjectNodeTracker.Clear();
            CursorKeywordNodeTracker.Clear();
        }
    }
}
