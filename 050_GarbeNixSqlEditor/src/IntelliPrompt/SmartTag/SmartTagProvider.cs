/*
 * Shows IntelliPrompt smart tags for the SQL token under the caret, and offers a rename after the
 * user edits a tracked name. Each selection change enters NotifySelectionChanged, which first
 * checks whether the caret move came from typing. If so, the shared _watchToken is translated to
 * the current snapshot and, while still valid, a context menu offering to rename from the old text
 * to the new text is opened. Otherwise _handleSmartTagging dispatches on the caret token's word
 * type to the variable or identifier handlers, which either return a session to open or only
 * record a new _watchToken for later typing. Reset clears that state and reruns the same tagging
 * at the caret.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows;
using System.Linq;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Utility;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Extensions;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common.Sql;
using GarbeNix.SqlEditor.EditorServices;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;
using GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders;
using GarbeNix.SqlEditor.IntelliPrompt.ParameterInfo;
using GarbeNix.SqlEditor.Options;
using GarbeNix.SqlEditor.Refactoring;
using GarbeNix.SqlEditor.Refactoring.ChangeHandling;
using GarbeNix.SqlEditor.Tokenization;
using GarbeNix.SqlEditor.Tokenization.Entities;
using GarbeNix.SqlEditor.Tokenization.Stores;

namespace GarbeNix.SqlEditor.IntelliPrompt.SmartTag
{
    /// <summary>
    /// Holds at most one watch token, and every handler that records a rename candidate overwrites
    /// the previous one, so only the most recent candidate can be offered.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Is complex")]
    internal class SmartTagProvider : IEditorViewSelectionChangeEventSink, IOrderable, IKeyedObject
    {
        /// <summary>
        /// Rename candidate from the last smart-tag pass: its range in the snapshot where it was
        /// recorded, plus its view, word type, noun and refactoring type. It is set by the
        /// variable, alias, CTE, sub-query and temporary-table paths. It is cleared when the caret
        /// leaves it, when the document differs, when Reset runs, or after the rename action runs.
        /// </summary>
        private SmartTagWatchToken _watchToken;

        /// <summary>
        /// Handles selection changes for tooltip purposes.
        /// </summary>
        /// <param name="view">View associated with the selection change.</param>
        /// <param name="e">Event args for the selection change..</param>
        /// <remarks>
        /// This event is not always raised in the main thread.  It is first raised
        /// on the EditorView, and it may get re-raised on the main thread.  It will
        /// be raised on the main thread when a code action is performed such as
        /// auto-completion.
        ///
        /// Also note it is called repeatedly when a selection is changed. This can
        /// happen multiple times on activation of editor.
        /// </remarks>
        public void NotifySelectionChanged(IEditorView view, EditorViewSelectionEventArgs e)
        {
            ISqlEditor editor = DocumentProperties.GetEditor(view);
            if (editor == null)
                return;

            if (editor.Broker.PrimaryContainer == null)
                return; // while initializing sql editor, there are times when this gets initialized before broker

            // Typing is handled before anything else. This returns true when there is no
            // candidate, the candidate is invalid, or a rename menu was shown, so no tooltip opens
            // for those keystrokes. It returns false only when the watched text became empty or no
            // caret token was found.
            if(HandleTypingSelectionChange(view, editor))
                return;

            // When the caret is still inside the tracked range without typing, the candidate is
            // kept and no new tooltip is computed, so moving within a renamable name does not
            // replace it.
            if(InvalidateWatchToken(editor))
                return;


            SqlSmartTagSession tooltipSession = editor.IntelliPromptSession<SqlSmartTagSession>();
            if(tooltipSession != null && tooltipSession.IsOpen)
            {
                // An open tooltip survives while the caret stays inside its range; leaving that
                // range closes it so a new one can be computed below.
                if (!tooltipSession.SnapshotRange.Contains(editor.CaretOffset))
                    tooltipSession.Close(true);
                else return; // A session is already open.
            }

            // opening other sessions will also close active tooltips
            if (editor.IntelliPromptSessionIsOpen<ICompletionSession>())
                return;

            RecursiveTokenStore rts = editor.TokenStoreProvider.GetTokenStore(editor.CaretOffset);
            var caretToken = rts?.CaretToken;
            // ContainsOrEndsWith also accepts a caret right after the token, e.g. a token at
            // 10..14 with the caret at 14, so a tag still appears after finishing a word; unknown
            // tokens get no tag.
            if (caretToken == null || caretToken.WordType == TokenWordType.Unknown || !caretToken.Range.ContainsOrEndsWith(editor.CaretOffset))
                return;

            // Can return null while still having recorded a new _watchToken, which makes the name
            // a rename candidate without showing anything.
            tooltipSession = _handleSmartTagging(rts, editor);

            if (tooltipSession != null)
                tooltipSession.Open(view, tooltipSession.RequestedRange);
        }

        /// <summary>
        /// Returns true only when a watch token exists, belongs to the current document, and after
        /// translation still contains or ends at the caret. In every other case it drops the token
        /// and returns false so normal tagging continues.
        /// </summary>
        private bool InvalidateWatchToken(ISqlEditor editor)
        {
            if (_watchToken == null)
                return false;

            // check if it's in same document
            if (_watchToken.Range.Snapshot.Document != editor.CurrentSnapshot.Document)
            {
                _watchToken = null;
                return false;
            }
             
            // watch token range is translatable to current editor snapshot
            var wtRange = _watchToken.Range.TranslateTo(editor.CurrentSnapshot, TextRangeTrackingModes.ExpandLastEdge);
            if (!wtRange.TextRange.ContainsOrEndsWith(editor.CaretOffset))
            {
                _watchToken = null;
                return false;
            }

            // the range will still be good at this point.
            return true;
        }

        /// <summary>
        /// Returns true to stop further selection handling. It acts only on typing changes as
        /// decided by IsTypingSelectionChange; for any other caret move it returns false at once.
        /// </summary>
        private bool HandleTypingSelectionChange(IEditorView view, ISqlEditor editor)
        {
            if (IsTypingSelectionChange(view))
            {
                // Without a candidate in this document there is nothing to offer, yet true is
                // still returned, so this keystroke opens no tooltip.
                if(_watchToken == null 
                    || _watchToken.Range.Snapshot.Document != editor.CurrentSnapshot.Document)
                {
                    _watchToken = null;
                    return true;
                }


                TextSnapshotRange wtRange = _watchToken.Range.TranslateTo(
                    editor.CurrentSnapshot,
                    TextRangeTrackingModes.ExpandLastEdge);
                // Once the edit moves out of the candidate it is dropped for good, so later typing
                // cannot revive it.
                if (!ValidateWatchToken(editor, wtRange.TextRange, _watchToken))
                {
                    _watchToken = null;
                    return true;
                }

                // when range is 0 no need
                if (wtRange.Length > 0)
                {
                    RecursiveTokenStore rts = editor.TokenStoreProvider.GetTokenStore(editor.CaretOffset);
                    if (rts?.CaretToken != null)
                    {
                        // newText is read from the current snapshot and oldText from the snapshot
                        // where the candidate was recorded; watching @cnt and typing x gives
                        // oldText @cnt and newText @cntx.
                        string newText = wtRange.GetText(LineTerminator.CarriageReturnNewline);
                        string oldText = _watchToken.Range.GetText(LineTerminator.CarriageReturnNewline);
                        // The rename is built now but runs only if the user picks the menu action.
                        Action resolver = GetWatchTokenResolver(
                            editor,
                            wtRange,
                            oldText,
                            newText,
                            rts
                        );
                        // this is a condition that means the resolver realized something is no longer right
                        if (resolver == null)
                            return true;

                        // Fills the resource's three placeholders in order with the noun, the old
                        // text and the new text, e.g. variable, @cnt, @cntx.
                        string tipText = string.Format(
                            System.Globalization.CultureInfo.CurrentCulture,
                            Properties.Resources.SmartTagProvider_NotifySelectionChanged_Rename__0__from___1___to___2__,
                            _watchToken.ObjectNoun,
                            oldText,
                            newText);
                        // The menu spans the current range of the edited name and shows the
                        // refactoring type's image.
                        ContextMenuSmartTagSession session =
                            new ContextMenuSmartTagSession(
                                SqlImageHelper.GetImageIndex(_watchToken.RefactoringType),
                                wtRange.TextRange,
                                new ContextMenuSmartTagAction(tipText,
                                    (_, __) =>
                                    {
                                        // The resolver must run before the field is cleared: the
                                        // alias, CTE and sub-query resolver reads
                                        // _watchToken.CaretOffset when invoked, so clearing it
                                        // first would break that lookup.
                                        resolver();
                                        _watchToken = null;
                                    }));

                        // Closes any tooltip so it does not stay over the rename menu.
                        SqlSmartTagSession tooltipSession = editor.IntelliPromptSession<SqlSmartTagSession>();
                        if (tooltipSession != null && tooltipSession.IsOpen)
                            tooltipSession.Close(true);

                        session.Open(view, wtRange.TextRange);
                        return true;
                    }
                }
                else
                {
                    // A zero-length range means the name was fully deleted; the stale tooltip is
                    // closed and false lets normal tagging run at the new caret position.
                    SqlSmartTagSession tooltip = editor.IntelliPromptSession<SqlSmartTagSession>();
                    if(tooltip != null && tooltip.IsOpen)
                        tooltip.Close(true);
                }
            }
            return false;
        }

        /// <summary>
        /// Maps the watch token's refactoring type to a deferred rename action. Any type without a
        /// case yields null, which the caller treats as no longer applicable.
        /// </summary>
        private Action GetWatchTokenResolver(ISqlEditor editor, TextSnapshotRange newRange, string oldText, string newText, RecursiveTokenStore token)
        {
            Action result = null;
            switch (_watchToken.RefactoringType)
            {
                case RefactoringType.RenameTemporaryTable:
                    // Temporary tables and variables go to their renamers with the end of the
                    // edited range as the position and the old and new names.
                    result = () =>
                     TemporaryTableRenamer.RenameTemporaryTable(
                     editor,
                     newRange.EndOffset,
                     oldText,
                     newText);
                    break;
                case RefactoringType.RenameVariable:
                    result = () =>
                     VariableRenamer.RenameVariable(
                     editor,
                     newRange.EndOffset,
                     oldText,
                     newText);
                    break;
                case RefactoringType.RenameAlias:
                case RefactoringType.RenameCte:
                case RefactoringType.SubQueryOperation:
                    // For aliases, CTEs and sub-queries, a refactoring change is created
                    // immediately on the snapshot where the candidate was recorded and tagged with
                    // a marker-clear data object. The lambda later finds the token at the recorded
                    // caret offset in that change's own token store, rewrites aliases to newText,
                    // and applies the change.
                    RefactoringTextChange refactoringTextChange =
                        new RefactoringTextChange(
                            _watchToken.Range.Snapshot.CreateTextChange(
                                TextChangeTypes.AutoFormat,
                                new EditorViewTextChangeOptions {CustomData = new RefactoringMarkerClearPointTag()}),
                            editor);

                    result = () =>
                        {
                            // Reads _watchToken when the action is invoked, not when the lambda is
                            // built, and replaces the token parameter captured from the caller.
                            token = refactoringTextChange.TokenStoreProvider.GetTokenStore(_watchToken.CaretOffset);
                            if(token?.CaretToken != null)
                            {
                                AutoAliasHandler.FixAliasesCore(token.CaretToken,
                                                       newText,
                                                       false,
                                                       refactoringTextChange);
                                // The change is applied only when a caret token was found;
                                // otherwise nothing in the document changes.
                                refactoringTextChange.Apply();
                            }
                        };

                    break;
            }

            return result;
        }

        /// <summary>
        /// Forgets the candidate, closes any tooltip, and recomputes the tag for the current caret
        /// on the editor's active view; a missing token store leaves nothing open.
        /// </summary>
        public void Reset(ISqlEditor editor)
        {
            _watchToken = null;

            SqlSmartTagSession ttSession = editor.IntelliPromptSession<SqlSmartTagSession>();
            if (ttSession != null && ttSession.IsOpen)
                ttSession.Close(true);

            RecursiveTokenStore rts = editor.TokenStoreProvider.GetTokenStore(editor.CaretOffset);
            if (rts == null)
                return;

            ttSession = _handleSmartTagging(rts, editor);
            if (ttSession != null)
                ttSession.Open(editor.ActiveView, ttSession.RequestedRange);
        }

        /// <summary>
        /// Rules kept: the candidate belongs to the active view, its translated range contains or
        /// ends at the caret, and a caret token exists. If that token's word type differs from the
        /// recorded one, it must not start after the recorded start. So an edit that changes the
        /// token's kind at the same position passes, while landing on a different kind of token
        /// further right fails.
        /// </summary>
        private static bool ValidateWatchToken(ISqlEditor editor, TextRange newRange, SmartTagWatchToken watchToken)
        {
            // we don't re-tokenize in the other views, so this operation is not available
            if (watchToken.View != editor.ActiveView)
                return false;

            if (!newRange.ContainsOrEndsWith(editor.CaretOffset))
                return false;

            RecursiveTokenStore rts = editor.TokenStoreProvider.GetTokenStore(editor.CaretOffset);
            if (rts == null || rts.CaretToken == null)
                return false;

            if (rts.CaretToken.WordType != watchToken.WordType)
            {
                if (rts.CaretToken.Range.StartOffset > watchToken.Range.StartOffset)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Decides from the undo history whether the last edit was a keystroke at the caret. The
        /// change at index 0 of the undo stack must be Typing or Backspace with exactly one
        /// operation.
        /// </summary>
        private static bool IsTypingSelectionChange(ITextView view)
        {
            var undoHistory = view.SyntaxEditor.Document.UndoHistory;
            var undoStack = undoHistory.UndoStack;
            if (undoStack.Count > 0)
            {
                var tc = undoStack.GetTextChange(0);
                if (tc.Type == TextChangeTypes.Typing || tc.Type == TextChangeTypes.Backspace)
                {
                    if (tc.Operations.Count == 1)
                    {
                        // The cast expects the single operation of these change types to be a
                        // ranged operation.
                        var op = (ITextChangeRangedOperation)tc.Operations[0];
                        // Insertion case: typing a character at offset 10 gives InsertionEndOffset
                        // 11, which equals the caret at 11.
                        if (op.HasInsertion && op.InsertionEndOffset == view.SyntaxEditor.Caret.Offset)
                            return true;

                        // Deletion case: DeletionEndOffset minus DeletionLength is the start of
                        // the removed text; backspacing the character at 9..10 gives 10 - 1 = 9,
                        // where the caret then sits.
                        if (op.HasDeletion && op.DeletionEndOffset - op.DeletionLength == view.SyntaxEditor.Caret.Offset)
                            return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Gets the Id value for the string-based Key value.
        /// </summary>
        public string Key
        {
            // Identifier that other providers' ordering rules refer to.
            get { return "GarbeNix.SmartTagProvider"; }
        }

        /// <summary>
        /// Gets a list of ordering rules.
        /// </summary>
        public IEnumerable<Ordering> Orderings
        {
            get
            {
                // Places this provider after completion and before parameter info in the editor's
                // provider order.
                return new[] { new Ordering("GarbeNix.SqlCompletion", OrderPlacement.After),
                               new Ordering(SqlParameterInfoProvider.KeyString, OrderPlacement.Before),
                        };
            }
        }

        /// <summary>
        /// The passed store is replaced by its caret token before anything else, so callers pass
        /// the enclosing store; null at either step yields no session.
        /// </summary>
        SqlSmartTagSession _handleSmartTagging(RecursiveTokenStore rts, ISqlEditor editor)
        {
            if (rts != null)
                rts = rts.CaretToken;

            if (rts == null)
                return null;

            // look at the previous and next sibling as well as our own word type
            RecursiveTokenStore parent = rts.ParentStore;



            // Sibling texts default to empty, so the "*" and "TABLE" checks downstream simply fail
            // when the token is first or last in its parent or has no parent.
            string siblingText = string.Empty;
            string previousSiblingText = string.Empty;
            if (parent != null)
            {
                // E.g. in t.* the token t. has the next sibling *, which the identifier handler
                // uses to skip tagging.
                int curIndex = parent.IndexOf(rts);
                if (curIndex < (parent.Count - 1))
                {
                    RecursiveTokenStore sibling = parent[curIndex + 1];
                    if (sibling != null)
                        siblingText = sibling.Text ?? string.Empty;
                }

                if (curIndex > 0)
                {
                    RecursiveTokenStore previousSibling = parent[curIndex - 1];
                    if (previousSibling != null)
                        previousSiblingText = previousSibling.Text ?? string.Empty;
                }
            }


            // Only identifiers, aliases and variables are handled here; a handler returning false
            // also ends in null.
            if (rts.WordType == TokenWordType.Identifier || rts.WordType == TokenWordType.Alias)
            {
                SqlSmartTagSession session;
                if (HandleIdentifierSmartTagging(rts, editor, siblingText, parent, previousSiblingText, out session))
                    return session;
            }
            else if (rts.WordType == TokenWordType.Variable)
            {
                SqlSmartTagSession session;
                if (
                    HandleVariableSmartTagging(rts, editor, out session))
                    return session;
            }

            return null;
        }

        private bool HandleVariableSmartTagging(RecursiveTokenStore rts, ISqlEditor editor, out SqlSmartTagSession session)
        {
            // Searches up to the end of the token's batch, so declarations after that batch are
            // not considered.
            EntityDeclaration declarationEntity = VariableFinder.FindVariable(
                editor,
                rts.Text,
                editor.GetBatchEndOffsetFromOffset(rts.Range.EndOffset));
            if (declarationEntity != null)
            {
                // Tags only when the declaration starts before the token ends, meaning the token
                // is the declaration or follows it; a variable used before its declaration gets
                // nothing.
                if (declarationEntity.Range.StartOffset < rts.Range.EndOffset)
                {
                    // Recording the variable makes later typing inside it offer a rename.
                    _watchToken = new SmartTagWatchToken(editor, rts, "variable", RefactoringType.RenameVariable);

                    session = new ContextMenuSmartTagSession(
                        SqlImageHelper.GetImageIndex(TokenWordType.Variable),
                        rts.Range,
                        new ContextMenuSmartTagAction(Properties.Resources.SmartTagProvider__handleSmartTagging_Show_all_references, (_, __) => VariableReferenceFinder.ShowAllReferences(
                            editor,
                            rts)));

                    return true;
                }
            }

            session = null;
            return false;
        }

        /// <summary>
        /// Checks run in a fixed order and the first match returns; true means the result is final,
        /// even with a null session.
        /// </summary>
        bool HandleIdentifierSmartTagging(RecursiveTokenStore rts, ISqlEditor editor, string rtsSiblingText, RecursiveTokenStore rtsParent, string rtsPreviousSiblingText, out SqlSmartTagSession session)
        {
            // A qualifier such as t. followed by * inside a parent ends processing with no tag.
            if(rtsSiblingText == "*" && rts.Text.EndsWith(".", StringComparison.Ordinal) && rts.Text.Length > 1 && rtsParent != null)
            {
                session = null;
                return true; 
            }

            DataStore associatedStore = rts.AssociatedDataStore;
            DataStoreColumn associatedColumn = rts.AssociatedColumn;
            ClrMemberSysEntry associatedColumnMember = rts.AssociatedColumnMember;
            SysEntry associatedEntry = rts.AssociatedEntry;
            bool hasColumns = associatedStore != null && (associatedStore.Columns != null) && associatedStore.Columns.Count > 0;

            // CTE names and references go to the CTE handler before any column data is considered.
            if (associatedStore != null &&
                (associatedStore.StoreType == DataStoreType.CteReference || associatedStore.StoreType == DataStoreType.Cte))
            {
                session = _getCTEorSubQuerySmartTag(
                    editor,
                    rts,
                    associatedStore,
                    TokenWordType.CteReference);
                return true;
            }

            // A token bound to a column that is neither an alias nor a CLR member gets the column
            // resolution tag.
            if (associatedColumn != null &&
                rts.WordType != TokenWordType.Alias &&
                associatedColumnMember == null)
            {
                session = _getColumnSmartTag(
                    associatedColumn,
                    rts.Range,
                    editor);
                return true;
            }

            // An unbound name in a select clause offers the data-source columns of its parent
            // statement as replacements; with no candidates, processing falls through.
            if (associatedColumn == null &&
                        rts.IsInSelectClause &&
                        rts.WordType != TokenWordType.Alias &&
                        associatedColumnMember == null &&
                        rts.ParentStore != null)
            {
                List<ISqlCompletionItem> completionItems =
                    DynamicMemberListItemProvider.GetItemsFor(
                    CodeCompletionListType.StatementDataSourceColumns,
                    rts.ParentStore,
                    editor,
                    false
                ).ToList();
                if (completionItems.Any())
                {
                    int imageIndex = SqlImageHelper.GetImageIndex(RefactoringType.ResolveColumn);
                    string tip = TipBuilder.StartWithHeading("Resolve unknown column").ToString();
                    session = new CompletionListSmartTagSession(
                        imageIndex,
                        tip,
                        rts.Range,
                        completionItems);
                    return true;
                }
            }

            // With no catalog entry but a store that has columns, an alias whose store has an
            // identifier becomes a rename candidate, and anything else is treated as a sub-query.
            if (associatedEntry == null && hasColumns)
            {
                bool isAlias = rts.WordType == TokenWordType.Alias && !string.IsNullOrEmpty(associatedStore.Identifier);
                session = isAlias ? _getAliasSmartTag(rts, associatedStore, editor) : _getCTEorSubQuerySmartTag(editor, rts, associatedStore, TokenWordType.SubQuery);
                return true;
            }

            return HandleTableIdentifierSmartTagging(rts, editor, rtsParent, rtsPreviousSiblingText, out session, associatedEntry);
        }

        /// <summary>
        /// Handles names that matched neither a column nor a store. The temporary-table path only
        /// records a candidate and returns false; other non-alias names get the entry tooltip.
        /// </summary>
        private bool HandleTableIdentifierSmartTagging(
            RecursiveTokenStore rts,
            ISqlEditor editor,
            RecursiveTokenStore rtsParent,
            string rtsPreviousSiblingText,
            out SqlSmartTagSession session,
            SysEntry associatedEntry)
        {
            bool isInIdAliasListClause = rtsParent != null && rtsParent.WordType == TokenWordType.SubQueryColumnAliasListClause;
            if (rts.WordType == TokenWordType.Alias && !isInIdAliasListClause)
            {
                _getAliasSmartTag(
                    rts,
                    null,
                    editor);
            }
            else if (rts.Text.UndelimitSqlIdentifier().StartsWith("#", StringComparison.Ordinal))
            {
                // Matches a temporary table being declared, e.g. CREATE TABLE #t (...), where the
                // previous sibling is TABLE and the next token is the table specification.
                if (rtsPreviousSiblingText.Equals("TABLE", StringComparison.OrdinalIgnoreCase) && rts.NextToken != null &&
                    rts.NextToken.WordType == TokenWordType.TableSpecification)
                {
                    TextRange cteNameRange = rts.NextToken.Range;

                    ITextSnapshot snapshot = editor.CurrentSnapshot;
                    // Definitions are gathered up to one past the specification's end, so the
                    // declaration itself is included; names are compared case-insensitively after
                    // removing delimiters.
                    IEnumerable<TabularEntity> tempTableDefs =
                        VariableFinder.GetTemporaryTableDefinitions(snapshot, cteNameRange.EndOffset + 1);
                    var tokenText = rts.Text.UndelimitSqlIdentifier();
                    foreach (TabularEntity tableEntity in
                        tempTableDefs.Where(tableEntity => tableEntity.EntityType == TabularEntityType.TemporaryTable &&
                                                            tableEntity.Name.Equals(tokenText, StringComparison.OrdinalIgnoreCase)))
                    {
                        // Every match records an equivalent candidate, so several definitions of
                        // the same name still leave one watch token.
                        _watchToken = new SmartTagWatchToken(editor, rts, "temporary table", RefactoringType.RenameTemporaryTable);
                    }
                }
            }
            else // we've resolved this thing down as far as we're going to
            {
                session = _getEntryTooltip(rts,
                    associatedEntry,
                    rts.Range,
                    editor);
                return true;
            }

            session = null;
            return false;
        }

        SqlSmartTagSession _getEntryTooltip(
            RecursiveTokenStore rts,
            SysEntry associatedEntry,
            TextRange range,
            ISqlEditor editor)
        {
            // Without a known entry, column resolution is tried first; a true result ends here
            // even with a null session.
            if (associatedEntry == null)
            {
                SqlSmartTagSession session;
                if (GetColumnEntryTooltip(rts, range, editor, out session))
                    return session;

                string text = rts.Text;
                // A bare :: has no name to look up.
                if (text == "::")
                    return null;

                // Trims one qualifier marker: dbo. becomes dbo, x:: becomes x, and ::x becomes x.
                // The length checks keep a lone . or :: from becoming an empty name.
                if (text.EndsWith(".", StringComparison.Ordinal) && text.Length > 1)
                    text = text.Substring(0, text.Length - 1);
                else if (text.EndsWith("::", StringComparison.Ordinal) && text.Length > 2)
                    text = text.Substring(0, text.Length - 2);
                else if (text.StartsWith("::", StringComparison.Ordinal) && text.Length > 2)
                    text = text.Substring(2);

                var entryList = editor.Broker.GetEntryListForIdentifier(text);
                if (entryList != null)
                {
                    // The first entry is stored on the token, so later passes find it without a
                    // lookup.
                    associatedEntry = entryList.FirstOrDefault();
                    rts.AssociatedEntry = associatedEntry;
                }
            }

            // Only synonyms and resolved objects produce a tag; any other entry yields null.
            if ((associatedEntry is SysSynonym || associatedEntry is IResolvedObject) )
            {
                return _getSynonymSmartTag(associatedEntry, rts, editor);
            }

            return null;
        }

        private bool GetColumnEntryTooltip(RecursiveTokenStore rts, TextRange range, ISqlEditor editor, out SqlSmartTagSession session)
        {
            // Column lookup is attempted only when the parent is one of the listed clause kinds.
            // Any other parent returns true with a null session, which stops the catalog lookup in
            // _getEntryTooltip. With no parent, it returns false and the lookup proceeds.
            if (rts.ParentStore != null)
            {
                switch (rts.ParentStore.WordType) // try to resolve
                {
                    case TokenWordType.SubQueryColumnAliasListClause:
                    case TokenWordType.FunctionParameterList:
                    case TokenWordType.SubQuery:
                    case TokenWordType.ScalarSubQuery:
                    case TokenWordType.PivotClause:
                    case TokenWordType.UnpivotClause:
                    case TokenWordType.CorrelatedSubQuery:
                    case TokenWordType.ValuesList:
                    case TokenWordType.InsertTargetColumnsList:
                    case TokenWordType.OutputIntoClause:
                    case TokenWordType.MergeInsertColumnsClause:
                    case TokenWordType.CteSubQuery:
                    case TokenWordType.OverClause:
                        break;
                    default:
                        session = null;
                        return true;
                }

                DataStoreColumn column = rts.GetColumnForIdentifier(rts.Text, rts.Range, editor.Broker, out _);
                if (column != null)
                {
                    // Inside a sub-query column alias list the name is an alias, so it goes to the
                    // alias handler instead of column resolution.
                    if (rts.ParentStore.WordType == TokenWordType.SubQueryColumnAliasListClause)
                    {
                        session = _getAliasSmartTag(rts, null, editor);
                        return true;
                    }

                    session = _getColumnSmartTag(column, range, editor);
                    return true;
                }
            }

            session = null;
            return false;
        }

        static SqlSmartTagSession _getSynonymSmartTag(SysEntry associatedEntry, RecursiveTokenStore rts, ISqlEditor editor)
        {
            string synonymBaseObjectName = string.Empty;

            if (associatedEntry is SysSynonym)
            {
                synonymBaseObjectName = ((SysSynonym)associatedEntry).BaseObjectName;
            }
            else if (associatedEntry is IResolvedObject)
            {
                synonymBaseObjectName = ((IResolvedObject)associatedEntry).BaseObjectName;
            }

            // Without a base object name there is nothing to resolve to, so no tag is shown.
            if (string.IsNullOrEmpty(synonymBaseObjectName))
                return null;

            // When chosen, the action rewrites the token's aliases using the base object name.
            Action<IEditorView, TextSnapshotRange> action = (view, range) =>
                AutoAliasHandler.FixAliases(
                    editor,
                    rts,
                    synonymBaseObjectName,
                    false);

            int imageIndex = SqlImageHelper.GetImageIndex(RefactoringType.ResolveSynonym);
            string tip = TipBuilder.StartWithHeading(Properties.Resources.SmartTagProvider__getSynonymSmartTag_Resolve_synonym_to_base_object)
                .ToString();
            return new ContextMenuSmartTagSession(imageIndex, tip, rts.Range, new[] { new ContextMenuSmartTagAction(Properties.Resources.SmartTagProvider__getSynonymSmartTag_Resolve_synonym_to_base_object, action) });
        }

        static SqlSmartTagSession _getColumnSmartTag(DataStoreColumn associatedColumn, TextRange range, ISqlEditor editor)
        {
            // The option switches column tags off entirely. Otherwise unresolved columns offer
            // their candidates and ambiguous ones theirs, and an empty candidate list gives null.
            RefactoringOptions refactoringOptions = editor.OptionsProvider.CompletionOptions.RefactoringOptions;
            if (!refactoringOptions.UseSmartTagsForColumnResolution)
            {
                return null;
            }

            if (!associatedColumn.IsResolved)
            {
                IList<IntelliPromptMemberListItem> choices = associatedColumn.UnresolvedChoices(editor);
                if (choices.Count > 0)
                {
                    int imageIndex = SqlImageHelper.GetImageIndex(RefactoringType.ResolveColumn);
                    string tip = TipBuilder.StartWithHeading("Resolve unknown column")
                        .ToString();
                    return new CompletionListSmartTagSession(imageIndex, tip, range, choices);
                }
            }
            else if (associatedColumn.IsAmbiguous)
            {
                IList<IntelliPromptMemberListItem> choices = associatedColumn.AmbiguousChoices(editor);
                if (choices.Count > 0)
                {
                    int imageIndex = SqlImageHelper.GetImageIndex(RefactoringType.ResolveColumn);
                    string tip = TipBuilder.StartWithHeading("Resolve ambiguous column")
                        .ToString();
                    return new CompletionListSmartTagSession(imageIndex, tip, range, choices);
                }
            }

            return null;
        }

        /// <summary>
        /// Never returns a session; given a store, it only records an alias candidate so that later
        /// typing offers a rename.
        /// </summary>
        SqlSmartTagSession _getAliasSmartTag(RecursiveTokenStore rts, DataStore associatedStore, ISqlEditor editor)
        {
	        if (associatedStore != null)
	        {
		        _watchToken = new SmartTagWatchToken(editor, rts, "alias", RefactoringType.RenameAlias);
	        }

	        return null;
        }

        /// <summary>
        /// wordType picks the branch: CteReference for CTE stores, and any other value for the
        /// sub-query branch.
        /// </summary>
        SqlSmartTagSession _getCTEorSubQuerySmartTag(ISqlEditor editor, RecursiveTokenStore rts, DataStore associatedStore, TokenWordType wordType)
        {
            if (associatedStore == null)
            {
                return null;
            }

            if (wordType == TokenWordType.CteReference)
            {
                if (associatedStore.StoreType == DataStoreType.Cte)
                {
                    _watchToken = new SmartTagWatchToken(editor, rts, "common table expression", RefactoringType.RenameCte);
                }
                else
                {
                    // For a CTE reference, only the alias spelling is renamable, e.g. FROM cte c
                    // with the caret on c matches Alias case-insensitively.
                    var curText = rts.Text ?? string.Empty;
                    curText = curText.UndelimitSqlIdentifier();
                    bool hasAlias = !string.IsNullOrEmpty(associatedStore.Alias);
                    bool hasIdentifier = !string.IsNullOrEmpty(associatedStore.Identifier);

                    if (hasAlias && hasIdentifier && curText.Equals(associatedStore.Alias, StringComparison.OrdinalIgnoreCase))
                    {
                        _watchToken = new SmartTagWatchToken(editor, rts, "alias", RefactoringType.RenameAlias);
                    }
                }
            }
            else
            {
                // Stores whose identifier, with enclosing delimiters removed, starts with # are
                // temporary tables and get nothing here.
                if (string.IsNullOrEmpty(associatedStore.Identifier) || !associatedStore.Identifier.RemoveEnclosingDelimiters().StartsWith("#", StringComparison.Ordinal))
                {
                    if (associatedStore.StoreType == DataStoreType.SubQuery)
                    {
                        // A sub-query alias becomes a rename candidate and also gets a menu with
                        // two extract actions that differ only in whether the column list is
                        // written out.
                        _watchToken = new SmartTagWatchToken(editor, rts, "alias", RefactoringType.RenameAlias);

                        string tipBuilderText = TipBuilder.StartWithHeading(Properties.Resources.SmartTagProvider__getCTEorSubQuerySmartTag_Extract_sub_query).ToString();
                        List<ContextMenuSmartTagAction> smartTagActions = new List<ContextMenuSmartTagAction>();

                        smartTagActions.Add(new ContextMenuSmartTagAction(
                            Properties.Resources.SmartTagProvider__getCTEorSubQuerySmartTag_Extract_sub_query_as_implicit_CTE, (view, range) => ExtractAsCte(editor, rts, false)));

                        smartTagActions.Add(new ContextMenuSmartTagAction(
                             Properties.Resources.SmartTagProvider__getCTEorSubQuerySmartTag_Extract_sub_query_as_explicit_CTE, (view, range) => ExtractAsCte(editor, rts, true)));

                        return new ContextMenuSmartTagSession(
                            SqlImageHelper.GetImageIndex(RefactoringType.SubQueryOperation), 
                            tipBuilderText,
                            rts.Range,
                            smartTagActions);
                    }
                }
            }

            return null;
        }

        static void ExtractAsCte(ISqlEditor editor, RecursiveTokenStore subQueryTokenStore, bool explicitColumns)
        {
            // The new CTE name is the token text plus Source, e.g. sq becomes sqSource.
            string cteName = subQueryTokenStore.Text + "Source";
            _extractCte(editor, cteName, subQueryTokenStore, explicitColumns);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", 
            MessageId = "ActiproSoftware.Text.ITextChange.InsertText(System.Int32,System.String)",
            Justification="Is Sql.")] 
        static void _extractCte(ISqlEditor editor, string cteName, RecursiveTokenStore targetSubQuery, bool explicitColumns)
        {
            // The sub-query's source text becomes the CTE body and is read before any edit is
            // made.
            string sourceTableAlias = CodeDocumentExtensions.GetSafeSubstring(editor.Document, targetSubQuery.AssociatedDataStore.Source.Range);
            string sourceAlias = sourceTableAlias;

            RecursiveTokenStore chainRoot = targetSubQuery;
            while (chainRoot.ParentStore != null)  // climb our parent list 
                chainRoot = chainRoot.ParentStore;

            // we will insert our CTE declare before our top level statement when possible
            int cteInsertionLocation = -1;
            int statementStartLocation = -1;
            int firstCte = -1;
            // Scans the top-level statement's children to choose where the CTE declaration goes.
            for (int i = 0; i < chainRoot.Count; i++)
            {
                RecursiveTokenStore rts = chainRoot[i];
                if (rts != null)
                {
                    // cteInsertionLocation ends as the index of the last CTE child that ends
                    // before the sub-query source, and firstCte is the index of the first CTE
                    // child.
                    if (rts.WordType == TokenWordType.CteSubQuery)
                    {

                        if (rts.Range.EndOffset < targetSubQuery.AssociatedDataStore.Source.Range.StartOffset)
                            cteInsertionLocation = i;

                        if (firstCte == -1)
                            firstCte = i;
                    }

                    if (statementStartLocation == -1) // always get the first relevant token in the top level statement
                        statementStartLocation = rts.Range.StartOffset;
                }
            }

	        bool onlyDelimitWhenNecessary = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
            // With OnlyDelimitWhenNecessary set, the name is delimited only if it needs it.
            string cteToInsert = cteName.DelimitSqlIdentifier(onlyDelimitWhenNecessary); 

            // prefix our cte declaration with a comma, our select statement with CTE
            // and the cte to replace the actual statement with an alias.
            string preSelect = cteToInsert;
            // preSelect was copied before this branch, so the replaced sub-query text gets only
            // the name, while the declaration also carries the column list.
            if (explicitColumns)
            {
                StringBuilder columns = new StringBuilder();
                // Each column after the first is preceded by ", ", so columns a and b give the
                // declaration sqSource (a, b).
                foreach (DataStoreColumn column in targetSubQuery.AssociatedDataStore.Columns)
                {

                    if (columns.Length > 0)
                    {
                        columns.Append(", ");
                    }

                    if (!string.IsNullOrEmpty(column.ColumnName))
                    {
                        columns.Append(column.ColumnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary));
                    }
                    else
                    {
                        // One unnamed column aborts before any text change is created, leaving the
                        // document unchanged.
                        editor.ShowToastError(Properties.Resources.SmartTagProvider__extractCte_Cannot_extract_an_explicit_common_table_expression_from_a_sub_query_that_contains_un_named_columns_);
                        return;
                    }
                }

                cteToInsert += " (" + columns + ")";
            }

            ITextChange tc = editor.Document.CreateTextChange(TextChangeTypes.AutoFormat);

            int insertionLocation;
            string addedText;

            // Three layouts: after the last earlier CTE as ", name AS body "; before the first CTE
            // as "name AS body, "; with no CTE, "WITH name AS body " at the statement start.
            if (cteInsertionLocation >= 0 &&
                chainRoot.Count > cteInsertionLocation)
            {
                insertionLocation = chainRoot[cteInsertionLocation].Range.EndOffset; // start token in this statement
                addedText = ", " + cteToInsert + " AS " + sourceAlias + " ";
            }
            else if (firstCte >= 0 &&
                     chainRoot.Count > firstCte)
            {
                insertionLocation = chainRoot[firstCte].Range.StartOffset;
                addedText = cteToInsert + " AS " + sourceAlias + ", ";    
            }
            else
            {
                insertionLocation = statementStartLocation;
                addedText = "WITH " + cteToInsert + " AS " + sourceAlias + " ";
            }

            // Both edits are queued on one AutoFormat text change and take effect together on
            // Apply: the sub-query source is replaced by the CTE name, and the declaration is
            // inserted.
            tc.ReplaceText(targetSubQuery.AssociatedDataStore.Source.Range, preSelect);
            tc.InsertText(insertionLocation, addedText);

            tc.Apply();
        }
    }
}
