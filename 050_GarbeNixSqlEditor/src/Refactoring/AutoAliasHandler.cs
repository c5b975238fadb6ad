/*
 * Adds table aliases to SQL table and variable references and rewrites the references that point
 * at those tables so they use the new alias. AutoAliasAll scans the whole snapshot, while
 * CheckAutoAlias looks only at the token before the caret. Both pick a name with
 * GenerateUniqueAlias and pass it to FixAliasesCore. FixAliasesCore gets its replacement ranges
 * from GetAutoAliasReferenceFixLocations. That method walks the sibling stores of the statement
 * and recurses into subqueries, function parameter lists, OVER and PIVOT/UNPIVOT clauses through a
 * Recursor whose tag is an AutoAliasWorkSet. Every edit is queued on one RefactoringTextChange,
 * each with an indicator tooltip, and then applied in one step.
 */
namespace GarbeNix.SqlEditor.Refactoring {
    using ActiproSoftware.Text;
    using ActiproSoftware.Text.Lexing;
    using GarbeNix.Common.Collections.Generic;
    using GarbeNix.Common.Events;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Sql;
    using GarbeNix.SqlEditor.EditorServices.Indicators;
    using GarbeNix.SqlEditor.Helper;
    using GarbeNix.SqlEditor.Options;
    using GarbeNix.SqlEditor.Refactoring.ChangeHandling;
    using GarbeNix.SqlEditor.Tokenization;
    using GarbeNix.SqlEditor.Tokenization.Stores;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;

    internal static class AutoAliasHandler {
        /// <summary>
        /// Runs the whole-document pass inside a waitable action and queues its edits on an
        /// AutoFormat change. The caret is kept by translating a zero-length range with both edges
        /// expanding and taking its end, so a caret sitting where text is inserted ends up after
        /// that text.
        /// </summary>
        public static void AutoAliasAll(ISqlEditor editor) {
            // First clear any refactoring messages.
            editor.ClearRefactoringIndicators();

            // Get our change object
            RefactoringTextChange change = editor.CreateTextChange(TextChangeTypes.AutoFormat);

            // create a snapshot marker for the current caret position
            TextSnapshotRange originalLocation = new TextSnapshotRange(editor.CurrentSnapshot, editor.CaretOffset);

            // The queued change is applied, and the caret moved, only when HandleWaitableAction
            // returns true.
            if (editor.HandleWaitableAction(() => _autoAliasAllCore(change), "Automatically generating aliases")) {
                // apply our changes
                change.Apply();

                // translate the original location to the new snapshot
                TextSnapshotRange newLocation = originalLocation.TranslateTo(editor.CurrentSnapshot, TextRangeTrackingModes.ExpandFirstEdge | TextRangeTrackingModes.ExpandLastEdge);

                // set the snapshot back to where we started
                editor.CaretOffset = newLocation.EndOffset;
            }
        }

        /// <summary>
        /// Reads every token of the change's snapshot in order. An identifier or variable is only
        /// considered when the last non-whitespace token before it was interesting. Aliases are
        /// queued on the shared change rather than applied. The set of used aliases lives only as
        /// long as the statement region of the last alias added.
        /// </summary>
        private static void _autoAliasAllCore(RefactoringTextChange change) {
            ITextSnapshot snapshot = change.Snapshot;

            // Case-insensitive, so an existing "O" blocks a new "o".
            HashSet<string> aliasesInScope = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            // End offset of the last store in the statement that got the latest alias. Starting at
            // -1 means the first token always clears the (still empty) set.
            int levelZero = -1;

            ITextSnapshotReader snapshotReader = snapshot.GetReader(0);
            bool hasInterestingToken = false;
            // End of the last aliased token, so tokens inside it are not aliased again. Starting
            // at -1 lets every token pass the offset test.
            int insertedOffsets = -1;
            while (!snapshotReader.IsAtSnapshotEnd) {
                IToken _token = snapshotReader.ReadToken();
                if (_token == null) {
                    // This can occur if we're right at the edge of the snapshot..
                    break;
                }

                // Once a token starts past the aliased statement, its aliases no longer count. For
                // example, if that statement ends at 120, a token at 130 clears the set, so a
                // later statement may reuse "o".
                if (_token.StartOffset > levelZero) {
                    aliasesInScope.Clear();
                }

                if ((_token.StartOffset >= insertedOffsets) && hasInterestingToken) {
                    // if the token is an identifier and has already been replaced, we don't need to worry about it..
                    // We use >= because if we auto-aliased it, its range will be exclusive, and otherwise won't matter
                    if (_token.Id == SqlTokenType.Identifier || _token.Id == SqlTokenType.Variable) {
                        // The store is looked up at the identifier's end offset, as if the caret
                        // stood right after it, so its CaretToken can be this identifier.
                        RecursiveTokenStore identifiedRts = change.TokenStoreProvider.GetTokenStore(_token.EndOffset);
                        if (identifiedRts != null && identifiedRts.Count > 0 && identifiedRts.CaretToken != null) {
                            string alias = _autoAlias(identifiedRts, change, aliasesInScope);
                            if (!string.IsNullOrEmpty(alias)) {
                                insertedOffsets = identifiedRts.CaretToken.Range.EndOffset;
                                // Sets the scope end that the check at the top of the loop
                                // compares against.
                                levelZero = identifiedRts.Last().Range.EndOffset;
                                // Recorded so that a later table in the same scope which would
                                // also produce "o" gets "o1" instead.
                                aliasesInScope.Add(alias);
                            }
                        }
                    }
                }

                // The flag is updated after the check, so a token only affects the tokens after
                // it. Whitespace leaves the flag as it is.
                if (InterestingTokenStream.IsInteresting(_token)) {
                    hasInterestingToken = true;
                }
                else if (_token.Id != SqlTokenType.Whitespace) {
                    // If we've hit anything other than whitespace or a command.. we should clear the
                    //  flag so the query won't auto alias until we're actually into a token
                    hasInterestingToken = false;
                }
            }
        }

        /// <summary>
        /// Reads backwards from the view's reader, skipping whitespace. It gives up on reaching the
        /// start of the text or on any other non-interesting token before an interesting one.
        /// Despite its name, a positive result comes from the editor overload of _autoAlias, which
        /// has already applied the alias edit when this returns true.
        /// </summary>
        public static bool CheckAutoAlias(ISqlEditor editor) {
            bool checkMore = false, disqualifyCheck = false;
            // Check back a token before the cursor token
            ITextSnapshotReader snapshotReader = editor.ActiveView.GetReader();
            // The loop only ends through checkMore, an early return or the break, so the first
            // non-whitespace token decides the outcome.
            while (!checkMore) {
                IToken prevToken = snapshotReader.ReadTokenReverse();
                if (prevToken == null) {
                    return false;
                }

                if (InterestingTokenStream.IsInteresting(prevToken)) {
                    checkMore = true;
                }
                else if (prevToken.Id != SqlTokenType.Whitespace) {
                    disqualifyCheck = true;
                    break;
                }
            }

            if (disqualifyCheck) {
                return false;
            }

            // get the single-level RTS to check for the safety factor
            RecursiveTokenStore t = editor.TokenStoreProvider.GetTokenStore(editor.CaretOffset);

            // The call has side effects: a non-null result means FixAliases already changed the
            // buffer.
            return t != null && _autoAlias(editor, t) != null;
        }

        /// <summary>
        /// Gets the identifier near the caret and returns null if there is none, if it has no
        /// columns or if it already has an alias. Taken names come from the accessible data stores
        /// of the query store, and the edit is applied at once through FixAliases.
        /// </summary>
        private static string _autoAlias(ISqlEditor editor, RecursiveTokenStore queryStore) {
            RecursiveTokenStore workingToken = _getIdentifierOrVariableTokenStore(queryStore);

            if (workingToken == null || !workingToken.HasColumns || workingToken.HasAlias) {
                return null;
            }

            HashSet<string> existingAliases = new HashSet<string>(queryStore.AccessibleDataStores.Select(ds => ds.SimpleName), StringComparer.OrdinalIgnoreCase);

            string alias = AutoAliasHandler.GenerateUniqueAlias(workingToken.Text, editor.OptionsProvider.CompletionOptions.RefactoringOptions, existingAliases);

            FixAliases(editor, workingToken, alias, true);

            return alias;
        }

        /// <summary>
        /// Used by the whole-document pass. It adds the working token's accessible store names into
        /// the caller's set, so they stay blocked for the rest of that scope. Its edits are queued
        /// on the shared change instead of being applied.
        /// </summary>
        private static string _autoAlias(RecursiveTokenStore queryStore, RefactoringTextChange change, ISet<string> existingAliases) {
            RecursiveTokenStore workingToken = _getIdentifierOrVariableTokenStore(queryStore);

            if (workingToken == null || !workingToken.HasColumns || workingToken.HasAlias) {
                return null;
            }

            workingToken.AccessibleDataStores.Select(ds => ds.SimpleName).Each(x => existingAliases.Add(x));

            string alias = AutoAliasHandler.GenerateUniqueAlias(workingToken.Text, change.OptionsProvider.CompletionOptions.RefactoringOptions, existingAliases);

            AutoAliasHandler.FixAliasesCore(workingToken, alias, true, change);

            return alias;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "Respects user preference")]
        private static string GenerateUniqueAlias(string identifier, RefactoringOptions refactoringOptions, ICollection<string> existingAliases) {
            string[] tableParts = identifier.SplitToSqlIdentifierParts();
            string fauxTableName;
            StringBuilder sb = new StringBuilder(32);

            if (refactoringOptions.AutoGenerateAliasesOnFullIdentifier) {
                foreach (string part in tableParts) {
                    sb.Append(part);
                }

                fauxTableName = sb.ToString();
                // Empties the builder for the regex step; otherwise the matches would be appended
                // after the joined name.
                sb.Length = 0;
            }
            else {
                fauxTableName = tableParts.Last();
            }

            // Every match is appended in order, so characters between matches are dropped.
            foreach (Match match in Regex.Matches(fauxTableName, refactoringOptions.AutoAliasGenerationRegex)) {
                sb.Append(match.Value);
            }

            string newAlias = sb.ToString();

            // If the alias for this object already exists, append a number to the end of the string until it DOESN'T exist
            string uniqueAlias = newAlias;
            // Starts at 0 and is incremented before use, so the first suffix tried is 1.
            int number = 0;
            while(existingAliases.Contains(uniqueAlias)) {
                number++;
                uniqueAlias = newAlias + number;
            }
            newAlias = uniqueAlias;

            // Lowercasing happens after the uniqueness test, which the callers' case-insensitive
            // sets make consistent.
            newAlias = refactoringOptions.AutoGeneratedAliasesInLowercase ? newAlias.ToLowerInvariant() : newAlias;

            // The argument given when delimiting is off is the same flag position that elsewhere
            // in this class carries OnlyDelimitWhenNecessary.
            newAlias = refactoringOptions.AutoGeneratedAliasesDelimited ? newAlias.DelimitSqlIdentifier() : newAlias.DelimitSqlIdentifier(true);
            
            return newAlias;
        }

        /// <summary>
        /// Standalone form of FixAliasesCore. It builds its own AutoReplace change, applies it at
        /// once and restores the caret the same way AutoAliasAll does.
        /// </summary>
        public static void FixAliases(ISqlEditor editor, RecursiveTokenStore cursorToken, string alias, bool isForNewAliasCreation) {
            // First clear any refactoring messages.
            editor.ClearRefactoringIndicators();

            // Get our change object
            RefactoringTextChange change = editor.CreateTextChange(TextChangeTypes.AutoReplace);

            // create a snapshot marker for the current caret position
            TextSnapshotRange originalLocation = new TextSnapshotRange(editor.CurrentSnapshot, editor.CaretOffset);

            AutoAliasHandler.FixAliasesCore(cursorToken, alias, isForNewAliasCreation, change);

            change.Apply();

            // translate the original location to the new snapshot
            TextSnapshotRange newLocation = originalLocation.TranslateTo(editor.CurrentSnapshot, TextRangeTrackingModes.ExpandFirstEdge | TextRangeTrackingModes.ExpandLastEdge);

            // set the snapshot back to where we started
            editor.CaretOffset = newLocation.EndOffset;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "GarbeNix.SqlEditor.Refactoring.ChangeHandling.RefactoringTextChange.InsertText(System.Int32,System.String)", Justification = "Is a spacer.")]
        public static void FixAliasesCore(RecursiveTokenStore cursorToken, string alias, bool isForNewAliasCreation, RefactoringTextChange change) {
            PairedList<TextSnapshotRange, string> autoAliasFixupList = AutoAliasHandler.GetAutoAliasReferenceFixLocations(change, cursorToken.Range.EndOffset, alias);

            foreach (PairedEntry<TextSnapshotRange, string> fixPair in autoAliasFixupList) {
                // The fix ranges are snapshot ranges; they are translated to the change's snapshot
                // before being used as plain ranges.
                TextRange rangeToReplace = (TextRange)fixPair.Entry.TranslateTo(change.Snapshot, TextRangeTrackingModes.ExpandFirstEdge | TextRangeTrackingModes.ExpandLastEdge);
                // Read before ReplaceText so the tooltip can show the text that was replaced.
                string originalText = change.Snapshot.GetSafeSubstring(rangeToReplace);
                change.ReplaceText(rangeToReplace, fixPair.AssociatedEntry);
                string msg = TipBuilder.StartWithImage(RefactoringType.AutoAlias)
                    .Space.Heading(SqlEditor.Properties.Resources.AutoAliasHandler_FixAliasesCore_Refactoring__Auto_alias)
                    .Indent.Add(SqlEditor.Properties.Resources.AutoAliasHandler_FixAliasesCore_Replaced__)
                    .Add(originalText)
                    .LineBreak.Indent.Add(SqlEditor.Properties.Resources.AutoAliasHandler_FixAliasesCore_With__)
                    .Add(fixPair.AssociatedEntry)
                    .ToString();

                change.AddRefactoringIndicator((TextRange)new TextSnapshotRange(change.Snapshot, rangeToReplace), new ModificationRefactoringTag(msg));
            }

            if (isForNewAliasCreation) {
                // handle new alias column creation
                TextRange modificationRange = cursorToken.Range;
                int endOffset = modificationRange.EndOffset;
                RecursiveTokenStore nextTokenStore = cursorToken.NextToken;
                // For a call such as dbo.GetRows(@id), the alias goes after the closing
                // parenthesis, giving dbo.GetRows(@id) g, not between the name and its arguments.
                if (nextTokenStore != null && nextTokenStore.WordType == TokenWordType.FunctionParameterList) {
                    modificationRange = nextTokenStore.Range;
                    endOffset = modificationRange.EndOffset;
                }
                string msg = TipBuilder.StartWithImage(RefactoringType.AutoAlias)
                    .Space.Heading(SqlEditor.Properties.Resources.AutoAliasHandler_FixAliasesCore_Refactoring__Auto_alias)
                    .Indent.Add(SqlEditor.Properties.Resources.AutoAliasHandler_FixAliasesCore_Inserted__)
                    .Add(alias)
                    .ToString();

                // A zero-length indicator marks the insertion point.
                change.AddRefactoringIndicator((TextRange)new TextSnapshotRange(change.Snapshot, new TextRange(endOffset)), new ModificationRefactoringTag(msg));
                // The leading space separates the alias from the table text, so Orders becomes
                // Orders o.
                change.InsertText(endOffset, " " + alias);
            }
            else {
                // When no new alias is being created, the whole cursor token range is replaced by
                // the alias text.
                change.ReplaceText(cursorToken.Range, alias);
            }
        }

        /// <summary>
        /// Finds the store at the offset and its caret token, whose associated data store is the
        /// table being aliased. It then walks that token's bounded parent stores, skipping the
        /// token itself and the data store's source. An empty list comes back when there is no
        /// store, no caret token, no bounded parent list or no data store.
        /// </summary>
        public static PairedList<TextSnapshotRange, string> GetAutoAliasReferenceFixLocations(RefactoringTextChange change, int offset, string alias) {
            PairedList<TextSnapshotRange, string> autoAliasFixupList = new PairedList<TextSnapshotRange, string>();
            bool isInSetClause = false;
            RecursiveTokenStore t = change.TokenStoreProvider.GetTokenStore(offset);

            if (t != null) {
                t = t.CaretToken;
            }

            if (t == null) {
                return autoAliasFixupList;
            }

            DataStore cursorTokenDataStore = t.AssociatedDataStore;
            IList<RecursiveTokenStore> boundedParentStore = t.BoundedParentStore;
            if (boundedParentStore != null && cursorTokenDataStore != null) {
                foreach (RecursiveTokenStore currentParent in boundedParentStore) {
                    // Skipping the source keeps the table declaration itself from being rewritten
                    // as a reference.
                    if (currentParent != cursorTokenDataStore.Source && currentParent != t) {
                        // if we are in a SET clause in an UPDATE statement, don't process RTS's here
                        if (currentParent.Text != null && currentParent.Text.Equals("SET", StringComparison.OrdinalIgnoreCase)
                            && boundedParentStore[0].Text.Equals("UPDATE", StringComparison.OrdinalIgnoreCase)) {
                            // In UPDATE t SET x = 1 FROM ..., the stores between SET and the next
                            // OUTPUT, FROM or WHERE are skipped, because assignment targets are
                            // not rewritten.
                            isInSetClause = true;
                        }
                        else if (currentParent.WordType == TokenWordType.ReservedWord) {
                            string text = currentParent.Text;
                            if (!string.IsNullOrEmpty(text) && (
                                text.Equals("OUTPUT", StringComparison.OrdinalIgnoreCase)
                                || text.Equals("FROM", StringComparison.OrdinalIgnoreCase)
                                || text.Equals("WHERE", StringComparison.OrdinalIgnoreCase)
                                )) {
                                isInSetClause = false;
                            }
                        }
                        else if (!isInSetClause) {
                            AutoAliasHandler.GetAutoAliasReferenceFixLocation(change, alias, currentParent, cursorTokenDataStore, autoAliasFixupList);
                        }
                    }
                }
            }

            return autoAliasFixupList;
        }

        /// <summary>
        /// Handles one sibling store. Plain references are resolved against the aliased data store,
        /// trying method, CTE, column and column-member forms in that order, and the first match
        /// wins. Subquery-like containers are walked child by child through a Recursor instead.
        /// </summary>
        private static void GetAutoAliasReferenceFixLocation(RefactoringTextChange change, string alias, RecursiveTokenStore rts, DataStore cursorTokenDataStore, PairedList<TextSnapshotRange, string> autoAliasFixupList) {
            // Check if this is just a function => we only want to grab functions and their parameters, 
            // in order to capture column references used/aliased in the function.
            bool isFunction = rts.NextToken != null && rts.NextToken.WordType == TokenWordType.FunctionParameterList
                && rts.WordType == TokenWordType.Function;

            // A function name followed by its parameter list falls through both branches. Its
            // parameter list is a separate sibling and is reached through the container branch.
            if (rts.Text != null && rts.WordType != TokenWordType.Alias && !isFunction) {
                // for each column that matches in the data source, convert it into <alias> . <column/objectname with method>
                // Since "rts.Text" includes the method, we can't use a UDI handler to narrow it, so we grab just the UDI/column name
                //  in the match    
                string columnAndMethodName;

                if (cursorTokenDataStore.GetColumnAndMethodName(rts.Text, change.Broker, out columnAndMethodName, change.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary)) {
                    // if table/alias is no longer valid because of the alias used,
                    // replace it with the full name (which will be delimited as necessary) "<alias> . <column/objectname>"
                    autoAliasFixupList.Add(new TextSnapshotRange(change.Snapshot, rts.Range), alias + "." + columnAndMethodName);
                }
                else if (rts.AssociatedDataStore != null && rts.AssociatedDataStore.StoreType == DataStoreType.CteReference
                    && cursorTokenDataStore.IdentifierApplies(rts.Text)) {
                    AutoAliasHandler.GetAutoAliasCteLocation(change, alias, rts, autoAliasFixupList);
                }
                else if (rts.AssociatedColumn != null && cursorTokenDataStore.IdentifierApplies(rts.Text)) {
                    AutoAliasHandler.GetAutoAliasColumnLocation(change, alias, rts, autoAliasFixupList);
                }
                else if (rts.AssociatedColumn != null && rts.AssociatedColumnMember != null
                    && cursorTokenDataStore.IdentifierAppliesWithMethod(rts.Text)) {
                    AutoAliasHandler.GetAutoAliasColumnMethodLocation(change, alias, rts, autoAliasFixupList);
                }
            }
            // dig into subqueries
            else if (rts.WordType == TokenWordType.ScalarSubQuery || rts.WordType == TokenWordType.CorrelatedSubQuery
                || rts.WordType == TokenWordType.OverClause || rts.WordType == TokenWordType.FunctionParameterList
                || rts.WordType == TokenWordType.PivotClause || rts.WordType == TokenWordType.UnpivotClause) {
                // A new recursor is built per container. The static handler gets its context only
                // from the tag.
                Recursor<RecursiveTokenStore> subQueryRecursor = new Recursor<RecursiveTokenStore>();

                subQueryRecursor.PreRecurseItem += AutoAliasHandler.subQueryRecursor_PreRecurseItem;

                subQueryRecursor.RecurseWithTopLevelEvents(rts, new AutoAliasWorkSet(cursorTokenDataStore, alias, autoAliasFixupList, change));
            }
        }

        /// <summary>
        /// Three or more parts keep the second-last and last parts: with alias o, t.Geo.STAsText
        /// becomes o.Geo.STAsText, and only the middle part is delimited. A dotted prefix followed
        /// by * becomes "o.". Anything else adds nothing.
        /// </summary>
        private static void GetAutoAliasColumnMethodLocation(RefactoringTextChange change, string alias, RecursiveTokenStore rts, PairedList<TextSnapshotRange, string> autoAliasFixupList) {
            string[] rtsParts = rts.Text.SplitToSqlIdentifierParts();
            if (rtsParts.Length > 2) {
                // is of form: alias . column . method
                string tableOrAlias = rtsParts[rtsParts.Length - 2];
                string methodName = rtsParts[rtsParts.Length - 1];
                autoAliasFixupList.Add(new TextSnapshotRange(change.Snapshot, rts.Range), alias + "." + tableOrAlias.DelimitSqlIdentifier(change.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary) + "." + methodName);
            }
            else if (rts.Text.EndsWith(".", StringComparison.Ordinal) && rts.NextToken != null && rts.NextToken.Text == "*") {
                autoAliasFixupList.Add(new TextSnapshotRange(change.Snapshot, rts.Range), alias + ".");
            }
        }

        /// <summary>
        /// Two or more parts keep only the last part, so Orders.Id becomes o.Id. A dotted prefix
        /// followed by * becomes "o.". A bare single part adds nothing here.
        /// </summary>
        private static void GetAutoAliasColumnLocation(RefactoringTextChange change, string alias, RecursiveTokenStore rts, PairedList<TextSnapshotRange, string> autoAliasFixupList) {
            string[] rtsParts = rts.Text.SplitToSqlIdentifierParts();
            if (rtsParts.Length > 1) {
                // is of form: alias . column
                string tableOrAlias = rtsParts[rtsParts.Length - 1];
                autoAliasFixupList.Add(new TextSnapshotRange(change.Snapshot, rts.Range), alias + "." + tableOrAlias.DelimitSqlIdentifier(change.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary));
            }
            else if (rts.Text.EndsWith(".", StringComparison.Ordinal) && rts.NextToken != null && rts.NextToken.Text == "*") {
                autoAliasFixupList.Add(new TextSnapshotRange(change.Snapshot, rts.Range), alias + ".");
            }
        }

        /// <summary>
        /// Handles only text that splits into one part. A bare cte name becomes the alias, and a
        /// "cte." prefix followed by * becomes "o.".
        /// </summary>
        private static void GetAutoAliasCteLocation(RefactoringTextChange change, string alias, RecursiveTokenStore rts, PairedList<TextSnapshotRange, string> autoAliasFixupList) {
            // ctename.column needs to become alias.column. ctename.* needs to become alias.*, ctename.col.* needs to become alias.col.*, ctename needs to become just alias
            if (rts.Text.SplitToSqlIdentifierParts().Length == 1) {
                if (!rts.Text.EndsWith(".", StringComparison.Ordinal)) {
                    autoAliasFixupList.Add(new TextSnapshotRange(change.Snapshot, rts.Range), alias);
                }
                else if (rts.NextToken != null && rts.NextToken.Text == "*") {
                    autoAliasFixupList.Add(new TextSnapshotRange(change.Snapshot, rts.Range), alias + "." );
                }
            }
        }

        /// <summary>
        /// Visits the child stores of each recursed item and only looks at identifiers. A reference
        /// is rewritten only when the aliased data store resolves it and no other accessible store,
        /// compared by reference, resolves it as well. Items whose tag is not a work set are
        /// ignored.
        /// </summary>
        private static void subQueryRecursor_PreRecurseItem(object sender, PreRecurseEventArgs<RecursiveTokenStore> e) {
            AutoAliasWorkSet workSet = e.Tag as AutoAliasWorkSet;
            if (workSet == null) {
                return;
            }

            DataStore cursorTokenDataStore = workSet.Store;
            string alias = workSet.Alias;
            RefactoringTextChange change = workSet.Change;

            foreach (RecursiveTokenStore rts in e.Item) {
                if (rts.WordType == TokenWordType.Identifier && rts.Text != null) {
                    string columnAndMethodName;
                    if (cursorTokenDataStore.GetColumnAndMethodName(rts.Text, change.Broker, out columnAndMethodName, change.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary)) {
                        // For example, if a subquery can see both Orders and Lines and each has
                        // Id, a bare Id is left alone because it is ambiguous.
                        bool matches = rts.AccessibleDataStores.Where(ds => !ReferenceEquals(ds, cursorTokenDataStore)).Any(ds => {
                            string tertiaryColumnAndMethod;
                            return ds.GetColumnAndMethodName(rts.Text, change.Broker, out tertiaryColumnAndMethod, change.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary);
                        });
                        if (!matches) {
                            workSet.FixupList.Add(new TextSnapshotRange(change.Snapshot, rts.Range), alias + "." + columnAndMethodName);
                        }
                    }
                    else if (cursorTokenDataStore.IdentifierApplies(rts.Text)) {
                        string columnNameOnly;
                        bool matches = rts.AccessibleDataStores.Where(ds => !ReferenceEquals(ds, cursorTokenDataStore)).Any(ds => {
                            return ds.GetColumnAndMethodName(rts.Text, change.Broker, out columnNameOnly, change.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary);
                        });
                        if (!matches) {
                            // Only qualified text is rewritten here: Orders.Id becomes o.Id, while
                            // a single-part name is left unchanged.
                            string[] rtsParts = rts.Text.SplitToSqlIdentifierParts();
                            if (rtsParts.Length > 1) {
                                string tableName = rtsParts[rtsParts.Length - 1];
                                workSet.FixupList.Add(new TextSnapshotRange(change.Snapshot, rts.Range), alias + "." + tableName.DelimitSqlIdentifier(change.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary));
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Prefers the caret token when it is an identifier or variable. Otherwise it falls back to
        /// the last token before the cursor, or the second-to-last when the last is not an
        /// identifier, variable or reserved word. It returns null whenever the chosen token is not
        /// an identifier or variable.
        /// </summary>
        private static RecursiveTokenStore _getIdentifierOrVariableTokenStore(RecursiveTokenStore rts) {
            // token can be either after the caret (if rts goes after cursor move - eg new rts from newly inserted text)
            // or before the caret if rts was molded before the caret moved
            if (rts != null) {
                RecursiveTokenStore tokenStore = rts.CaretToken;
                if (tokenStore != null) {
                    if (tokenStore.WordType == TokenWordType.Identifier || tokenStore.WordType == TokenWordType.Variable) {
                        return tokenStore;
                    }
                    // An alias at the caret stops the search at once, without looking at the
                    // tokens before the cursor, so an alias is never itself aliased.
                    if (tokenStore.WordType == TokenWordType.Alias) {
                        return null;
                    }
                }

                IList<RecursiveTokenStore> preCursorRts = rts.PreCursorLevelRecursiveTokens;
                if (preCursorRts.Count > 0) {
                    RecursiveTokenStore lastRts = preCursorRts[preCursorRts.Count - 1];
                    if (lastRts != null) {
                        if (lastRts.WordType != TokenWordType.Identifier && lastRts.WordType != TokenWordType.Variable
                            && lastRts.WordType != TokenWordType.ReservedWord && preCursorRts.Count > 1) {
                            // probably came out of a parent statement (to split into statement tokens), so it's usually the second-to-last statement
                            lastRts = preCursorRts[preCursorRts.Count - 2];
                        }
                        if (lastRts != null) {
                            if (lastRts.WordType == TokenWordType.Identifier || lastRts.WordType == TokenWordType.Variable) {
                                return lastRts;
                            }
                        }
                    }
                }
            }

            return null;
        }
    }
}
