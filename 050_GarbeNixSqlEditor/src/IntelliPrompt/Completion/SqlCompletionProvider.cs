/*
 * Builds and opens SQL completion lists for a SyntaxEditor view, on three paths: an explicit
 * session request (RequestSession), a caller that names the list types (ShowMemberListFor), and
 * automatic lists raised as the user types (NotifyDocumentTextChanging, then
 * NotifyDocumentTextChanged). Every path fills the shared _memberListEntries list, may set
 * _replacementRange, and ends in _showMemberList, which opens a completion session from that
 * state. Entries come from the preparsed token store at the caret, from completion-dictionary
 * matches on the pre-cursor token pattern, from the schema broker, from static and dynamic item
 * providers, and from CLR assembly reflection data. The Changing notification must come before the
 * Changed one, because only it can see whether a selection is being overwritten.
 * _lastMemberListShownTime throttles automatic reseeding to once per 400 ms after a list opens.
 */
namespace GarbeNix.SqlEditor.IntelliPrompt.Completion {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using ActiproSoftware.Text;
    using ActiproSoftware.Text.Lexing;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
    using Garvibex.SchemaEngine;
    using Garvibex.SchemaEngine.Container;
    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.Interfaces;
    using Garvibex.SchemaEngine.SchemaElements;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;
    using Common.Sql;
    using ItemProviders;
    using SqlEditor.Categorization;
    using SqlEditor.EditorServices;
    using SqlEditor.Helper;
    using SqlEditor.Tokenization;
    using SqlEditor.Tokenization.Entities;
    using SqlEditor.Tokenization.Stores;

    /// <summary>
    /// Provide word completion based on the results of a preparse
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage(
        "Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling",
        Justification = "Is complex")]
    internal class SqlCompletionProvider : CompletionProviderBase, IEditorDocumentTextChangeEventSink {
        /// <summary>
        /// The member list provider key
        /// </summary>
        public const string KeyString = "GarbeNix.SqlCompletion";

        /// <summary>
        /// List of Completion items
        /// </summary>
        private readonly List<ISqlCompletionItem> _memberListEntries = new List<ISqlCompletionItem>();
        
        /// <summary>
        /// true if the keypress replaced a character
        /// </summary>
        private bool _haveSelectionInKeypress;
        
        /// <summary>
        /// the selection range
        /// </summary>
        private TextRange? _replacementRange;
        
        /// <summary>
        /// the time at which the member list was last opened
        /// </summary>
        private DateTime _lastMemberListShownTime;

        /// <summary>
        /// Completion provider constructor.
        /// </summary>
        public SqlCompletionProvider()
            : base(KeyString) {
        }

        /// <summary>
        /// Request a session.
        /// </summary>
        /// <param name="view">The view to which the provider should apply.</param>
        /// <param name="canCommitWithoutPopup">A value indicating whether the session can be committed if there is only one item in the completion list.</param>
        /// <returns>
        /// 	<c>true</c> the provider will open a session; otherwise <c>false</c>.
        /// </returns>
        public override bool RequestSession(IEditorView view, bool canCommitWithoutPopup) {
            // Only a request that allows committing without a popup is served; any other request
            // returns false without seeding anything.
            if (canCommitWithoutPopup) {
                // Without an attached SQL editor, or with no primary schema container on its
                // broker, there is nothing to complete against, so no session is offered.
                var sqlEditor = DocumentProperties.GetEditor(view);
                if (sqlEditor == null) {
                    return false;
                }

                if (sqlEditor.Broker.PrimaryContainer == null) {
                    return false;
                }

                // Attempt receives the work as a lambda together with a description label, and the
                // lambda's bool becomes this method's answer.
                return sqlEditor.Attempt(
                    () => {
                        // Seeds with withPromote true and every other mode flag false, so a
                        // non-empty filter that matches nothing in the context list falls back to
                        // the full everything list.
                        _seedMemberListEntries(sqlEditor, sqlEditor.TokenStoreProvider.GetTokenStore(sqlEditor.CaretOffset), true, false, false, false);
                        // Passing true lets the session commit at once when the list narrows to a
                        // single item.
                        return this._showMemberList(view, true);
                    },
                    "showing member list");
            }
            return false;
        }

        /// <summary>
        /// Show the member list
        /// </summary>
        /// <param name="view">The current view</param>
        /// <param name="canCommitOnSingleItem">Tells whether to commit if only one item remains in the list</param>
        /// <returns>Whether commit is to be done</returns>
        private bool _showMemberList(IEditorView view, bool canCommitOnSingleItem) {
            // An empty list opens no session and reports false, so a seeding step that found
            // nothing stays silent.
            if (_memberListEntries.Count == 0) {
                return false;
            }

            // The callback given to the factory resets the shown time to DateTime.MinValue, which
            // makes the 400 ms throttle in the auto-list handlers pass on the next keystroke after
            // it runs.
            var session = CompletionSessionFactory.CreateSession(
                _memberListEntries,
                () => {
                    _lastMemberListShownTime = DateTime.MinValue;
                });

            session.CanCommitWithoutPopup = canCommitOnSingleItem;
            // A range marked as deleted, such as TextRange.Deleted set by the seeding code, is
            // dropped so the session falls back to an empty range at the caret offset.
            if (_replacementRange != null && _replacementRange.Value.IsDeleted) {
                _replacementRange = null;
            }

            session.Open(view, _replacementRange ?? new TextRange(view.SyntaxEditor.Caret.Offset));
            // Stored in UTC so it can be compared with DateTime.UtcNow in the throttle checks of
            // _handleAutoList and _handleAutoListForKeyPress.
            _lastMemberListShownTime = DateTime.UtcNow;
            return true;
        }

        /// <summary>
        /// extendted signature to BaseShowMemberList
        /// </summary>
        /// <param name="editor">the editor</param>
        /// <param name="completionTypes">the list types</param>
        /// <param name="staticValues">the list of values to use</param>
        /// <param name="rts">the livetoken store, if available</param>
        public void ShowMemberListFor(
                ISqlEditor editor,
                IList<CodeCompletionListType> completionTypes,
                IList<StaticCodeCompletionListEntity> staticValues,
                RecursiveTokenStore rts
            ) {
                // Clearing both the entries and the replacement range first means the list holds
                // only the requested types and opens at the caret, with no single-item commit.
                _memberListEntries.Clear();
                _replacementRange = null;
                _seedMemberListFor(editor, completionTypes, staticValues, rts);
                this._showMemberList(editor.ActiveView, false);
        }

        /// <summary>
        /// we receive this event when the document's text has changed
        /// </summary>
        /// <param name="editor">The attached editor</param>
        /// <param name="e">event arguments describing the change</param>
        public void NotifyDocumentTextChanged(SyntaxEditor editor, EditorSnapshotChangedEventArgs e) {
            // Both arguments are required; a null raises ArgumentNullException before any lookup
            // is done.
            if (editor == null) {
                throw new ArgumentNullException("editor");
            }

            if (e == null) {
                throw new ArgumentNullException("e");
            }

            ISqlEditor sqlEditor = DocumentProperties.GetEditor(editor);
            // The null-conditional makes a missing editor and a missing primary container both end
            // the handler quietly.
            if (sqlEditor?.Broker.PrimaryContainer == null) {
                return;
            }

            sqlEditor.Attempt(
                () => {
                // we'll check to see if the surrounding text is valid as far as auto-scope ..
                // if not don't try to auto-open a list ..

                    bool inhibitAutoScoping = false;
                    // The reader starts at the view's position; each forward read is paired with a
                    // reverse read (and the reverse with a forward one), so the reader returns to
                    // where it was before the next token is examined.
                    ITextSnapshotReader reader1 = editor.ActiveView.GetReader();
                    IToken requestingToken = reader1.ReadToken();

                    // The token at the caret and the token just before it must both allow
                    // auto-scoping; if either one does not, no list is opened automatically.
                    if (requestingToken != null) {
                        reader1.ReadTokenReverse();
                        inhibitAutoScoping = !TokenCategorizer.IsAutoScopingAllowed(requestingToken);
                    }

                    IToken preToken = reader1.ReadTokenReverse();
                    if (preToken != null) {
                        reader1.ReadToken();
                        inhibitAutoScoping |= !TokenCategorizer.IsAutoScopingAllowed(preToken);
                    }

                    // A change with no typed text, such as a pure deletion, never triggers a list.
                    if (inhibitAutoScoping || string.IsNullOrEmpty(e.TypedText)) {
                        return;
                    }

                    HandleTypeTextMemberList(editor, e, sqlEditor);
                }, 
                "handling code completion");
        }

        private void HandleTypeTextMemberList(SyntaxEditor editor, EditorSnapshotChangedEventArgs e, ISqlEditor sqlEditor) {
            // Only the first typed character picks the list kind; the shared state is reset first
            // so that entries or a range left over from an earlier list cannot leak into this one.
            var c = e.TypedText[0];
            _replacementRange = null;
            _memberListEntries.Clear();
            

            // Variable lists open on '@' even when another completion session is open, unlike the
            // other triggers below.
            if (c == '@') { //variable completion
                if (sqlEditor.OptionsProvider.CompletionOptions.AutoShowVariableLists) {
                    _handleVariableList(sqlEditor);
                }
            } else if (c == '.') {
                if (
                    sqlEditor.OptionsProvider.CompletionOptions.AutoShowMemberLists 
                    && !sqlEditor.IntelliPromptSessionIsOpen<ICompletionSession>()) {

                    _handleMemberList(sqlEditor);
                }
            } 
            else if (c == ':') {
                if (
                    sqlEditor.OptionsProvider.CompletionOptions.AutoShowMemberLists
                    && !sqlEditor.IntelliPromptSessionIsOpen<ICompletionSession>()) {

                    _handleStaticMemberList(sqlEditor);
                }
            } else if (c == '\n' || c == ' ' || c == '(') {
                if (
                    sqlEditor.OptionsProvider.CompletionOptions.AutoShowAutoLists
                    && !sqlEditor.IntelliPromptSessionIsOpen<ICompletionSession>()) {

                    _handleAutoList(sqlEditor);
                }
            } else {
                // A letter or digit opens a list only at the start of a word; the overwrite flag
                // recorded in NotifyDocumentTextChanging is passed on so a replaced selection is
                // still handled.
                if (char.IsLetterOrDigit(c) 
                    && e.IsTypedWordStart 
                    && sqlEditor.OptionsProvider.CompletionOptions.AutoShowAutoLists 
                    && !sqlEditor.IntelliPromptSessionIsOpen<ICompletionSession>()) {
                    _handleAutoListForKeyPress(sqlEditor, _haveSelectionInKeypress);
                }
            }

            // Called for every trigger character; when the chosen handler seeded nothing (or an
            // option turned it off), _showMemberList finds the list empty and opens nothing.
            this._showMemberList(editor.ActiveView, false);
        }

        /// <summary>
        /// if there was a selection, remember it so that we can deal with that when the change 
        /// actually comes in
        /// </summary>
        /// <param name="editor">the edito with the selection change</param>
        /// <param name="e">event arguments</param>
        public void NotifyDocumentTextChanging(SyntaxEditor editor, EditorSnapshotChangingEventArgs e) {
            if (editor == null) {
                throw new ArgumentNullException("editor");
            }

            // The selection is read before the change replaces it; afterwards its length is gone,
            // so this flag is the only record that the keypress overwrote text.
            this._haveSelectionInKeypress = editor.ActiveView.Selection.Length > 0;
        }

        private void _handleMemberListAfterLoading(ISqlEditor editor) {
            // Used as the completion callback of ExtendSchemaCoverage: once the database or server
            // contents are loaded, the '.' list is rebuilt from scratch against the new schema and
            // opened.
            editor.CheckInvoke(
                () => {
                    this._memberListEntries.Clear();
                    this._handleMemberList(editor);
                    this._showMemberList(editor.ActiveView, false);
                }, 
                "showing member list");
        }

        /// <summary>
        /// handle member list
        /// </summary>
        /// <param name="sqlEditor">the sql editor</param>
        private void _handleMemberList(ISqlEditor sqlEditor) {
            // The list is cleared here as well as in the caller, because this method is also
            // reached from the loading callback.
            _memberListEntries.Clear();

            var rts = sqlEditor.TokenStoreProvider.GetTokenStore(sqlEditor.CaretOffset);

            if (rts == null) {
                return;
            }

            // The last pre-cursor token is the identifier or variable that the '.' was typed
            // after; a missing store, an empty token list or a null token ends the lookup with an
            // empty list.
            var preCursorTokens = rts.PreCursorLevelTokens(sqlEditor.CaretOffset);
            if (preCursorTokens == null || preCursorTokens.Count <= 0) {
                return;
            }

            var cursorToken = preCursorTokens[preCursorTokens.Count - 1];
            if (cursorToken == null) {
                return;
            }

            // A variable followed by '.' lists table-variable columns or CLR members rather than
            // schema objects.
            if (cursorToken.WordType == TokenWordType.Variable) {
                _handleVariableMemberList(sqlEditor, cursorToken);
                return;
            }

            // When the token runs past the caret only the text before the caret counts; e.g. token
            // "dbo.Orders" at offset 100 with the caret at 104 gives Substring(0, 4) = "dbo.".
            var sourceText = (cursorToken.Range.EndOffset > sqlEditor.CaretOffset) ?
                cursorToken.Text.Substring(0, sqlEditor.CaretOffset - cursorToken.Range.StartOffset) :
                cursorToken.Text;

            _handleIdentifierMemberList(sqlEditor, sourceText, rts);
        }

        private void _seedVariables(ISqlEditor editor) {
            // Only declarations between the start of the current batch and the caret are
            // collected, so variables declared in other batches are not offered.
            var declarations = VariableFinder.GetVariableListFromPreParsedTokenStore(
                editor.CurrentSnapshot,
                editor.Broker,
                editor.TokenStoreProvider.CursorToBatchStartTokens(editor.CaretOffset));
            // Entries are appended, so a caller that wants only variables must clear the list
            // first.
            foreach (EntityDeclaration declaration in declarations) {
                this._memberListEntries.Add(declaration.MemberListItem);
            }
        }


        private void _handleAutoListForKeyPress(ISqlEditor sqlEditor, bool isOverwrite) {
            var rts = sqlEditor.TokenStoreProvider.GetTokenStore(sqlEditor.CaretOffset);

            if (rts == null) {
                return;
            }

            // Reseeding is skipped within 400 ms of the last list opening; e.g. a list shown at t
            // and a key at t + 300 ms does nothing, while a key at t + 500 ms reseeds.
            if (this._lastMemberListShownTime.AddMilliseconds(400) < DateTime.UtcNow) {
                // Keyword promotion follows the SuggestKeywordsWhileTyping option;
                // single-character mode and key-press mode are on, and the overwrite flag is
                // passed through.
                _seedMemberListEntries(
                    sqlEditor,
                    rts,
                    sqlEditor.OptionsProvider.CompletionOptions.SuggestKeywordsWhileTyping,
                    true,
                    true,
                    isOverwrite);
            }
        }


        private void _handleAutoList(ISqlEditor sqlEditor) {
            var rts = sqlEditor.TokenStoreProvider.GetTokenStore(sqlEditor.CaretOffset);

            if (rts == null) {
                return;
            }

            // Same 400 ms throttle as the keypress path; here promotion is always requested and
            // single-character mode is off, because the list opens at a word boundary.
            if (this._lastMemberListShownTime.AddMilliseconds(400) < DateTime.UtcNow) {
                _seedMemberListEntries(sqlEditor, rts, true, false, true, false);
            }
        }

        // ReSharper disable CyclomaticComplexity
        private void _seedMemberListEntries(
                ISqlEditor sqlEditor,
                RecursiveTokenStore rts,
                bool withPromote,
                bool singleCharMode,
                bool isForKeyPress,
                bool isOverwrite) {

            // Clearing first means every early return below leaves an empty list; those returns
            // also leave _replacementRange as it was, since it is only assigned at the end.
            _memberListEntries.Clear();

            if (rts == null) {
                return;
            }

            ITextSnapshotReader reader = sqlEditor.CurrentSnapshot.GetReader(sqlEditor.CaretOffset);

            // The token just before the caret is examined; inside a string literal, a comment or
            // at a batch separator no completion list is built.
            if (reader.Offset > 0) {
                var reversed = reader.ReadTokenReverse();
                if (reversed != null) {
                    switch (reversed.Id) {
                        case (int)SqlEditSqlToken.StringLiteral:
                        case (int)SqlEditSqlToken.Comment:
                        case (int)SqlEditSqlToken.BatchSeparator:
                            return;
                    }
                }
            }

            // Starts as deleted, which _showMemberList turns into an empty range at the caret when
            // no filter range is found.
            var replacementRange = TextRange.Deleted;

            var cursorLevelTokens = rts.PreCursorLevelTokens(sqlEditor.CaretOffset);
            if (cursorLevelTokens != null) {
                var startsWithFilter = string.Empty;
                var entriesSeeded = false;
                var inhibitPresent = false;
                var dataSourceColumnsPresent = false;

                char delimitedIdentifierChar;

                // Extracts the typed prefix up to the caret, its replacement range and any opening
                // '[' or '"' delimiter.
                var filterValid = _findStartsWithFilter(sqlEditor, rts, ref startsWithFilter, ref replacementRange, out delimitedIdentifierChar, isForKeyPress, isOverwrite);
                // In single-character mode a keypress that is not the first character of a word or
                // of a part after a dot ends seeding here with the list still empty.
                if (CheckSingleCharFilter(singleCharMode, isOverwrite, filterValid, startsWithFilter, ref delimitedIdentifierChar)) return;

                // A prefix starting with '@' is served by variable lists alone, which stops the
                // multi-part and context-list steps.
                if (filterValid) {
                    entriesSeeded = _seedVariableMemberListEntries(sqlEditor, rts, startsWithFilter, cursorLevelTokens);
                }

                // The range is saved because the multi-part step narrows it to the last part; the
                // promotion step below restores it when it replaces the multi-part list.
                var rangeBeforePartCheck = replacementRange;
                var partsFound = false;
                if (!entriesSeeded && filterValid) {
                    // For "dbo.Ord" this lists members of "dbo", narrows the filter to "Ord" and
                    // the range to that part; for "dbo." the filter becomes empty and filterValid
                    // turns false.
                    partsFound = entriesSeeded = this._seedMultiPartIdentifierListEntries(sqlEditor, rts, replacementRange, startsWithFilter, out startsWithFilter, out replacementRange);
                    filterValid = !string.IsNullOrEmpty(startsWithFilter);
                }

                /*
                 * At this point, filling in any further member lists will be a
                 * function of the pre-cursor tokens --
                 */
                if (!entriesSeeded) {
                    // With a valid filter the last token is the partial word itself, so it is left
                    // out of the pattern and the list is chosen for the position where that word
                    // starts.
                    var preCursorLexerRegexString = filterValid ?
                        cursorLevelTokens.PreLastTokenRegexMatchingString :
                        cursorLevelTokens.RegexMatchingString;

                    // An open delimiter ('[' or '"') restricts the context lists to quotable list
                    // types.
                    entriesSeeded = _seedAutoListEntries(sqlEditor, rts, preCursorLexerRegexString, cursorLevelTokens.ParentType, out inhibitPresent, delimitedIdentifierChar != '\0', out dataSourceColumnsPresent);
                }

                // The full everything list replaces the context list when nothing was seeded, when
                // no entry starts with the filter, or when statement data-source columns were
                // among the matches; an Inhibit match or withPromote false prevents this.
                if (filterValid && !inhibitPresent && withPromote && (!entriesSeeded || !_memberListContainsFilterWord(startsWithFilter) || dataSourceColumnsPresent)) {
                    _memberListEntries.Clear();

                    if (partsFound) {
                        replacementRange = rangeBeforePartCheck;
                    }

                    _seedEverythingListEntries(sqlEditor, rts, delimitedIdentifierChar != '\0');
                }

                // Filtering, snippet and shortcut additions and delimiter wrapping are applied
                // last so they act on whichever list was chosen.
                RefineMemberList(
                    sqlEditor,
                    rts, 
                    singleCharMode, 
                    filterValid, 
                    startsWithFilter, 
                    delimitedIdentifierChar, 
                    inhibitPresent);
            }

            // Published for _showMemberList; a deleted range there means an empty range at the
            // caret.
            _replacementRange = replacementRange;
        }
        
        private void RefineMemberList(
            ISqlEditor sqlEditor,
            RecursiveTokenStore rts,
            bool singleCharMode,
            bool filterValid,
            string startsWithFilter,
            char delimitedIdentifierChar,
            bool inhibitPresent) {

            // Entries whose text does not start with the filter (case-insensitive) are removed
            // unless the ShowAllItemsForWordCompletion option keeps everything.
            if (filterValid && !sqlEditor.OptionsProvider.CompletionOptions.ShowAllItemsForWordCompletion) {
                _cleanMemberList(startsWithFilter);
            }

            // Snippets and shortcuts are added only to a non-empty single-character list outside
            // delimited identifiers and inhibited contexts; they are filtered again because they
            // arrive unfiltered.
            if (singleCharMode && delimitedIdentifierChar == '\0' && !inhibitPresent && _memberListEntries.Count > 0) {
                _memberListEntries.AddRange(DynamicMemberListItemProvider.GetItemsFor(CodeCompletionListType.Snippets, rts, sqlEditor));
                _memberListEntries.AddRange(DynamicMemberListItemProvider.GetItemsFor(CodeCompletionListType.Shortcuts, rts, sqlEditor));

                if (filterValid && !sqlEditor.OptionsProvider.CompletionOptions.ShowAllItemsForWordCompletion) {
                    _cleanMemberList(startsWithFilter);
                }
            }

            // Inside a delimited identifier each entry is rebuilt with the delimiters around its
            // text, '[' closing with ']' and '"' with '"'; e.g. filter "[Ord" turns item "Orders"
            // into "[Orders]".
            if (delimitedIdentifierChar != '\0') {
                char closingDelimiter = delimitedIdentifierChar;
                if (delimitedIdentifierChar == '[') {
                    closingDelimiter = ']';
                }

                var entries = new List<IntelliPromptMemberListItem>();

                // OfType keeps only IntelliPromptMemberListItem entries; any other
                // ISqlCompletionItem in the list is not carried over when the list is replaced
                // below.
                foreach (var memberListItem in _memberListEntries.OfType<IntelliPromptMemberListItem>()) {
                    entries.Add(
                            new IntelliPromptMemberListItem(
                                    delimitedIdentifierChar + memberListItem.Text + closingDelimiter,
                                    memberListItem.ImageIndex,
                                    memberListItem.Description,
                                    memberListItem.AutoCompletePreText,
                                    memberListItem.AutoCompletePostText,
                                    memberListItem.Tag,
                                    memberListItem.IsHighPriority
                                )
                        );
                }

                _memberListEntries.Clear();
                _memberListEntries.AddRange(entries);
            }
        }

        /// <summary>
        /// is singleCharMode on
        /// </summary>
        /// <returns>boolean state of whether of not singleCharMode is on</returns>
        private static bool CheckSingleCharFilter(bool singleCharMode, bool isOverwrite, bool filterValid, string startsWithFilter, ref char delimitedIdentifierChar) {
            // Returns true to stop seeding; the check applies only to a valid filter in
            // single-character mode, and a one-character filter (the first letter of a word)
            // always proceeds.
            if (filterValid && singleCharMode) {
                int startsWithLength = startsWithFilter.Length;
                if (startsWithLength != 1) {
                    // Reads the second-last and third-last characters when present, '\0'
                    // otherwise; e.g. "dbo.x" has '.' second-last, so the list proceeds for the
                    // first letter after a dot.
                    char testChar = startsWithLength > 2 ? startsWithFilter[startsWithLength - 2] : '\0';
                    char testChar2 = startsWithLength > 3 ? startsWithFilter[startsWithLength - 3] : '\0';

                    if (testChar != '.') {
                        // A part opened with a delimiter right after a dot also proceeds and
                        // reports that delimiter; e.g. "db.[x" gives '[' second-last and '.'
                        // third-last.
                        if (testChar2 == '.' && testChar == '[') {
                            delimitedIdentifierChar = '[';
                        } else if (testChar2 == '.' && testChar == '\"') {
                            delimitedIdentifierChar = '\"';
                        } else {
                            // Any other position, e.g. "ab", stops the list unless the keypress
                            // replaced a selection.
                            if (!isOverwrite) {
                                return true;
                            }
                        }
                    }
                }
            }
            return false;
        }
        
        /// <summary>
        /// see if there are any variable seeds needed
        /// </summary>
        /// <param name="cursorTokenText">the token text</param>
        /// <param name="sqlEditor">the current editor</param>
        /// <param name="preCursorTokens">the precursor tokens</param>
        /// <returns>true if there was a variable list to seed</returns>
        private bool _seedVariableMemberListEntries(ISqlEditor sqlEditor, RecursiveTokenStore rts, string cursorTokenText, PreParsedCursorLevelTokenStore preCursorTokens) {
            // Only a filter starting with '@' is handled; returning true here, even with no items
            // found, skips the multi-part and context-list steps in the caller.
            if (cursorTokenText.Length > 0 && cursorTokenText[0] == '@') {
                _memberListEntries.Clear();

                // The token before the variable decides the list; with a single pre-cursor token
                // the empty string matches neither keyword.
                var previousTokenString = preCursorTokens.Count > 1 ?
                        preCursorTokens[preCursorTokens.Count - 2].Text :
                        string.Empty;

                // After INTO or INSERT the InsertableVariables list is used; elsewhere the
                // declared variables plus the system function variables are offered.
                if (previousTokenString.Equals("INTO", StringComparison.OrdinalIgnoreCase)
                    || previousTokenString.Equals("INSERT", StringComparison.OrdinalIgnoreCase)) {
                    _memberListEntries.AddRange(
                            _getMemberListItems(
                                    sqlEditor,
                                    CodeCompletionListType.InsertableVariables,
                                    null,
                                    rts,
                                    false
                                )
                        );
                } else {
                    _seedVariables(sqlEditor);
                    _seedSystemFunctionVariables(sqlEditor);
                }

                return true;
            }

            return false;
        }

        private bool _seedMultiPartIdentifierListEntries(ISqlEditor sqlEditor, RecursiveTokenStore rts, TextRange cursorTokenRange, string cursorTokenText, out string newCursorTokenText, out TextRange replacementRange) {
            // An empty prefix falls through to the unchanged outputs and false.
            if (!string.IsNullOrEmpty(cursorTokenText)) {
                int[] partOffsets;
                string[] parts = cursorTokenText.SplitToSqlIdentifierParts(out partOffsets);
                // Applies when the text has several parts and something follows the last part's
                // start; e.g. "dbo.Ord" gives parts "dbo" and "Ord" with offsets 0 and 4, and 4 <
                // 7.
                if (parts.Length > 1 && partOffsets[parts.Length - 1] < cursorTokenText.Length) {
                    // The text through the last dot ("dbo.") selects the object whose members are
                    // listed, and the last part ("Ord") becomes the new filter.
                    string newInputText = cursorTokenText.Substring(0, partOffsets[parts.Length - 1]);
                    newCursorTokenText = parts[parts.Length - 1];

                    _handleIdentifierMemberList(sqlEditor, newInputText, rts);

                    // The range is measured back from its end so it covers only the last part; for
                    // a range 100–107 of length 7 the start is 107 - (7 - 4) = 104.
                    replacementRange = new TextRange(
                            cursorTokenRange.EndOffset - (cursorTokenRange.Length - partOffsets[parts.Length - 1]),
                            cursorTokenRange.EndOffset);
                    return true;
                }

                // Text ending in a dot, such as "dbo.", lists the members with an empty filter at
                // the caret; it counts as seeded only when some entries were found.
                if (cursorTokenText.EndsWith(".", StringComparison.OrdinalIgnoreCase)) {
                    _handleIdentifierMemberList(sqlEditor, cursorTokenText, rts);
                    if (_memberListEntries.Count > 0) {
                        replacementRange = TextRange.Deleted;
                        newCursorTokenText = string.Empty;
                        return true;
                    }
                }
            }

            newCursorTokenText = cursorTokenText;
            replacementRange = cursorTokenRange;
            return false;
        }


        private bool _seedAutoListEntries(ISqlEditor sqlEditor, RecursiveTokenStore rts, string regexMatchingString, TokenWordType parentScopeType, out bool inhibitPresent, bool inhibitNonQuotables, out bool dataSourceColumnsPresent) {
            inhibitPresent = false;
            dataSourceColumnsPresent = false;

            IList<StaticCodeCompletionListEntity> staticMatchingEntities;

            // The dictionary matches the pre-cursor pattern string within the parent scope type
            // and returns list types plus any static entities attached to the match.
            var listTypes = DictionaryStore.Instance.CompletionDictionary.GetMatchFor(
                                    regexMatchingString,
                                    parentScopeType,
                                    out staticMatchingEntities
                                );

            bool autoListValuesFound = (listTypes != null && listTypes.Count > 0);

            // With no match the list is left untouched and false lets the caller try promotion.
            if (!autoListValuesFound) {
                return false;
            }

            _memberListEntries.Clear();

            foreach (var listType in listTypes) {
                // Inhibit and StatementDataSourceColumns are only recorded as flags here; items
                // are still requested for every matched type, and the caller uses the flags to
                // decide on promotion.
                if (listType == CodeCompletionListType.Inhibit) {
                    inhibitPresent = true;
                }

                if (listType == CodeCompletionListType.StatementDataSourceColumns) {
                    dataSourceColumnsPresent = true;
                }

                // Inside a delimited identifier only quotable list types contribute, because
                // keywords and operators cannot be written within delimiters.
                if (inhibitNonQuotables) {
                    if (listType.IsQuotable()) {
                        _memberListEntries.AddRange(
                                _getMemberListItems(
                                        sqlEditor,
                                        listType,
                                        staticMatchingEntities,
                                        rts,
                                        false
                                    )
                            );
                    }
                } else {
                    _memberListEntries.AddRange(_getMemberListItems(sqlEditor, listType, staticMatchingEntities, rts, false));
                }
            }

            return true;
        }
        
        private void _seedEverythingListEntries(ISqlEditor sqlEditor, RecursiveTokenStore rts, bool inhibitNonQuotables) {
            // Keywords, operators and built-in functions are left out inside delimiters; entries
            // are appended, so the caller clears the list beforehand.
            if (!inhibitNonQuotables) {
                _memberListEntries.AddRange(StaticMemberListItemProvider.GetItemsFor(CodeCompletionListType.Keywords, sqlEditor.BatchSeparator));
                _memberListEntries.AddRange(StaticMemberListItemProvider.GetItemsFor(CodeCompletionListType.Operators, sqlEditor.BatchSeparator));
                _memberListEntries.AddRange(StaticMemberListItemProvider.GetItemsFor(CodeCompletionListType.BuiltInFunctions, sqlEditor.BatchSeparator));
            }

            // Token-store based items (CTEs, statement columns, aliased data sources) come first,
            // then schema objects, linked servers, databases and both stored-procedure lists from
            // the broker.
            _memberListEntries.AddRange(DynamicMemberListItemProvider.GetItemsFor(CodeCompletionListType.CteDataSources, rts, sqlEditor));
            _memberListEntries.AddRange(DynamicMemberListItemProvider.GetItemsFor(CodeCompletionListType.StatementDataSourceColumns, rts, sqlEditor));
            _memberListEntries.AddRange(DynamicMemberListItemProvider.GetItemsFor(CodeCompletionListType.AliasedStatementDataSources, rts, sqlEditor));
            _memberListEntries.AddRange(sqlEditor.Broker.GetItemsFor(CodeCompletionListType.AllObjects));
            _memberListEntries.AddRange(sqlEditor.Broker.GetItemsFor(CodeCompletionListType.LinkedServers));
            _memberListEntries.AddRange(sqlEditor.Broker.GetItemsFor(CodeCompletionListType.Databases));
            _memberListEntries.AddRange(sqlEditor.Broker.GetItemsFor(CodeCompletionListType.SystemStoredProcedures));
            _memberListEntries.AddRange(sqlEditor.Broker.GetItemsFor(CodeCompletionListType.UserSystemStoredProcedures));
        }

        private bool _memberListContainsFilterWord(string startsWithFilter) {
            // True as soon as any entry starts with the filter, compared case-insensitively; an
            // empty list yields false.
            for (var entryIdx = _memberListEntries.Count - 1; entryIdx >= 0; entryIdx--) {
                if (_memberListEntries[entryIdx].Text.StartsWith(startsWithFilter, StringComparison.OrdinalIgnoreCase)) {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// clean the member list based on user input
        /// </summary>
        /// <param name="startsWithFilter">the user's text</param>
        private void _cleanMemberList(string startsWithFilter) {
            // Walks backwards so RemoveAt never shifts an entry that is still to be checked; an
            // empty filter keeps every entry because every string starts with "".
            for (int entryIdx = _memberListEntries.Count - 1; entryIdx >= 0; entryIdx--) {
                if (!_memberListEntries[entryIdx].Text.StartsWith(startsWithFilter, StringComparison.OrdinalIgnoreCase)) {
                    _memberListEntries.RemoveAt(entryIdx);
                }
            }
        }

        /// <summary>
        /// locate the current filter based on the cursor position
        /// </summary>
        /// <param name="sqlEditor">the current editor</param>
        /// <param name="rts">the overall token structure</param>
        /// <param name="startsWithFilter">the used input (ie. filter)</param>
        /// <param name="replacementRange">the range to replace</param>
        /// <returns>T/F filter present</returns>
        private static bool _findStartsWithFilter(ISqlEditor sqlEditor, RecursiveTokenStore rts, ref string startsWithFilter, ref TextRange replacementRange, out char delimitedIdentifierChar, bool isForKeyPress, bool isOverwrite) {
            // Defaults to no delimiter; when there is no caret token the filter keeps the caller's
            // value (empty) and the result is false.
            delimitedIdentifierChar = '\0';

            RecursiveTokenStore caretTokenInfo = rts.CaretToken;
            if (caretTokenInfo != null) {
                // The whole caret token starts out as both the filter and the replacement range.
                startsWithFilter = caretTokenInfo.Text ?? string.Empty;
                replacementRange = caretTokenInfo.Range;

                if (startsWithFilter.Length > 0) {
                    var tokenStart = replacementRange.StartOffset;
                    var caretOffset = sqlEditor.CaretOffset;
                    // tokenLeft counts the token characters before the caret; e.g. a token
                    // starting at 100 with the caret at 103 gives 3.
                    var tokenLeft = (caretOffset - tokenStart);

                    if (tokenLeft > 1) {
                        // For a keypress in the middle of a word the range is cut at the caret, so
                        // the text after it is kept; e.g. "Orders" at 100 with the caret at 103
                        // replaces only "Ord". With exactly two characters typed over a selection
                        // the range stays whole.
                        if (isForKeyPress && startsWithFilter.Length > (caretOffset - tokenStart)) {
                            if (char.IsLetterOrDigit(startsWithFilter[caretOffset - tokenStart]) && (tokenLeft > 2 || !isOverwrite)) {
                                replacementRange = new TextRange(caretTokenInfo.Range.StartOffset, caretOffset);
                            }
                        } else {
                            // Otherwise, when the first dot lies at or after the caret, the range
                            // ends at that dot; e.g. "dbo.Orders" at 100 with the caret at 102
                            // gives IndexOf('.') = 3 and range 100–103.
                            if (
                                    startsWithFilter.Length > (caretOffset - tokenStart)
                                    &&
                                    startsWithFilter.IndexOf('.') >= (caretOffset - tokenStart)
                                )
                            {
                                replacementRange = new TextRange(
                                        caretTokenInfo.Range.StartOffset,
                                        caretTokenInfo.Range.StartOffset + startsWithFilter.IndexOf('.')
                                    );
                            }
                        }

                        // The filter is cut at the caret; Math.Min keeps Substring in bounds when
                        // the caret is past the token's end.
                        startsWithFilter = startsWithFilter.Substring(0, Math.Min(caretOffset - tokenStart, startsWithFilter.Length));
                    } else if (caretOffset == tokenStart) {
                        startsWithFilter = string.Empty;
                        replacementRange = TextRange.Deleted;
                    }

                    // "[Orders]" loses both brackets, "[Ord" loses the opening one, and "\"Ord"
                    // with no closing quote loses the quote; each records the delimiter for
                    // wrapping later.
                    if (startsWithFilter.Length > 1) {
                        if (startsWithFilter[0] == '[' && startsWithFilter[startsWithFilter.Length - 1] == ']') {
                            startsWithFilter = startsWithFilter.RemoveEnclosingDelimiters();
                            delimitedIdentifierChar = '[';
                        } else if (startsWithFilter[0] == '[' && !startsWithFilter.Contains("]")) {
                            startsWithFilter = startsWithFilter.Substring(1);
                            delimitedIdentifierChar = '[';
                        } else if (startsWithFilter[0] == '\"' && startsWithFilter.IndexOf('\"', 1) < 0) {
                            startsWithFilter = startsWithFilter.Substring(1);
                            delimitedIdentifierChar = '\"';
                        }
                    } else if (startsWithFilter.Length > 0) {
                        // A lone '[' or '"' leaves an empty filter (so false is returned) but
                        // still records the delimiter.
                        if (startsWithFilter[0] == '[') {
                            startsWithFilter = string.Empty;
                            delimitedIdentifierChar = '[';
                        } else if (startsWithFilter[0] == '\"') {
                            startsWithFilter = string.Empty;
                            delimitedIdentifierChar = '\"';
                        }
                    }
                }
            }

            // Only a non-empty filter counts as valid.
            return !string.IsNullOrEmpty(startsWithFilter);
        }

        private void _handleStaticMemberList(ISqlEditor sqlEditor) {
            var rts = sqlEditor.TokenStoreProvider.GetTokenStore(sqlEditor.CaretOffset);

            if (rts == null) {
                return;
            }

            var preCursorTokens = rts.PreCursorLevelTokens(sqlEditor.CaretOffset);
            // No list without pre-cursor tokens; the last one must be an identifier, and the
            // null-conditional treats a null token as not one.
            if (preCursorTokens.Count <= 0) {
                return;
            }

            var cursorToken = preCursorTokens[preCursorTokens.Count - 1];
            if (cursorToken?.WordType != TokenWordType.Identifier) {
                return;
            }

            // Handle request for class member list
            if (cursorToken.Text == "::") {
                if (!_handleStaticClassMemberList(sqlEditor, preCursorTokens)) {
                    _memberListEntries.AddRange(_getMemberListItems(sqlEditor, CodeCompletionListType.SystemFunctions, null, null, true));
                }
            } else {
                // Otherwise the token is "Type::", handled as a static member reference on an
                // assembly type.
                _handleStaticIdentifierMemberList(sqlEditor, cursorToken);
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage(
                "Microsoft.Maintainability",
                "CA1502:AvoidExcessiveComplexity",
                Justification = "Not overly complex.")]
        private bool _handleStaticClassMemberList(ISqlEditor sqlEditor, PreParsedCursorLevelTokenStore ppclts) {
            // Up to three tokens before the "::" are examined, each only if that many tokens exist
            // and only if it is a keyword; anything else is compared as an empty string.
            var preCursorTokensCount = ppclts.Count;

            var blank = new TokenStorage(string.Empty, new TextRange(0, 0), TokenWordType.Unknown);

            var typeToken = preCursorTokensCount > 2 ? ppclts[preCursorTokensCount - 2] : blank;
            var parentTypeToken = preCursorTokensCount > 3 ? ppclts[preCursorTokensCount - 3] : blank;
            var greatgrandTypeToken = preCursorTokensCount > 4 ? ppclts[preCursorTokensCount - 4] : blank;

            var typeString = typeToken.WordType == TokenWordType.Keyword ? typeToken.Text : string.Empty;
            var parentTypeString = parentTypeToken.WordType == TokenWordType.Keyword ? parentTypeToken.Text : string.Empty;
            var greatgrandTypeString = greatgrandTypeToken.WordType == TokenWordType.Keyword ? greatgrandTypeToken.Text : string.Empty;

            // The keyword right before "::" chooses the list on its own, e.g. "ON SCHEMA::" lists
            // schemas; the later checks compare the two or three keywords in front of it.
            if (string.Equals(typeString, "OBJECT", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.Objects);
                return true;
            }

            if (string.Equals(typeString, "SCHEMA", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.Schemas);
                return true;
            }

            if (string.Equals(typeString, "ASSEMBLY", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.Assemblies);
                return true;
            }

            if (string.Equals(typeString, "TYPE", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.DataTypes);
                return true;
            }

            if (string.Equals(typeString, "CONTRACT", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.ServiceContracts);
                return true;
            }

            if (string.Equals(typeString, "SERVICE", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.Services);
                return true;
            }

            if (string.Equals(typeString, "CERTIFICATE", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.Certificates);
                return true;
            }

            if (string.Equals(typeString, "ROUTE", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.Routes);
                return true;
            }

            if (string.Equals(parentTypeString, "MESSAGE", StringComparison.OrdinalIgnoreCase) 
                && string.Equals(typeString, "TYPE", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.ServiceMessageTypes);
                return true;
            }

            if (string.Equals(parentTypeString, "FULLTEXT", StringComparison.OrdinalIgnoreCase) 
                && string.Equals(typeString, "CATALOG", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.FullTextCatalogs);
                return true;
            }

            if (string.Equals(parentTypeString, "SYMMETRIC", StringComparison.OrdinalIgnoreCase) 
                && string.Equals(typeString, "KEY", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.SymmetricKeys);
                return true;
            }

            if (string.Equals(parentTypeString, "ASYMMETRIC", StringComparison.OrdinalIgnoreCase)
                && string.Equals(typeString, "KEY", StringComparison.OrdinalIgnoreCase)){
                _seedMemberListFor(sqlEditor, CodeCompletionListType.AsymmetricKeys);
                return true;
            }

            if (string.Equals(parentTypeString, "FULLTEXT", StringComparison.OrdinalIgnoreCase) 
                && string.Equals(typeString, "STOPLIST", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.FullTextStopLists);
                return true;
            }

            if (string.Equals(greatgrandTypeString, "XML", StringComparison.OrdinalIgnoreCase) 
                && string.Equals(parentTypeString, "SCHEMA", StringComparison.OrdinalIgnoreCase) 
                && string.Equals(typeString, "COLLECTION", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.XmlSchemaCollections);
                return true;
            }

            if (string.Equals(greatgrandTypeString, "REMOTE", StringComparison.OrdinalIgnoreCase) 
                && string.Equals(parentTypeString, "SERVICE", StringComparison.OrdinalIgnoreCase) 
                && string.Equals(typeString, "BINDING", StringComparison.OrdinalIgnoreCase)) {
                _seedMemberListFor(sqlEditor, CodeCompletionListType.RemoteServiceBindings);
                return true;
            }

            // False lets the caller fall back to the system function list.
            return false;
        }

        private void _seedMemberListFor(
                ISqlEditor sqlEditor,
                IEnumerable<CodeCompletionListType> listTypes,
                IList<StaticCodeCompletionListEntity> staticEntities,
                RecursiveTokenStore rts) {

            // A null list of types adds nothing; entries are appended in the given order, so the
            // caller clears the list first.
            if (listTypes == null) {
                return;
            }

            foreach (var listType in listTypes) {
                _memberListEntries.AddRange(_getMemberListItems(sqlEditor, listType, staticEntities, rts, false));
            }
        }

        /// <summary>
        /// No static entities and no token store are passed, so a token-store based list type
        /// (value below 100) yields no items here.
        /// </summary>
        private void _seedMemberListFor(ISqlEditor sqlEditor, CodeCompletionListType listType) {
            _memberListEntries.AddRange(_getMemberListItems(sqlEditor, listType, null, null, false));
        }

        /// <summary>
        /// Triggered by hitting ':' keypress.  
        /// Use case is usually writing a static reference to assembly methods
        /// </summary>
        /// <param name="sqlEditor">the active editor</param>
        /// <param name="dataTypeToken">the declaration text</param>
        private void _handleStaticIdentifierMemberList(ISqlEditor sqlEditor, TokenStorage dataTypeToken) {
            // Requires CLR member reflection to be enabled and text of at least three characters
            // ending in "::"; e.g. "MyType::" is looked up as "MyType".
            if (dataTypeToken == null) {
                return;
            }

            if (!sqlEditor.OptionsProvider.CompletionOptions.UseClrMemberReflection) {
                return;
            }

            string cursorTokenText = dataTypeToken.Text;

            if (cursorTokenText.Length < 3) {
                return;
            }

            if (!cursorTokenText.EndsWith("::", StringComparison.OrdinalIgnoreCase)) {
                return;
            }

            cursorTokenText = cursorTokenText.Substring(0, cursorTokenText.Length - 2);
            var entry = sqlEditor.Broker.GetTypeEntryForIdentifier(cursorTokenText);
            var assemblyType = entry as SysAssemblyType;
            // Only a CLR assembly type produces a list, and only its static members are shown.
            if (assemblyType != null) {
                _seedMemberListForAssemblyType(sqlEditor, assemblyType, staticMemberDisplay: true);
            }
        }

        /// <summary>
        /// positions us to extend the variable autolist where appropriate
        /// </summary>
        /// <param name="sqlEditor">current sql editor</param> 
        private void _handleVariableList(ISqlEditor sqlEditor) {
            var rts = sqlEditor.TokenStoreProvider.GetTokenStore(sqlEditor.CaretOffset);

            if (rts == null) {
                return;
            }

            var preCursorTokens = rts.PreCursorLevelTokens(sqlEditor.CaretOffset);

            bool testInsertable = false;
            bool showIt = false;

            // With more than one pre-cursor token, a statement starting with DECLARE, CREATE or
            // ALTER gets no variable list; with one token the list is shown, and with none nothing
            // is shown.
            if (preCursorTokens.Count > 1) {
                TokenStorage headToken = preCursorTokens[0];
                showIt = !(
                             string.Equals(headToken.Text, "DECLARE", StringComparison.OrdinalIgnoreCase)
                             || string.Equals(headToken.Text, "CREATE", StringComparison.OrdinalIgnoreCase)
                             || string.Equals(headToken.Text, "ALTER", StringComparison.OrdinalIgnoreCase)
                         );
                if (showIt) {
                    // The token before the variable being typed decides whether only insertable
                    // variables qualify.
                    string prevToken = preCursorTokens[preCursorTokens.Count - 2].Text;
                    if (string.Equals(prevToken, "INTO", StringComparison.OrdinalIgnoreCase) 
                        || string.Equals(prevToken, "INSERT", StringComparison.OrdinalIgnoreCase)) {
                        testInsertable = true;
                    }
                }
            } else {
                showIt = true;
            }

            if (showIt && preCursorTokens.Count > 0) {
                var cursorToken = preCursorTokens[preCursorTokens.Count - 1];
                // The whole variable token is the replacement range, so choosing an item replaces
                // the "@..." text already typed.
                _replacementRange = cursorToken.Range;

                _memberListEntries.Clear();

                if (testInsertable) {
                    _memberListEntries.AddRange(
                            _getMemberListItems(
                                    sqlEditor,
                                    CodeCompletionListType.InsertableVariables,
                                    null,
                                    rts,
                                    false
                                )
                        );
                } else if (cursorToken.Text.StartsWith("@@", StringComparison.OrdinalIgnoreCase)) {
                    _seedSystemFunctionVariables(sqlEditor);
                } else {
                    _seedVariables(sqlEditor);
                }
            }
        }

        /// <summary>
        /// get memeberlist items for a particular listtype
        /// </summary>
        /// <param name="sqlEditor">the sql editor</param>
        /// <param name="listType">the list type being requested</param>
        /// <param name="staticEntities">tne static entities to use</param>
        /// <param name="rts">the live tokens</param>
        /// <param name="forceNonQualified">indicates whether or not we need to absolutely NOT qualify any names</param>
        private static IEnumerable<ISqlCompletionItem> _getMemberListItems(
                ISqlEditor sqlEditor,
                CodeCompletionListType listType,
                IEnumerable<StaticCodeCompletionListEntity> staticEntities,
                RecursiveTokenStore rts,
                bool forceNonQualified) {

            // Static list types are built from the dictionary's static entities with the keyword
            // image; a null entity list yields no items.
            if (listType == CodeCompletionListType.Static) {
                var entities = new List<IntelliPromptMemberListItem>();
                if (staticEntities != null) {
                    var iKeyword = SqlImageHelper.GetImageIndex(TokenWordType.Keyword);
                    foreach (var kw in staticEntities) {
                        // An entity with inserted or after-cursor text becomes an item that
                        // inserts InsertedText (or ListText when empty) before the caret and
                        // AfterCursorText after it.
                        if (!string.IsNullOrEmpty(kw.InsertedText) || !string.IsNullOrEmpty(kw.AfterCursorText)) {
                            entities.Add(
                                    new IntelliPromptMemberListItem(
                                            kw.ListText,
                                            iKeyword,
                                            string.Empty,
                                            string.IsNullOrEmpty(kw.InsertedText) ? kw.ListText : kw.InsertedText,
                                            string.IsNullOrEmpty(kw.AfterCursorText) ? string.Empty : kw.AfterCursorText
                                        ));;
                        } else {
                            entities.Add(new IntelliPromptMemberListItem(kw.ListText, iKeyword));
                        }
                    }
                }

                return entities;
            }

            // Other list types are routed by numeric value: 10000 and above to the static
            // provider, 100 to 9999 to the broker, below 100 to the token-store provider; e.g. a
            // value of 150 is served by the broker.
            var listTypeIntegerValue = (int)listType;

            if (listTypeIntegerValue >= 10000) {
                return StaticMemberListItemProvider.GetItemsFor(listType, sqlEditor.BatchSeparator);
            } else if (listTypeIntegerValue >= 100) {
                // Without a broker the broker range yields no items; forceNonQualified is passed
                // only to the broker.
                return sqlEditor.Broker != null ?
                    sqlEditor.Broker.GetItemsFor(listType, forceNonQualified) :
                    Enumerable.Empty<ISqlCompletionItem>();
            } else if (rts != null) {
                // Token-store types need a store; with a null one the empty result below is
                // returned.
                return DynamicMemberListItemProvider.GetItemsFor(listType, rts, sqlEditor);
            }

            return Enumerable.Empty<ISqlCompletionItem>();
        }

        private void _seedSystemFunctionVariables(ISqlEditor sqlEditor) {
            _memberListEntries.AddRange(StaticMemberListItemProvider.GetItemsFor(CodeCompletionListType.SystemVariableFunctions, sqlEditor.BatchSeparator));
        }

        /// <summary>
        /// Triggered by hitting '.' after a variable.
        /// Lists the columns of a table variable or the members of a CLR typed variable
        /// </summary>
        /// <param name="sqlEditor">the active editor</param>
        /// <param name="variableToken">the variable token including the trailing '.'</param>
        private void _handleVariableMemberList(ISqlEditor sqlEditor, TokenStorage variableToken) {
            if (variableToken == null) {
                return;
            }

            string variableText = variableToken.Text;

            // The token includes the trailing dot, so at least a name and a dot are needed; e.g.
            // "@t." is looked up as "@t".
            if (variableText.Length < 2) {
                return;
            }

            string variableName = variableText.Substring(0, variableText.Length - 1);
            // The declaration is looked up as seen from the caret position.
            var declaration = VariableFinder.FindVariable(sqlEditor, variableName, sqlEditor.CaretOffset);
            if (declaration == null) {
                return;
            }

            // A table variable lists its columns; each tooltip is the shared "Column" heading
            // followed by one line with that column's delimited name and type.
            var tabularEntity = declaration as TabularEntity;
            if (tabularEntity != null) {
                var tip = new StringBuilder(64);
                var iColumn = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.Column);
                tip.Append(IntelliPromptCache.Image(iColumn)).Append(" ").Append(IntelliPromptCache.Heading("Column", false));
                var tipHeading = tip.ToString();

                foreach (var column in tabularEntity.Columns) {
                    var colName = column.Name;

                    tip.Append("<br/>")
                        .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
                        .Append(colName.DelimitSqlIdentifier())
                        .Append(" ")
                        .Append(IntelliPromptCache.TypeDescription(column.TypeName));

                    // The displayed text is the raw column name, while the inserted text is
                    // delimited according to the OnlyDelimitWhenNecessary option.
                    _memberListEntries.Add(
                            new IntelliPromptMemberListItem(
                                    colName,
                                    iColumn,
                                    tip.ToString(),
                                    colName.DelimitSqlIdentifier(sqlEditor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary),
                                    string.Empty
                                ));

                    // The builder is reset to the heading after each column so each tooltip
                    // describes only its own column.
                    tip.Length = 0;
                    tip.Append(tipHeading);
                }
            } else if (sqlEditor.OptionsProvider.CompletionOptions.UseClrMemberReflection) {
                var typedEntity = declaration as ITypedEntity;
                if (typedEntity != null) {
                    var assemblyType = typedEntity.Type as SysAssemblyType;
                    if (assemblyType != null) {
                        _seedMemberListForAssemblyType(sqlEditor, assemblyType, false);
                    }
                }
            }
        }

        private void _handleIdentifierMemberList(ISqlEditor sqlEditor, string sourceText, RecursiveTokenStore tokenStore) {
            var sourceTextLength = sourceText.Length;
            // A trailing dot is removed before splitting, except when the text is the dot alone.
            if (sourceText.EndsWith(".", StringComparison.OrdinalIgnoreCase) && sourceTextLength > 1) {
                sourceText = sourceText.Substring(0, sourceTextLength - 1);
            }

            var identifierParts = sourceText.SplitToSqlIdentifierParts();
            var identifierPartsCount = identifierParts.Length;

            // The part count sets how the parts map to server, database, schema, table and column;
            // within each case the resolvers are tried in order and the first that returns true
            // ends the search.
            switch (identifierPartsCount) {
                // A single name is tried as an unqualified column of an accessible data store,
                // then as an alias or data store, table, schema, database, linked server and
                // finally assembly, so an alias wins over a table of the same name.
                case 1:
                    var fiVal = identifierParts[0];

                    if (_handleIdentifierListForDataStoreColumn(sqlEditor, string.Empty, fiVal, tokenStore)) {
                        break;
                    }

                    if (_handleIdentifierListForDataStore(sqlEditor, fiVal, tokenStore)) {
                        break;
                    }

                    if (_handleIdentifierListForTable(sqlEditor, string.Empty, string.Empty, string.Empty, fiVal)) {
                        break;
                    }

                    if (_handleIdentifierListForSchema(sqlEditor, string.Empty, string.Empty, fiVal, tokenStore)) {
                        break;
                    }

                    if (_handleIdentifierListForDatabase(sqlEditor, string.Empty, fiVal)) {
                        break;
                    }

                    if (_handleIdentifierListForServer(sqlEditor, fiVal)) {
                        break;
                    }

                    _handleIdentifierListForAssembly(sqlEditor, fiVal);
                    break;

                // Two parts, e.g. "dbo.Orders": a column "Orders" of data store "dbo", a column of
                // table "dbo", table "Orders" in schema "dbo", class "Orders" of assembly "dbo",
                // schema "Orders" in database "dbo", then database "Orders" on server "dbo".
                case 2:
                    var siValOne = identifierParts[0];
                    var siValTwo = identifierParts[1];

                    if (_handleIdentifierListForDataStoreColumn(sqlEditor, siValOne, siValTwo, tokenStore)) {
                        break;
                    }

                    if (_handleIdentifierListForTableColumn(sqlEditor, string.Empty, string.Empty, string.Empty, siValOne, siValTwo)) {
                        break;
                    }

                    if (_handleIdentifierListForTable(sqlEditor, string.Empty, string.Empty, siValOne, siValTwo)) {
                        break;
                    }

                    if (_handleIdentifierListForAssemblyClass(sqlEditor, siValOne, siValTwo)) {
                        break;
                    }

                    if (_handleIdentifierListForSchema(sqlEditor, string.Empty, siValOne, siValTwo, tokenStore)) {
                        break;
                    }

                    _handleIdentifierListForDatabase(sqlEditor, siValOne, siValTwo);
                    break;

                // Three parts are read first as schema.table.column, then database.schema.table,
                // then server.database.schema.
                case 3:
                    var thirdVal = identifierParts[0];
                    var secondVal = identifierParts[1];
                    var firstVal = identifierParts[2];

                    if (_handleIdentifierListForTableColumn(sqlEditor, string.Empty, string.Empty, thirdVal, secondVal, firstVal)) {
                        break;
                    }

                    if (_handleIdentifierListForTable(sqlEditor, string.Empty, thirdVal, secondVal, firstVal)) {
                        break;
                    }

                    _handleIdentifierListForSchema(sqlEditor, thirdVal, secondVal, firstVal, tokenStore);
                    break;

                // Four parts are read as database.schema.table.column, then
                // server.database.schema.table.
                case 4:
                    var serverVal = identifierParts[0];
                    var catalogVal = identifierParts[1];
                    var schemaVal = identifierParts[2];
                    var tableVal = identifierParts[3];

                    if (_handleIdentifierListForTableColumn(sqlEditor, string.Empty, serverVal, catalogVal, schemaVal, tableVal)) {
                        break;
                    }

                    _handleIdentifierListForTable(sqlEditor, serverVal, catalogVal, schemaVal, tableVal);
                    break;

                // Five parts can only be server.database.schema.table.column.
                case 5:
                    _handleIdentifierListForTableColumn(
                        sqlEditor,
                        identifierParts[0],
                        identifierParts[1],
                        identifierParts[2],
                        identifierParts[3],
                        identifierParts[4]);
                    break;

                // Zero parts, or more than five, produce no list.
                default:
                    return;
            }
        }
        /// <summary>
        /// Replaces the list with the data store's columns; the tooltip is built from the column
        /// and the data store's insertable name, and a null data store leaves the list empty.
        /// </summary>
        private void _seedMemberListForDataStore(ISqlEditor sqlEditor, DataStore ds) {
            _memberListEntries.Clear();

            if (ds != null) {
                var iColumn = SqlImageHelper.GetImageIndex(DatabaseObjectSubClass.Column);

                foreach (var column in ds.Columns) {
                    var colName = column.ColumnName;

                    _memberListEntries.Add(
                            new IntelliPromptMemberListItem(
                                    colName,
                                    iColumn,
                                    column.ColumnTip(sqlEditor, ds.InsertableName(false)),
                                    colName.DelimitSqlIdentifier(sqlEditor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary),
                                    string.Empty
                                ));
                }
            }
        }

        private void _seedMemberListForDatabase(ISqlEditor sqlEditor, SchemaContainer container) {
            _memberListEntries.Clear();

            if (container != null) {
                // With caching on, the broker's cached schema items are filtered to those owned by
                // this container; otherwise the container's schemas are read directly, and in both
                // cases the non-qualified items are used.
                if (sqlEditor.OptionsProvider.CompletionOptions.CachingEnabled) {
                    var schemaEntities = sqlEditor.Broker.GetItemsFor(CodeCompletionListType.Schemas, true);
                    foreach (var entItem in schemaEntities) {
                        var schemaEntry = entItem.Tag as SysEntry;
                        if (schemaEntry?.Container == container) {
                            var cachedItem = IntelliPromptCache.GetIntelliPromptCacheForEntry(schemaEntry, sqlEditor.Broker);
                            if (cachedItem != null) {
                                _memberListEntries.Add(cachedItem.NonQualifiedMemberListItem);
                            }
                        }
                    }
                } else {
                    foreach (var schema in container.Schemas) {
                        var icache = IntelliPromptCache.GetIntelliPromptCacheForEntry(schema, sqlEditor.Broker);
                        if (icache != null) {
                            _memberListEntries.Add(icache.NonQualifiedMemberListItem);
                        }
                    }
                }
            }
        }

        private void _seedMemberListForServer(ISqlEditor sqlEditor, SchemaContainer sc) {
            _memberListEntries.Clear();

            if (sc != null) {
                // Lists the container's databases with their non-qualified names, after clearing
                // the list.
                foreach (var database in sc.Databases) {
                    var icache = IntelliPromptCache.GetIntelliPromptCacheForEntry(database, sqlEditor.Broker);
                    if (icache != null) {
                        _memberListEntries.Add(icache.NonQualifiedMemberListItem);
                    }
                }
            }
        }

        /// <summary>
        /// Does not clear the list: the caller clears once and calls this for each matched list
        /// type, so the results accumulate.
        /// </summary>
        private void _seedMemberListForSchema(ISqlEditor sqlEditor, SysSchema ss, CodeCompletionListType targetTypeRestriction, RecursiveTokenStore rts) {
            if (ss != null) {
                var schemaId = ss.SchemaID;
                var listTypeInteger = (int)targetTypeRestriction;

                // Static list types carry no schema objects, so they add nothing here.
                if (listTypeInteger >= 10000) {
                    return;
                }

                // Broker items (non-qualified) are kept when they belong to the schema's
                // container, judged by the resolvable object's container for resolved entries, and
                // when the entry or its parent object has the schema's ID.
                if (listTypeInteger >= 100) {
                    if (sqlEditor.Broker != null) {
                        var subItems = sqlEditor.Broker.GetItemsFor(targetTypeRestriction, true);
                        foreach (var ncitem in subItems) {
                            var sysEnt = ncitem.Tag as SysEntry;
                            if (sysEnt != null) {
                                var rslObj = sysEnt as IResolvedObject;
                                if (rslObj != null ? rslObj.ResolvableObject.Container == ss.Container : sysEnt.Container == ss.Container) {

                                    if (sysEnt.ObjectSchemaId == schemaId) {
                                        _memberListEntries.Add(ncitem);
                                    } else {
                                        SysEntry pEnt = sysEnt.ParentObject;

                                        if (pEnt != null && pEnt.ObjectSchemaId == schemaId) {
                                            _memberListEntries.Add(ncitem);
                                        }
                                    }
                                }
                            }
                        }
                    }
                } else {
                    // Token-store list types are filtered with the same container and schema-ID
                    // rules.
                    foreach (var item in DynamicMemberListItemProvider.GetItemsFor(targetTypeRestriction, rts, sqlEditor, true)) {
                        var sysEnt = item.Tag as SysEntry;
                        if (sysEnt != null) {
                            var rslObj = sysEnt as IResolvedObject;
                            if (rslObj != null ? rslObj.ResolvableObject.Container == ss.Container : sysEnt.Container == ss.Container) {
                                if (sysEnt.ObjectSchemaId == schemaId) {
                                    _memberListEntries.Add(item);
                                } else {
                                    var pEnt = sysEnt.ParentObject;

                                    if (pEnt != null && pEnt.ObjectSchemaId == schemaId) {
                                        _memberListEntries.Add(item);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Used when no list type matched: every member of the schema is listed by its
        /// non-qualified name.
        /// </summary>
        private void _seedMemberListForSchema(ISqlEditor sqlEditor, SysSchema ss) {
            _memberListEntries.Clear();

            if (ss != null) {
                foreach (var sysEntry in ss.Members) {
                    var icache = IntelliPromptCache.GetIntelliPromptCacheForEntry(sysEntry, sqlEditor.Broker);

                    if (icache != null) {
                        _memberListEntries.Add(icache.NonQualifiedMemberListItem);
                    }
                }
            }
        }

        private void _seedMemberListForSysColumn(ISqlEditor sqlEditor, SysColumn sc) {
            _memberListEntries.Clear();

            // The list is cleared before the option check, so with reflection disabled the result
            // is an empty list.
            if (!sqlEditor.OptionsProvider.CompletionOptions.UseClrMemberReflection) {
                return;
            }

            if (sc != null) 
            {
                // The column's user type ID is resolved in the column's own container; only CLR
                // assembly types produce a list of instance members.
                var typeEntry = 
                    sc.Container.GetClassedObject(
                        DatabaseObjectClass.Type, 
                        sc.UserTypeID) as SysAssemblyType;

                if (typeEntry != null)
                {
                    _seedMemberListForAssemblyType(sqlEditor, typeEntry, false);
                }
            }
        }

        private void _seedMemberListForIDataStorageObject(ISqlEditor sqlEditor, ITabularObject idso) {
            _memberListEntries.Clear();

            if (idso != null) {
                // Lists the columns of a table-like object by their non-qualified names, after
                // clearing the list.
                foreach (var column in idso.Columns) {
                    var icache = IntelliPromptCache.GetIntelliPromptCacheForEntry(column, sqlEditor.Broker);

                    if (icache != null) {
                        _memberListEntries.Add(icache.NonQualifiedMemberListItem);
                    }
                }
            }
        }

        private void _seedMemberListForAssembly(ISqlEditor sqlEditor, SysAssembly sa) {
            _memberListEntries.Clear();

            // Cleared before the option check, so disabling reflection leaves an empty list; each
            // class of the assembly becomes one item.
            if (!sqlEditor.OptionsProvider.CompletionOptions.UseClrMemberReflection) {
                return;
            }

            foreach (var ssClass in sa.Classes) {
                var mlitm = IntelliPromptCache.GetIntelliPromptMemberListItemForAssemblyClass(ssClass);

                if (mlitm != null) {
                    _memberListEntries.Add(mlitm);
                }
            }
        }

        private void _seedMemberListForAssemblyClass(ISqlEditor sqlEditor, SysAssemblyClass sac) {
            _memberListEntries.Clear();

            if (!sqlEditor.OptionsProvider.CompletionOptions.UseClrMemberReflection) {
                return;
            }

            // The first pass counts static methods per name (the dictionary's default string
            // comparer is case-sensitive), so overloads can be shown as one entry.
            var dupMethCounts = new Dictionary<string, int>();
            foreach (var meth in sac.Methods) {
                if (meth.IsStatic) {
                    if (dupMethCounts.ContainsKey(meth.Name)) {
                        dupMethCounts[meth.Name] = dupMethCounts[meth.Name] + 1;
                    } else {
                        dupMethCounts.Add(meth.Name, 1);
                    }
                }
            }

            // The second pass emits one item per name carrying its overload count, then sets the
            // count to 0 so later overloads are skipped; e.g. three Parse overloads give one item
            // with count 3.
            foreach (var meth in sac.Methods) {
                if (meth.IsStatic && dupMethCounts.ContainsKey(meth.Name) && dupMethCounts[meth.Name] != 0) {
                    var mlitm = IntelliPromptCache.GetIntelliPromptMemberListItemForAssemblyClassMethod(meth, dupMethCounts[meth.Name], sqlEditor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary);

                    if (mlitm != null) {
                        _memberListEntries.Add(mlitm);
                    }

                    dupMethCounts[meth.Name] = 0;
                }
            }
        }

        private void _seedMemberListForAssemblyType(ISqlEditor sqlEditor, SysAssemblyType assemblyType, bool staticMemberDisplay) {
            _memberListEntries.Clear();

            if (!sqlEditor.OptionsProvider.CompletionOptions.UseClrMemberReflection) {
                return;
            }

            // Same two-pass overload grouping as for classes, but only methods whose static flag
            // equals staticMemberDisplay are counted and shown.
            var dupMethCounts = new Dictionary<string, int>();
            foreach (var meth in assemblyType.Methods) {
                if (meth.IsStatic == staticMemberDisplay) {
                    if (dupMethCounts.ContainsKey(meth.Name)) {
                        dupMethCounts[meth.Name] = dupMethCounts[meth.Name] + 1;
                    } else {
                        dupMethCounts.Add(meth.Name, 1);
                    }
                }
            }

            foreach (var meth in assemblyType.Methods) {
                if (meth.IsStatic == staticMemberDisplay && dupMethCounts.ContainsKey(meth.Name) && dupMethCounts[meth.Name] != 0) {

                    var mlitm = IntelliPromptCache.GetIntelliPromptMemberListItemForAssemblyTypeMethod(meth, dupMethCounts[meth.Name], sqlEditor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary);

                    if (mlitm != null) {
                        _memberListEntries.Add(mlitm);
                    }
                    dupMethCounts[meth.Name] = 0;
                }
            }

            // Properties with the matching static flag are added one by one, with no grouping.
            foreach (var prop in assemblyType.Properties) {
                if (prop.IsStatic == staticMemberDisplay) {
                    var mlitm = IntelliPromptCache.GetIntelliPromptMemberListItemForAssemblyTypeProperty(prop, sqlEditor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary);
                    if (mlitm != null) {
                        _memberListEntries.Add(mlitm);
                    }
                }
            }
        }

        /// <summary>
        /// Needs reflection enabled and a primary container; an assembly matching the identifier
        /// lists its classes.
        /// </summary>
        private bool _handleIdentifierListForAssembly(ISqlEditor sqlEditor, string text) {
            if (!sqlEditor.OptionsProvider.CompletionOptions.UseClrMemberReflection) {
                return false;
            }

            if (sqlEditor.Broker.PrimaryContainer != null) {
                var assembly = sqlEditor.Broker.GetSysAssemblyForIdentifier(text);
                if (assembly != null) {
                    _seedMemberListForAssembly(sqlEditor, assembly);
                    return true;
                }
            }

            return false;
        }
        /// <summary>
        /// The first class whose name matches (case-insensitive) lists its static methods.
        /// </summary>
        private bool _handleIdentifierListForAssemblyClass(ISqlEditor sqlEditor, string assembly, string className) {
            if (!sqlEditor.OptionsProvider.CompletionOptions.UseClrMemberReflection) {
                return false;
            }

            if (sqlEditor.Broker.PrimaryContainer != null) {
                var assemblyEntry = sqlEditor.Broker.GetSysAssemblyForIdentifier(assembly);
                if (assemblyEntry != null) {
                    foreach (var ssClass in assemblyEntry.Classes) {
                        if (string.Equals(ssClass.Name, className, StringComparison.OrdinalIgnoreCase)) {
                            _seedMemberListForAssemblyClass(sqlEditor, ssClass);
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        private bool _handleIdentifierListForDataStore(ISqlEditor sqlEditor, string dataStoreName, RecursiveTokenStore tokenStore) {
            // The first data store visible at the cursor whose simple name matches
            // (case-insensitive) lists its columns.
            foreach (var ds in tokenStore.CursorAccessibleDataStores) {
                if (string.Equals(ds.SimpleName, dataStoreName, StringComparison.OrdinalIgnoreCase)) {
                    _seedMemberListForDataStore(sqlEditor, ds);
                    return true;
                }
            }

            return false;
        }

        private bool _handleIdentifierListForDatabase(ISqlEditor sqlEditor, string serverName, string databaseName) {
            var database = sqlEditor.Broker.GetContainerForServerAndDatabase(serverName, databaseName);
            if (database == null) {
                // When the database is not loaded and auto-loading is enabled, its contents are
                // requested and the list is rebuilt by the callback; true is returned at once so
                // no further resolvers run, and no list opens until then.
                if (sqlEditor.OptionsProvider.CompletionOptions.AutoLoadDatabaseContents) {
                    var dataSource = sqlEditor.Broker.GetServerDataSourceForDatabase(databaseName);
                    if (!string.IsNullOrEmpty(dataSource)) {
                        sqlEditor.Broker.ExtendSchemaCoverage(dataSource, databaseName, () => _handleMemberListAfterLoading(sqlEditor));
                        return true;
                    }
                }
            } else {
                _seedMemberListForDatabase(sqlEditor, database);
                return true;
            }

            return false;
        }

        private bool _handleIdentifierListForServer(ISqlEditor sqlEditor, string serverName) {
            var server = sqlEditor.Broker.GetContainerForServer(serverName);
            if (server == null) {
                // Same deferred loading for a linked server, using its data source and an empty
                // database name.
                if (sqlEditor.OptionsProvider.CompletionOptions.AutoLoadLinkedServerContents) {
                    var sysLinkedServer = sqlEditor.Broker.GetServer(serverName);
                    if (sysLinkedServer != null) {
                        sqlEditor.Broker.ExtendSchemaCoverage(sysLinkedServer.DataSource, string.Empty, () => _handleMemberListAfterLoading(sqlEditor));
                        return true;
                    }
                }
            } else {
                _seedMemberListForServer(sqlEditor, server);
                return true;
            }

            return false;
        }

        private bool _handleIdentifierListForSchema(ISqlEditor sqlEditor, string serverName, string databaseName, string schemaName, RecursiveTokenStore rts) {
            var schema = sqlEditor.Broker.GetSchema(serverName, databaseName, schemaName);
            if (schema == null) {
                return false;
            }

            // The pre-cursor pattern string decides which object kinds of the schema fit the
            // context.
            var preCursorTokens = rts.PreCursorLevelTokens(sqlEditor.CaretOffset);
            var regexValue = preCursorTokens.RegexMatchingString;

            IList<CodeCompletionListType> listTypes = null;

            if (regexValue.Length > 0) {
                // A trailing "ID" is removed from a pattern longer than two characters before
                // matching; e.g. "XID" is matched as "X".
                if (regexValue.EndsWith("ID", StringComparison.OrdinalIgnoreCase) && regexValue.Length > 2) {
                    regexValue = regexValue.Substring(0, regexValue.Length - 2);
                }

                listTypes = DictionaryStore.Instance.CompletionDictionary.GetMatchFor(
                                        regexValue,
                                        preCursorTokens.ParentType,
                                        out _
                                    );
            }

            // A non-null result (even an empty one) restricts the list to the matched types, and
            // an empty one leaves no entries; only null falls back to every schema member.
            if (listTypes != null) {
                _memberListEntries.Clear();

                foreach (var listType in listTypes) {
                    _seedMemberListForSchema(sqlEditor, schema, listType, rts);
                }
            } else {
                _seedMemberListForSchema(sqlEditor, schema);
            }

            // Returns true whenever the schema exists, even with no entries, which ends the search
            // for other meanings of the name.
            return true;
        }

        private bool _handleIdentifierListForTableColumn(ISqlEditor sqlEditor, string serverName, string databaseName, string schemaName, string tableName, string columnName) {
            // Every object matching the name is checked; the first storage object with a column of
            // that name (case-insensitive) ends the search, even when the column's type gives no
            // members.
            var dbObjs = sqlEditor.Broker.GetEntryListForIdentifier(serverName, databaseName, schemaName, tableName);
            if (dbObjs != null) {
                foreach (var dbObj in dbObjs) {
                    var dso = dbObj as IDataStorageObject;
                    if (dso != null) {
                        foreach (var column in dso.Columns) {
                            if (string.Equals(column.Name, columnName, StringComparison.OrdinalIgnoreCase)) {
                                _seedMemberListForSysColumn(sqlEditor, column);
                                return true;
                            }
                        }
                    }
                }
            }

            return false;
        }

        private bool _handleIdentifierListForTable(ISqlEditor sqlEditor, string serverName, string databaseName, string schemaName, string tableName) {
            // The first matching object that stores data lists its columns; other matches are
            // ignored.
            var dataSources = sqlEditor.Broker.GetEntryListForIdentifier(serverName, databaseName, schemaName, tableName);

            if (dataSources != null) {
                foreach (var dataSource in dataSources) {
                    var dso = dataSource as IDataStorageObject;
                    if (dso != null) {
                        _seedMemberListForIDataStorageObject(sqlEditor, dso);
                        return true;
                    }
                }
            }
            return false;
        }

        private bool _handleIdentifierListForDataStoreColumn(ISqlEditor sqlEditor, string dataStoreName, string columnName, RecursiveTokenStore tokenStore) {
            foreach (var ds in tokenStore.CursorAccessibleDataStores) {
                // Data stores are matched on the name plus ".*"; for a one-part name the name is
                // empty, giving ".*".
                if (ds.IdentifierApplies(dataStoreName + ".*")) {
                    foreach (var column in ds.Columns) {
                        if (string.Equals(column.ColumnName, columnName, StringComparison.OrdinalIgnoreCase)) {
                            // An ambiguous column offers nothing; otherwise the first column
                            // source supplies either a catalog column or, failing that, a type
                            // name resolved through the broker.
                            if (!column.IsAmbiguous) {
                                DataStoreColumnSource columnSource = null;

                                if (column.ColumnSources.Count > 0) {
                                    columnSource = column.ColumnSources[0];
                                }

                                if (columnSource != null) {
                                    var sysColumn = columnSource.ColumnEntry;
                                    if (sysColumn != null) {
                                        _seedMemberListForSysColumn(sqlEditor, sysColumn);
                                        return true;
                                    }

                                    var type = sqlEditor.Broker.GetTypeEntryForIdentifier(columnSource.TypeName) as SysAssemblyType;
                                    if (type != null) {
                                        _seedMemberListForAssemblyType(sqlEditor, type, false);
                                        return true;
                                    }
                                }
                            }

                            // A matching column that yields no list still returns false, so the
                            // caller moves on to the next resolver.
                            return false;
                        }
                    }

                    // Only the first data store that applies is searched; its columns decide the
                    // result.
                    break;
                }
            }

            return false;
        }
    }
}
