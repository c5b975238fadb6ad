/*
 * Decides when a SQL editor's parameter-info popup opens, moves, updates or closes, reacting to
 * typed text and caret movement. Text and selection notifications arrive through the two sink
 * interfaces and lead to RequestSession, _updateParameterInfoDisplay and _hideParameterInfo.
 * Lookup has two paths. The bracketed one inspects the token store at the caret's cursor level and
 * the sibling just before it, then dispatches by word type. The bracketless one,
 * _checkParamterInfoObject, scans the tokens before the cursor level for a programmable object
 * whose parameters are written without brackets. Every path ends by building overloads into a
 * SqlParameterInfoSession, and the current parameter is found by counting punctuation tokens
 * before the caret.
 */
using System.Collections.Generic;
using System.Linq;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Utility;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using GarbeNix.SqlEditor.Categorization;
using GarbeNix.SqlEditor.EditorServices;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;
using GarbeNix.SqlEditor.Tokenization;
using GarbeNix.SqlEditor.Tokenization.Entities;
using GarbeNix.SqlEditor.Tokenization.Stores;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using System.Text;
using System;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace GarbeNix.SqlEditor.IntelliPrompt.ParameterInfo
{
    /// <summary>
    /// Holds no per-session state: the open session is always fetched from the editor, so every
    /// handler works on whatever session the editor currently has.
    /// </summary>
    public sealed class SqlParameterInfoProvider : ParameterInfoProviderBase, IEditorDocumentTextChangeEventSink, IEditorViewSelectionChangeEventSink
    {
        /// <summary>
        /// Key the provider is registered under; the constructor passes it to the base class.
        /// </summary>
        internal static string KeyString = "GarbeNix.SqlParameterInfo";

        /// <summary>
        /// The Ordering places this provider after the one keyed "GarbeNix.SqlCompletion".
        /// </summary>
        public SqlParameterInfoProvider()
            : base(KeyString, new Ordering("GarbeNix.SqlCompletion", OrderPlacement.After))
        {
        }

        #region IEditorDocumentTextChangeEventSink Members

        void IEditorDocumentTextChangeEventSink.NotifyDocumentTextChanged(SyntaxEditor editor, EditorSnapshotChangedEventArgs e)
        {
            // Only the after-change notification matters here, because the handler reads the token
            // before the caret, which is only meaningful once the new text is in place.
            OnDocumentTextChanged(editor, e);
        }

        void IEditorDocumentTextChangeEventSink.NotifyDocumentTextChanging(SyntaxEditor editor, EditorSnapshotChangingEventArgs e)
        {
            // Nothing to do...
        }

        #endregion IEditorDocumentTextChangeEventSink Members

        #region IEditorViewSelectionChangeEventSink Members

        void IEditorViewSelectionChangeEventSink.NotifySelectionChanged(IEditorView view, EditorViewSelectionEventArgs e)
        {
            // Forwards to OnViewSelectionChanged, which acts only while a popup is open.
            OnViewSelectionChanged(view);
        }

        #endregion IEditorViewSelectionChangeEventSink Members

        #region OnDocumentTextChanged(SyntaxEditor, EditorSnapshotChangedEventArgs)

        /// <summary>
        /// Branches on the typed text. A comma updates the index of an already open session. "("
        /// after an interesting token requests a session. ")" after an interesting token requests
        /// one and hides the popup if none is found. Any other text, including a comma with no
        /// session open, tries the bracketless lookup, and only when no session exists.
        /// </summary>
        private void OnDocumentTextChanged(SyntaxEditor editor, EditorSnapshotChangedEventArgs e)
        {
            // Events already marked handled are left alone, so nothing runs twice for one edit.
            if (editor == null || e == null || e.Handled)
                return;

            string typedText = e.TypedText;
            var reader = editor.ActiveView.GetReader();
            // The reverse read returns the token just before the caret. The cast gives null for
            // tokens that are not SqlToken, which makes the "(" and ")" branches do nothing.
            var previousToken = (reader.ReadTokenReverse() as SqlToken);
            var sqlEditor = editor.GetEditor();

            // Without an editor or a primary container on its broker, there is nothing to resolve
            // names against, so all handling stops here.
            if (sqlEditor?.Broker.PrimaryContainer == null)
                return;

            sqlEditor.Attempt(() =>
            {
                var session = sqlEditor.IntelliPromptSession<SqlParameterInfoSession>();
                // A comma with no open session falls through to the last branch rather than being
                // ignored.
                if (typedText == "," && session != null) // Are we already showing parameter info?
                {
                    _updateParameterInfoDisplay(sqlEditor);
                }
                else if (typedText == "(")
                {
                    if (previousToken != null && InterestingTokenStream.IsInteresting(previousToken))
                        RequestSession(editor.ActiveView);
                }
                else if (typedText == ")")
                {
                    // Typing ")" can leave the current list. For example, in ABS(LEN(x) the
                    // request finds the outer call again, but after the last bracket nothing is
                    // found and the popup is hidden.
                    if (previousToken != null && InterestingTokenStream.IsInteresting(previousToken))
                        if (!RequestSession(editor.ActiveView)) 
                            _hideParameterInfo(sqlEditor);
                }
                else if (session == null)
                {
                    // This is the bracketless lookup, for objects whose parameter list is not
                    // enclosed in brackets, so typing an argument can open the popup without any
                    // "(".
                    session = _checkParamterInfoObject(sqlEditor, sqlEditor.TokenStoreProvider.GetTokenStore(sqlEditor.CaretOffset));
                    if (session != null)
                    {
                        // The session must be opened first, because _updateParameterInfoDisplay
                        // fetches the session from the editor and returns early unless it is open.
                        session.Open(sqlEditor.ActiveView, session.TextRange);
                        _updateParameterInfoDisplay(sqlEditor);
                    }
                }
            }, "handling parameter info");
        }

        #endregion OnDocumentTextChanged(SyntaxEditor, EditorSnapshotChangedEventArgs)

        #region OnViewSelectionChanged(IEditorView)

        /// <summary>
        /// Runs only while a popup is open in this view. It redoes both lookups at the new caret:
        /// finding nothing hides the popup, a different start offset hides it and requests a new
        /// one, and the same start offset just updates the current parameter. The re-found session
        /// is only used for comparison and is never opened.
        /// </summary>
        private void OnViewSelectionChanged(IEditorView view)
        {
            // Unlike the text handler, a null view here throws instead of returning.
            if (view == null)
                throw new ArgumentNullException("view");

            var editor = view.GetEditor();
            if (editor?.Broker.PrimaryContainer == null)
                return;

            editor.Attempt(() =>
            {
                var session = editor.IntelliPromptSession<SqlParameterInfoSession>();
                if (session != null && session.IsOpen) // Prevent it from searching for new parameter info while the parameter info window is showing...
                {
                    // Selection changes in another view of the same editor leave the popup
                    // untouched.
                    if (view != session.View)
                        return;

                    var newSession = _handleParameterInfo(editor) ??
                        _checkParamterInfoObject(editor, editor.TokenStoreProvider.GetTokenStore(editor.CaretOffset)); // Detect a different set of parameter info
                    if (newSession == null)
                    {
                        _hideParameterInfo(editor);
                        return;
                    }
                    // Comparing start offsets tells whether the caret moved into a different call.
                    // For example, moving from the outer call's arguments into a nested call's
                    // list changes the start offset.
                    if (newSession.TextRange.StartOffset != session.TextRange.StartOffset)
                    {
                        _hideParameterInfo(editor);
                        RequestSession(view);
                        return;
                    }

                    _updateParameterInfoDisplay(editor);
                }
            }, "handling parameter info");
        }

        #endregion OnViewSelectionChanged(IEditorView)

        /// <summary>
        /// Returns false without touching any session when the view is null or has no editor with a
        /// primary container.
        /// </summary>
        public override bool RequestSession(IEditorView view)
        {
            var editor = view != null ? view.GetEditor() : null;
            if (editor?.Broker.PrimaryContainer == null)
                return false;

            return editor.Attempt(() =>
            {
                // The bracketed lookup runs first, and the bracketless lookup runs only when it finds nothing.
                // The result reports whether either lookup found a session.
                var session = _handleParameterInfo(editor);
                if (session != null)
                {
                    // Opening before updating matters for the same reason as in the text handler:
                    // the update skips sessions that are not open.
                    session.Open(editor.ActiveView, session.TextRange);
                    _updateParameterInfoDisplay(editor);
                    return true;
                }

                session = _checkParamterInfoObject(editor, editor.TokenStoreProvider.GetTokenStore(editor.CaretOffset));
                if (session != null)
                {
                    session.Open(editor.ActiveView, session.TextRange);
                    _updateParameterInfoDisplay(editor);
                }

                return session != null;
            }, "handling parameter info");
        }

        /// <summary>
        /// Stores the new index on the session and reports whether a refresh is needed. For
        /// example, old null and new 0 gives true; old 1 and new 1 gives false; old 1 and new 2
        /// gives true.
        /// </summary>
        private static bool UpdateCurrentParameter(IParameterizedContentProvider session, int parameterIndex)
        {
            int? oldParameterIndex = session.ParameterIndex;
            session.ParameterIndex = parameterIndex;
            return ((oldParameterIndex != parameterIndex) || !(oldParameterIndex.HasValue));
        }

        /// <summary>
        /// Closes any open IParameterInfoSession the editor holds, not just one of this provider's
        /// type.
        /// </summary>
        private static void _hideParameterInfo(ISqlEditor editor)
        {
            var pws = editor.IntelliPromptSession<IParameterInfoSession>();
            if (pws != null)
                if (pws.IsOpen)
                    pws.Close(true);
        }

        /// <summary>
        /// Counts punctuation tokens that end at or before the caret to get a zero-based parameter
        /// index. For example, for "a , b , |" with the caret after the second comma the result is
        /// 2. The count stops at the first token ending past the caret. A ";" gives null, meaning
        /// the caret is past the end of the statement.
        /// </summary>
        private static int? _getParameterCountFromRecursiveTokenStores(IEnumerable<RecursiveTokenStore> currentParameters, int caretOffset)
        {
            int result = 0;
            foreach (var currentParameter in currentParameters)
            {
                var range = currentParameter.Range;
                // The loop relies on the tokens being in document order, so breaking at the first
                // token past the caret skips everything after it.
                if (range.EndOffset > caretOffset) // Cursor is one of these tokens...
                    break;
                // Any punctuation word type counts, not only commas.
                if (currentParameter.WordType == TokenWordType.Punctuation)
                    result++;
                if (currentParameter.Text == ";")
                    return null;
            }
            return result;
        }

        #region private static _handleParameterInfo(...)

        /// <summary>
        /// Wraps a single overload. It returns null when the typed arguments already use up every
        /// parameter: with 2 parameters and the caret after the second comma the count is 2, so no
        /// popup is shown.
        /// </summary>
        private static SqlParameterInfoSession _handleParameterInfo(string title,
            ICollection<IntelliPromptParameterInfoEntry> parameters,
            IEnumerable<RecursiveTokenStore> currentParameters,
            int displayOffset, int caretOffset,
            FunctionParameterAccelerationEntity currentFpaEntity)
        {
            if (parameters == null || currentParameters == null)
                return null;
            // An object with no parameters gets no popup at all.
            if (parameters.Count == 0)
                return null;

            int? currentParameterCount = _getParameterCountFromRecursiveTokenStores(currentParameters, caretOffset);
            if (!currentParameterCount.HasValue)
                return null;
            if (currentParameterCount >= parameters.Count)
                return null;

            return _handleParameterInfo(new List<IntelliPromptParameterInfoOverload>() {
                new IntelliPromptParameterInfoOverload(title, parameters) },
                displayOffset, caretOffset, currentFpaEntity);
        }

        /// <summary>
        /// Bracketed lookup. It finds the store at the cursor level and its parent, then sends the
        /// case to a handler by the store's word type. Each handler looks at the sibling just
        /// before the cursor store to learn what is being called.
        /// </summary>
        private static SqlParameterInfoSession _handleParameterInfo(ISqlEditor editor)
        {
            RecursiveTokenStore rts = editor.TokenStoreProvider.GetTokenStore(editor.CaretOffset);
            if (rts == null || editor.Broker == null)
                return null;
            var cursorRts = rts.CursorLevelStore;
            var parent = cursorRts?.ParentStore;
            // Without a parent there are no siblings, so there is nothing before the list to name
            // the call.
            if (parent != null)
            {
                SqlParameterInfoSession session;
                // A scalar subquery store is handled exactly like a function parameter list.
                if (cursorRts.WordType == TokenWordType.FunctionParameterList ||
                    cursorRts.WordType == TokenWordType.ScalarSubQuery)
                {
                    if (HandleParameterInfoForParameterList(editor, parent, cursorRts, rts, out session))
                        return session;
                }
                else if (cursorRts.WordType == TokenWordType.DbccParameterList)
                {
                    if (HandleParameterInfoForDbccParameterList(editor, parent, cursorRts, out session))
                        return session;
                }
                else if (cursorRts.WordType == TokenWordType.ValuesList)
                {
                    if (HandleParameterInfoForValuesList(editor, parent, cursorRts, out session))
                        return session;
                }
                else
                {
                    if (HandleParameterInfoForAssemblyTypes(editor, parent, cursorRts, out session))
                        return session;
                }
            }

            return null;
        }

        private static bool HandleParameterInfoForParameterList(ISqlEditor editor,
            RecursiveTokenStore parent, RecursiveTokenStore cursorRts,
            RecursiveTokenStore rts,
            out SqlParameterInfoSession session)
        {
            // The index check below runs before the decrement, so the list itself must not be the
            // first sibling.
            int index = parent.IndexOf(cursorRts);

            // Just make sure we have a field before this...
            if (index > 0)
            {
                index--;
                var rtsFuncOrVar = parent[index];
                if (rtsFuncOrVar.WordType == TokenWordType.Function)
                {
                    session = _handleParameterInfo(editor,
                        BuiltInKeywordIdentifier.Instance.GetBuiltInKeyword(rtsFuncOrVar.Text),
                        rts.CursorLevelStore,
                        rtsFuncOrVar.Range.StartOffset,
                        rtsFuncOrVar.Range.EndOffset + 1);
                    // This returns true even when the session is null, for example for an unknown
                    // keyword. The caller then returns null, and RequestSession moves on to the
                    // bracketless lookup.
                    return true;
                }
                else if (rtsFuncOrVar.WordType == TokenWordType.Identifier)
                {
                    // A catalog entry already on the token is reused. Otherwise the broker's first
                    // match is taken and stored on the token, so later lookups skip the broker.
                    SysEntry entry = rtsFuncOrVar.AssociatedEntry;
                    if (entry == null)
                    {
                        var entries = editor.Broker.GetEntryListForIdentifier(rtsFuncOrVar.Text);
                        var firstEntry = entries?.FirstOrDefault();
                        if (firstEntry != null)
                        {
                            entry = firstEntry;
                            rtsFuncOrVar.AssociatedEntry = entry;
                        }
                    }
                    // Reflection over CLR members is tried only when no catalog entry was found
                    // and the option is on.
                    if (entry == null && editor.OptionsProvider.CompletionOptions.UseClrMemberReflection)
                    {
                        ClrMemberSysEntry classMemberEntry;
                        rtsFuncOrVar.GetColumnForIdentifier(rtsFuncOrVar.Text, rtsFuncOrVar.Range, editor.Broker,
                            out classMemberEntry);
                        if (classMemberEntry != null)
                        {
                            session = _handleParameterInfo(classMemberEntry.AssemblyType, classMemberEntry.ObjectName,
                                rtsFuncOrVar.Range.StartOffset, rtsFuncOrVar.Range.EndOffset);
                            return true;
                        }
                    }

                    var target = entry as IProgrammableObject;
                    if (target != null)
                    {
                        // Programmable objects written without brackets get no session here; the
                        // method falls through to false.
                        if (target.ParameterListRequiresBrackets)
                        {
                            session = _handleParameterInfo(editor, entry, rts.CursorLevelStore,
                                rtsFuncOrVar.Range.StartOffset, rtsFuncOrVar.Range.EndOffset);
                            return true;
                        }
                    }
                    else
                    {
                        // A non-programmable entry can still be a CLR member when reflection is
                        // enabled, and then that member's type and name supply the overloads.
                        if (editor.OptionsProvider.CompletionOptions.UseClrMemberReflection)
                        {
                            var classMember = entry as ClrMemberSysEntry;
                            if (classMember != null)
                            {
                                session = _handleParameterInfo(classMember.AssemblyType, classMember.ObjectName,
                                    rtsFuncOrVar.Range.StartOffset, rtsFuncOrVar.Range.EndOffset);
                                return true;
                            }
                        }
                    }
                }
                else if (rtsFuncOrVar.WordType == TokenWordType.Variable)
                {
                    if (editor.OptionsProvider.CompletionOptions.UseClrMemberReflection)
                    {
                        var text = rtsFuncOrVar.Text;
                        // For "@v.a.b" the split gives variable "@v" and method "b"; the middle
                        // parts are ignored.
                        if (text.Contains("."))
                        {
                            var strings = text.Split('.');
                            var variableName = strings[0];
                            var methodName = strings[strings.Length - 1];

                            // The variable is looked up by name at the start of the whole store's
                            // range, so it resolves in the scope that applies there.
                            var variableEntity = VariableFinder.FindVariable(editor, variableName,
                                rts.Range.StartOffset) as ITypedEntity;
                            var assemblyType = variableEntity?.Type as SysAssemblyType;
                            if (assemblyType != null)
                            {
                                session = _handleParameterInfo(assemblyType, methodName, rtsFuncOrVar.Range.StartOffset,
                                    rtsFuncOrVar.Range.EndOffset);
                                return true;
                            }
                        }
                    }
                }
            }
            session = null;
            return false;
        }

        /// <summary>
        /// Handles cursor stores of other word types by looking for a CLR call just before them.
        /// Because the index is decremented before the check, the preceding sibling must be at
        /// position 1 or later.
        /// </summary>
        private static bool HandleParameterInfoForAssemblyTypes(ISqlEditor editor,
            RecursiveTokenStore parent,
            RecursiveTokenStore cursorRts,
            out SqlParameterInfoSession session)
        {
            int index = parent.IndexOf(cursorRts);

            // Just make sure we have a field before this...
            index--;
            if (index > 0)
            {
                if (parent[index].WordType == TokenWordType.Variable)
                {
                    if (editor.OptionsProvider.CompletionOptions.UseClrMemberReflection)
                    {
                        var text = parent[index].Text;
                        if (text.Contains("."))
                        {
                            var strings = text.Split('.');
                            var variableName = strings[0];
                            var methodName = strings[strings.Length - 1];

                            var variableEntity = VariableFinder.FindVariable(editor, variableName,
                                parent[index].Range.StartOffset) as ITypedEntity;
                            var assemblyType = variableEntity?.Type as SysAssemblyType;
                            if (assemblyType != null)
                            {
                                session = _handleParameterInfo(assemblyType, methodName, parent[index].Range.StartOffset,
                                    parent[index].Range.EndOffset);
                                return true;
                            }
                        }
                    }
                }
                else if (parent[index].WordType == TokenWordType.Identifier)
                {
                    if (editor.OptionsProvider.CompletionOptions.UseClrMemberReflection)
                    {
                        var text = parent[index].Text;
                        // Handles the type::Method form. For example, "hierarchyid::GetRoot" gives
                        // type "hierarchyid" and method "GetRoot". RemoveEmptyEntries makes
                        // "::GetRoot" yield a single part used as both names.
                        if (text.Contains("::"))
                        {
                            var strings = text.Split(new string[] { "::" }, StringSplitOptions.RemoveEmptyEntries);
                            var assemblyName = strings[0];
                            var methodName = strings[strings.Length - 1];

                            var assemblyType = editor.Broker.GetTypeEntryForIdentifier(assemblyName) as SysAssemblyType;
                            if (assemblyType != null)
                            {
                                session = _handleParameterInfo(assemblyType, methodName, parent[index].Range.StartOffset,
                                    parent[index].Range.EndOffset);
                                return true;
                            }
                        }
                    }
                }
            }
            session = null;
            return false;
        }

        /// <summary>
        /// Handles a VALUES row list. displayOffset is where the popup is anchored, and startOffset
        /// is where the row's arguments begin. Both start at the caret and move back through the
        /// siblings to the INSERT target, which supplies the columns.
        /// </summary>
        private static bool HandleParameterInfoForValuesList(ISqlEditor editor,
            RecursiveTokenStore parent, RecursiveTokenStore cursorRts,
            out SqlParameterInfoSession session)
        {
            int caretOffset = editor.CaretOffset;
            int startOffset = caretOffset;
            int displayOffset = caretOffset;

            int index = parent.IndexOf(cursorRts);

            // Just make sure we have a field before this...
            index--;
            if (index > 0)
            {
                displayOffset = parent[index].Range.StartOffset;
                // After the VALUES keyword the arguments start 6 characters later, the length of
                // "VALUES". After any other separator they start one character past its start.
                if (parent[index].WordType == TokenWordType.ReservedWord) // Separator SQL Standard
                    startOffset = displayOffset + ("VALUES").Length;
                else
                    startOffset = displayOffset + 1;
            }

            // Moves us back to "INSERT INTO" position
            index--;
            // Steps back over earlier row lists two siblings at a time. For siblings [X, VALUES,
            // L1, C, L2] with the caret in L2: the index starts at C, so displayOffset becomes C's
            // start. The loop then steps to VALUES, setting displayOffset to VALUES' start, and
            // ends at X.
            while(index > 2 && parent[index].WordType == TokenWordType.ValuesList)
            {
                index--;
                displayOffset = parent[index].Range.StartOffset;
                index--;
            }

            if (index > 0)
            {
                // Grab this...
                var rtsInsert = parent[index];
                // With an explicit column list, the method scans further back for the target. It
                // takes the first variable that resolves to a tabular entity, or the first other
                // token whose data store is an insert target.
                if (rtsInsert.WordType == TokenWordType.InsertTargetColumnsList) // Insert Identifier ();
                {
                    index--;
                    for (; index >= 0; index--)
                    {
                        var rtsIdentifier = parent[index];
                        if (rtsIdentifier.WordType == TokenWordType.Variable)
                        {
                            var variableEntity = VariableFinder.FindVariable(editor,
                                rtsIdentifier.Text, rtsIdentifier.Range.StartOffset);
                            var te = variableEntity as TabularEntity;
                            if (te != null)
                            {
                                session = _handleParameterInfo(te, rtsInsert,
                                    cursorRts, displayOffset, startOffset);
                                return true;
                            }
                        }
                        else
                        {
                            var dataStore = rtsIdentifier.AssociatedDataStore;
                            if (dataStore?.StoreType == DataStoreType.InsertTarget)
                            {
                                session = _handleParameterInfo(editor, dataStore, rtsInsert,
                                    cursorRts, displayOffset, startOffset);
                                return true;
                            }
                        }
                    }
                }
                else if (rtsInsert.WordType == TokenWordType.Identifier) // Insert Identifier Values ();
                {
                    // With no column list, the identifier's own data store is used. Both offsets
                    // here are derived from the caret rather than from the tokens.
                    var ds = rtsInsert.AssociatedDataStore;
                    if (ds?.StoreType == DataStoreType.InsertTarget)
                    {
                        session = _handleParameterInfo(editor, ds, null, cursorRts, caretOffset, caretOffset + ("VALUES").Length);
                        return true;
                    }
                }
            }

            session = null;
            return false;
        }

        /// <summary>
        /// Handles DBCC commands. For a keyword of length 10 starting at offset 100, the popup is
        /// anchored at 100 and the arguments start at 111, just past the name plus one character.
        /// </summary>
        private static bool HandleParameterInfoForDbccParameterList(ISqlEditor editor, RecursiveTokenStore parent,
            RecursiveTokenStore cursorRts,
            out SqlParameterInfoSession session)
        {
            int index = parent.IndexOf(cursorRts);

            // Just make sure we have a field before this...
            index--;
            if (index > 0)
            {
                int displayOffset = parent[index].Range.StartOffset;
                var rtsDbccKeyword = parent[index];
                if (rtsDbccKeyword.WordType == TokenWordType.DbccKeyword)
                {
                    var bik = BuiltInKeywordIdentifier.Instance.GetBuiltInKeyword(rtsDbccKeyword.Text);
                    if (bik != null)
                    {
                        session = _handleParameterInfo(editor, bik, cursorRts,
                            displayOffset, displayOffset + bik.Name.Length + 1);
                        return true;
                    }
                }
            }

            session = null;
            return false;
        }

        /// <summary>
        /// Builds one overload per method of the assembly type whose name matches, ignoring case.
        /// It returns null when none match. The parameter-count check that single-overload sessions
        /// get does not apply here.
        /// </summary>
        private static SqlParameterInfoSession _handleParameterInfo(SysAssemblyType assemblyType, string methodName,
            int displayOffset, int startOffset)
        {
            List<IntelliPromptParameterInfoOverload> overloads = new List<IntelliPromptParameterInfoOverload>();
            foreach (var satm in assemblyType.Methods)
            {
                if (string.Equals(satm.Name, methodName, StringComparison.OrdinalIgnoreCase))
                {
                    StringBuilder displayName = new StringBuilder(64);
                    int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.ClrMethod);
                    // The title is markup built from an image, a heading and non-breaking spaces,
                    // followed by the method name.
                    displayName.Append(IntelliPromptCache.Image(imageIndex)).Append(" ")
                        .Append(IntelliPromptCache.Heading("Assembly Type Method")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    displayName.Append(satm.Name);

                    var parameters = satm.Parameters.Select(satmp => new IntelliPromptParameterInfoEntry(satmp.Name, satmp.TypeName)).ToList();
                    overloads.Add(new IntelliPromptParameterInfoOverload(displayName.ToString(), parameters));
                }
            }
            if (overloads.Count > 0)
            {
                return _handleParameterInfo(overloads, displayOffset, startOffset, null);
            }
            return null;
        }

        /// <summary>
        /// Builds an INSERT column popup from the target data store. It returns null when the token
        /// at the caret does not allow auto scoping.
        /// </summary>
        private static SqlParameterInfoSession _handleParameterInfo(ISqlEditor editor, DataStore insertTargetDataStore,
            RecursiveTokenStore targetColumnList, IEnumerable<RecursiveTokenStore> existingParameters,
            int displayOffset, int startOffset)
        {
            // Word breaks here need to be for space, separator or paren. Not for nuthin' else...
            var token = editor.ActiveView.GetReader().ReadToken();
            if (token != null)
            {
                if (!TokenCategorizer.IsAutoScopingAllowed(token))
                    return null;
            }

            List<IntelliPromptParameterInfoEntry> parameters = new List<IntelliPromptParameterInfoEntry>();
            IEnumerable<DataStoreColumn> columns = insertTargetDataStore.Columns;
            if (targetColumnList != null)
            {
                // With an explicit column list, only the named columns are used, in the written
                // order. Names are matched with their enclosing delimiters removed, and names that
                // match no column are dropped.
                columns = targetColumnList.Where(x => x.WordType == TokenWordType.Identifier)
                    .Select(rts => insertTargetDataStore.GetColumn(rts.Text.RemoveEnclosingDelimiters(), rts.Text, rts.Range))
                    .Where(dsc => dsc != null);
            }

            foreach (var column in columns)
            {
                var cs = column.ColumnSources.FirstOrDefault();
                // A column whose first source is missing or an expression is left out, so every
                // later column moves down one slot in the list.
                if (cs != null && !cs.IsExpression)
                    parameters.Add(new IntelliPromptParameterInfoEntry(column.ColumnName, cs.TypeDescription));
            }

            // Display if we have any...
            if (parameters.Count > 0)
            {
                StringBuilder displayName = new StringBuilder(128);
                int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.InsertTargetColumnsList);
                displayName.Append(IntelliPromptCache.Image(imageIndex)).Append(" ")
                    .Append(IntelliPromptCache.Heading("INSERT list", false)).Append(" for ");
                var entry = insertTargetDataStore.AssociatedEntry;
                if (entry != null)
                {
                    // NULL is base server, so assume they want it all...
                    var container = entry.Container.Tag as IntelliPromptCacheDetails;
                    // Server and database prefixes are added only when the container's tag carries
                    // qualification settings that ask for them.
                    if (container?.QualificationSettings != null)
                    {
                        if (container.QualificationSettings.QualifyServer)
                        {
                            displayName.Append(container.QualificationSettings.ServerName.DelimitSqlIdentifier()).Append(".");
                        }
                        if (container.QualificationSettings.QualifyDatabase)
                        {
                            displayName.Append(container.QualificationSettings.DatabaseName.DelimitSqlIdentifier()).Append(".");
                        }
                    }
                    displayName.Append(entry.ObjectQualifiedName);
                }
                else
                {
                    displayName.Append(insertTargetDataStore.Identifier);
                }

                // Goes through the single-overload check, so no popup appears once the typed
                // values reach the column count.
                return _handleParameterInfo(displayName.ToString(), parameters, existingParameters,
                    displayOffset, startOffset, null);
            }
            return null;
        }

        /// <summary>
        /// Table-variable version of the INSERT popup. Columns come only from the explicit column
        /// list, so that list must not be null.
        /// </summary>
        private static SqlParameterInfoSession _handleParameterInfo(TabularEntity tabularEntity,
            RecursiveTokenStore targetColumnList, IEnumerable<RecursiveTokenStore> existingParameters,
            int displayOffset, int startOffset)
        {
            List<IntelliPromptParameterInfoEntry> parameters = targetColumnList.Where(rts => rts.WordType == TokenWordType.Identifier)
                .Select(rts => tabularEntity.GetColumn(rts.Text))
                .Where(vc => vc != null)
                .Select(vc => new IntelliPromptParameterInfoEntry(vc.Name, vc.TypeName))
                .ToList();

            // Display if we have any...
            if (parameters.Count > 0)
            {
                StringBuilder displayName = new StringBuilder(128);
                int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.InsertTargetColumnsList);
                displayName.Append(IntelliPromptCache.Image(imageIndex)).Append(" ")
                    .Append(IntelliPromptCache.Heading("INSERT list", false)).Append(" for ");
                displayName.Append(tabularEntity.Name);

                return _handleParameterInfo(displayName.ToString(), parameters, existingParameters,
                    displayOffset, startOffset, null);
            }
            return null;
        }

        /// <summary>
        /// Built-in functions and DBCC commands differ only in the heading text. Parameter entries
        /// carry an empty type.
        /// </summary>
        private static SqlParameterInfoSession _handleParameterInfo(ISqlEditor editor,
            BuiltInKeyword builtInKeyword, IEnumerable<RecursiveTokenStore> existingParameters,
            int displayOffset, int startOffset)
        {
            if (builtInKeyword != null)
            {
                int imageIndex = SqlImageHelper.GetImageIndex(builtInKeyword.WordType);
                string text;
                if (builtInKeyword.WordType == TokenWordType.DbccKeyword)
                {
                    text = IntelliPromptCache.Image(imageIndex) + " " + IntelliPromptCache.Heading("DBCC Command") +
                        "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" + builtInKeyword.Name;
                }
                else
                {
                    text = IntelliPromptCache.Image(imageIndex) + " " + IntelliPromptCache.Heading("System Function") +
                        "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" + builtInKeyword.Name;
                }

                var parameters = builtInKeyword.Parameters
                    .Select(s => new IntelliPromptParameterInfoEntry(s, string.Empty)).ToList();

                // The acceleration entity is looked up by keyword name only when acceleration is
                // enabled; otherwise the session gets null.
                FunctionParameterAccelerationEntity fpaEntity = 
                    editor.OptionsProvider.CompletionOptions.FunctionParameterAccelerationEnabled ? 
                    DictionaryStore.Instance.ParameterAccelerationDictionary.GetAccelerationEntityFor(builtInKeyword.Name) : null;

                return _handleParameterInfo(text, parameters, existingParameters, displayOffset, startOffset, fpaEntity);
            }
            return null;
        }

        /// <summary>
        /// Returns null unless the entry is a programmable object. The title is the cache's
        /// quick-info title when a cache exists for the entry, and the object name otherwise.
        /// </summary>
        private static SqlParameterInfoSession _handleParameterInfo(ISqlEditor editor,
            SysEntry associatedEntry,
            IEnumerable<RecursiveTokenStore> existingParameters,
            int displayOffset, int startOffset)
        {
            var parameters = new List<IntelliPromptParameterInfoEntry>();
            var progObj = associatedEntry as IProgrammableObject;
            if (progObj != null)
            {
                // Just an overload...
                parameters.AddRange(progObj.Parameters.Where(sp => !sp.IsOutput || !string.IsNullOrEmpty(sp.Name))
                    .Select(sp => new IntelliPromptParameterInfoEntry(sp.Name, sp.DataTypeDescription)));

                string text;
                IntelliPromptCache ipCache = IntelliPromptCache.GetIntelliPromptCacheForEntry(associatedEntry, editor.Broker);
                if (ipCache != null)
                {
                    text = ipCache.QuickInfoTitle;
                }
                else
                {
                    text = associatedEntry.ObjectName;
                }

                FunctionParameterAccelerationEntity fpaEntity = 
                    editor.OptionsProvider.CompletionOptions.FunctionParameterAccelerationEnabled ? 
                    DictionaryStore.Instance.ParameterAccelerationDictionary.GetAccelerationEntityFor(associatedEntry.ObjectName) : null;

                return _handleParameterInfo(text, parameters, existingParameters, displayOffset, startOffset, fpaEntity);
            }
            return null;
        }

        /// <summary>
        /// Every path ends here. Despite its parameter name, callers pass the start offset of the
        /// typed arguments as the third value.
        /// </summary>
        private static SqlParameterInfoSession _handleParameterInfo(
            IEnumerable<IntelliPromptParameterInfoOverload> overloads,
            int displayOffset, int caretOffset,
            FunctionParameterAccelerationEntity functionParameterAccelerationEntity)
        {
            if (overloads != null)
            {
                return new SqlParameterInfoSession(overloads, functionParameterAccelerationEntity,
                    displayOffset, caretOffset);
            }
            return null;
        }
        #endregion private static _handleParameterInfo(...)

        /// <summary>
        /// Recomputes the current parameter for the open session. It does nothing when the caret is
        /// before the session's range or the selected overload index is out of range. It hides the
        /// popup when the count is null, refreshes only when the index changed, and then runs
        /// acceleration.
        /// </summary>
        private static void _updateParameterInfoDisplay(ISqlEditor editor)
        {
            var session = editor.IntelliPromptSession<SqlParameterInfoSession>();
            if (session == null || !session.IsOpen || editor.CaretOffset - session.SnapshotRange.StartOffset < 0)
                return;

            if (session.SelectedIndex < 0 || session.SelectedIndex >= session.Overloads.Count)
                return;

            var rts = editor.TokenStoreProvider.GetTokenStore(editor.CaretOffset);
            if (rts?.CursorLevelStore == null)
                return;
            int? currentIndex = _getParameterCountFromRecursiveTokenStores(rts.CursorLevelStore, editor.CaretOffset);
            if (!currentIndex.HasValue)
            {
                _hideParameterInfo(editor);
                return;
            }

            // Refreshing only on a real change avoids redrawing the popup on every caret move
            // within the same argument.
            if (UpdateCurrentParameter(session, currentIndex.Value))
                session.Refresh();

            HandleFunctionParameterAcceleration(editor, session, currentIndex.Value, rts);
        }

        /// <summary>
        /// Shows a member list of allowed values for the current argument. It skips when there is
        /// no acceleration entity, the option is off, or the list was already shown for this index.
        /// </summary>
        private static void HandleFunctionParameterAcceleration(ISqlEditor editor, SqlParameterInfoSession session,
            int currentIndex, RecursiveTokenStore rts)
        {
            if (session.FunctionParameterAccelerationEntity == null ||
                !editor.OptionsProvider.CompletionOptions.FunctionParameterAccelerationEnabled)
                return;
            if (session.LastFuntionListIndex == currentIndex)
                return;
            // Close any completion window if open...
            var cs = editor.IntelliPromptSession<ICompletionSession>();
            // An open completion window is closed first, so the new member list does not stack on
            // top of it.
            cs?.Close(true);

            var fpaEntityParameter = session.FunctionParameterAccelerationEntity.Parameters
                .FirstOrDefault(x => x.ParameterIndex == currentIndex);

            if (fpaEntityParameter != null)
            {
                // The index is recorded only when a matching entry exists. For an argument without
                // one, the completion window is closed again on each update.
                session.LastFuntionListIndex = currentIndex;
                (editor.GetService<ICompletionProvider>() as SqlCompletionProvider)?
                    .ShowMemberListFor(editor, fpaEntityParameter.CompletionTypes, fpaEntityParameter.StaticValues, rts);
            }
        }

        /// <summary>
        /// Bracketless lookup. It walks the tokens before the cursor level from last to first and
        /// collects the passed tokens, in document order, as the arguments already typed. It stops
        /// at the first identifier that resolves to a programmable object not needing brackets.
        /// </summary>
        private static SqlParameterInfoSession _checkParamterInfoObject(ISqlEditor editor, RecursiveTokenStore rts)
        {
            List<RecursiveTokenStore> recursive = new List<RecursiveTokenStore>();
            var pclr = rts.PreCursorLevelRecursiveTokens;

            // Definitions and drops of procedures, whose first two tokens are CREATE, ALTER or
            // DROP followed by PROC or PROCEDURE, are skipped. The check needs more than two
            // tokens.
            if (pclr.Count > 2)
            {
                // This is a procedure. It is possible to do CREATE OR ALTER PROCEDURE... Don't expect us to handle it...
                if (string.Equals(pclr[0].Text, "CREATE", StringComparison.OrdinalIgnoreCase) ||
                    string.Equals(pclr[0].Text, "ALTER", StringComparison.OrdinalIgnoreCase) ||
                    string.Equals(pclr[0].Text, "DROP", StringComparison.OrdinalIgnoreCase))
                {
                    if (string.Equals(pclr[1].Text, "PROC", StringComparison.OrdinalIgnoreCase) ||
                        string.Equals(pclr[1].Text, "PROCEDURE", StringComparison.OrdinalIgnoreCase))
                    {
                        return null;
                    }
                }
            }

            for (int i = pclr.Count - 1; i >= 0; i--)
            {
                var token = pclr[i];
                if (token.WordType == TokenWordType.Identifier)
                {
                    var entry = token.AssociatedEntry;
                    if (entry == null)
                    {
                        var entries = editor.Broker.GetEntryListForIdentifier(token.Text);
                        var firstEntry = entries?.FirstOrDefault();
                        if (firstEntry != null)
                        {
                            entry = firstEntry;
                            rts.AssociatedEntry = entry;
                        }
                    }

                    var progobj = entry as IProgrammableObject;
                    if (progobj != null)
                    {
                        // Objects that need brackets are passed over, and the scan continues
                        // further back.
                        if (!progobj.ParameterListRequiresBrackets)
                        {
                            // For tokens P, A, C, B where only P resolves, the collected tokens
                            // are A, C and B. If C is punctuation and B ends before the caret, the
                            // current parameter index is 1.
                            return _handleParameterInfo(editor, entry, recursive, token.Range.StartOffset, token.Range.EndOffset);
                        }
                    }
                }
                recursive.Insert(0, token);
            }
            return null;
        }
    }
}
