/*
 * Expands SELECT-list wildcards into explicit column lists, using the data stores the token store
 * reports as visible at the star. ExpandWildcards handles one star at an offset, while
 * ExpandAllWildcards finds every star in the document and expands them inside a waitable action.
 * ExpandCore chooses between a qualified and a bare star and fills a paired list of store and
 * column through ExpandQualifiedStar or ExpandStar. GetReplacementText then turns that list into
 * text. All edits and indicators are queued on one RefactoringTextChange and written by its Apply.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Text;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Sql;
using GarbeNix.SqlEditor.Categorization;
using GarbeNix.SqlEditor.EditorServices.Indicators;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.Options;
using GarbeNix.SqlEditor.Properties;
using GarbeNix.SqlEditor.Refactoring.ChangeHandling;
using GarbeNix.SqlEditor.Tokenization;
using GarbeNix.SqlEditor.Tokenization.Stores;

namespace GarbeNix.SqlEditor.Refactoring
{
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling",
        Justification = "This class is intended to utilize numerous methods")]
    internal static class WildcardExpander
    {
        public static void ExpandAllWildcards(ISqlEditor editor)
        {
            editor.ClearRefactoringIndicators();
            var change = editor.CreateTextChange(TextChangeTypes.AutoFormat);
            // The caret is recorded as an empty range on the pre-change snapshot so it can be
            // translated after the edits.
            var textSnapshotRange = new TextSnapshotRange(editor.CurrentSnapshot,
                editor.CaretOffset);
            // Collection and expansion run through the editor's waitable action, and edits are
            // applied only when it reports true.
            bool expanded = editor.HandleWaitableAction(() => ExpandAllWildcards(change),
                "Expanding all wildcards");
            if (expanded)
            {
                change.Apply();
                // With both edges expanding, the caret follows text inserted at its position. A
                // caret right after a star moves to the end of that star's expansion.
                TextSnapshotRange translatedTextSnapshotRange = textSnapshotRange.TranslateTo(editor.CurrentSnapshot,
                    TextRangeTrackingModes.ExpandBothEdges);
                editor.CaretOffset = translatedTextSnapshotRange.EndOffset;
            }
        }

        private static void ExpandAllWildcards(RefactoringTextChange change)
        {
            var tokenList = new List<int>();
            ITextSnapshotReader reader = change.Snapshot.GetReader(0);
            for (IToken token = reader.ReadToken();
                token != null && !reader.IsAtSnapshotEnd;
                token = reader.ReadToken())
            {
                // Only operator tokens whose text is exactly "*" are kept, recorded by end offset,
                // which is the position ExpandCore expects.
                if (token.Id == (int)SqlLexerTokenId.Operator)
                {
                    string tokenText = change.Snapshot.GetSafeSubstring(token.TextRange);
                    if (tokenText == "*")
                    {
                        tokenList.Add(token.TextRange.EndOffset);
                    }
                }
            }

            // Edits are only queued, so every ExpandCore call reads the same unchanged snapshot,
            // and Apply sorts the queued edits by offset.
            for (int i = tokenList.Count - 1; i >= 0; i--)
            {
                ExpandCore(change, tokenList[i]);
            }
        }

        /// <summary>
        /// Returns false and queues nothing when the offset does not follow an expandable star.
        /// </summary>
        public static bool ExpandWildcards(ISqlEditor editor, int offset)
        {
            RefactoringTextChange change = editor.CreateTextChange(TextChangeTypes.AutoFormat);
            if (ExpandCore(change, offset))
            {
                change.Apply();
                return true;
            }
            return false;
        }

        private static bool ExpandCore(RefactoringTextChange change, int offset)
        {
            RecursiveTokenStore store = change.TokenStoreProvider.GetTokenStore(offset);
            if (store == null)
            {
                return false;
            }
            PreParsedCursorLevelTokenStore cursorTokens = store.PreCursorLevelTokens(offset);
            // second is the last token before the offset (the star, when called with a star's end
            // offset) and first is the token before it; fewer than two tokens means no expansion.
            if (cursorTokens.Count >= 2)
            {
                // Qualification starts from the AlwaysQualifyColumns option and may be forced on
                // below.
                bool alwaysQualify = change.OptionsProvider.CompletionOptions.AlwaysQualifyColumns;
                bool valid = false;
                TokenStorage first = cursorTokens[cursorTokens.Count - 2];
                TokenStorage second = cursorTokens[cursorTokens.Count - 1];
                if (first != null)
                {
                    var datastorePairedList = new PairedList<DataStore, DataStoreColumn>();
                    var stringSet = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                    TextRange replacementRange = new TextRange(0, 0);
                    var dictionary = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                    if (first.WordType == TokenWordType.Identifier)
                    {
                        // Qualified star: first's text with "*" appended is tested against each
                        // accessible store, and the first usable store that accepts it is
                        // expanded. The replaced range then covers first through the star.
                        string name = first.Text + "*";
                        if (!string.IsNullOrEmpty(name))
                        {
                            replacementRange = new TextRange(first.Range.StartOffset, second.Range.EndOffset);
                            foreach (var datastore in store.CursorAccessibleDataStores)
                            {
                                if (datastore.IdentifierApplies(name) && datastore.IsUsableDataStore)
                                {
                                    valid = true;
                                    // With KeepQualifiedWildcardExpansions set, a qualified star
                                    // expands to qualified columns even when AlwaysQualifyColumns
                                    // is off.
                                    if (change.OptionsProvider.CompletionOptions.RefactoringOptions.KeepQualifiedWildcardExpansions)
                                    {
                                        alwaysQualify = true;
                                    }
                                    ExpandQualifiedStar(
                                        datastore, datastorePairedList, dictionary, store, stringSet);
                                    break;
                                }
                            }
                        }
                    }
                    else if (((first.WordType == TokenWordType.Value) ||
                              string.Equals(first.Text, "SELECT", StringComparison.OrdinalIgnoreCase)) ||
                             (first.Text == ","))
                    {
                        valid = true;
                        replacementRange = second.Range;
                        ExpandStar(store, datastorePairedList, dictionary, stringSet);
                    }
                    // Any other preceding token, or a qualifier that no usable store accepts,
                    // means no expansion.
                    if (!valid)
                    {
                        return false;
                    }
                    string replacementText = GetReplacementText(change, replacementRange, datastorePairedList, 
                        alwaysQualify, stringSet);
                    // Empty text, as when the stores have no visible columns, counts as failure,
                    // so the star is not deleted.
                    if(string.IsNullOrEmpty(replacementText))
                    {
                        return false;
                    }
                    TextSnapshotRange indicatorRange = new TextSnapshotRange(change.Snapshot,
                        replacementRange);
                    // Captured before the replacement is queued and capped at 60 characters for
                    // the tip. The tip's replacement text is likewise limited to one line or 60
                    // characters.
                    string sourceText = change.Snapshot.GetSafeSubstring(replacementRange, 60);
                    
                    change.ReplaceText(replacementRange, replacementText);
                    string replacementTextDisplay = replacementText.LimitToSingleLineOrCharacterLimit(60);

                    string refactoringTip = TipBuilder.StartWithImage(RefactoringType.ExpandWildcards)
                        .Space.Heading(Resources.WildcardExpander_ExpandCore_Refactoring__Wildcard_expansion)
                        .Indent.Add(Resources.WildcardExpander_ExpandCore_Replaced__).Add(sourceText)
                        .LineBreak
                        .Indent.Add(Resources.WildcardExpander_ExpandCore_With__).Add(replacementTextDisplay)
                        .ToString();
                    change.AddRefactoringIndicator(indicatorRange,
                        new ExpansionRefactoringTag(refactoringTip));
                    return true;
                }
            }
            return false;
        }
        
        /// <summary>
        /// Adds each non-hidden column of the chosen store and records its name. Any column of
        /// another store that shares one of those names is then marked for qualification. For
        /// example, expanding a star on store t(Id, Name) while u(Id) is present qualifies Id with
        /// t's insertable name and leaves Name bare.
        /// </summary>
        private static void ExpandQualifiedStar(DataStore ds, PairedList<DataStore, DataStoreColumn> requiredColumns, 
            IDictionary<string, object> stringDictionary, RecursiveTokenStore rts, ISet<string> existingColumnNames)
        {
            foreach (DataStoreColumn column in ds.Columns.Where(x => !x.IsHidden))
            {
                requiredColumns.Add(ds, column);
                string columnName = column.ColumnName;
                if(!stringDictionary.ContainsKey(columnName))
                {
                    stringDictionary.Add(columnName, null);
                }
            }

            foreach (var existingStore in rts.AllDataStoreColumns)
            {
                if (existingStore.Entry != ds)
                {
                    string columnName = existingStore.AssociatedEntry.ColumnName;
                    if(stringDictionary.ContainsKey(columnName))
                    {
                        existingColumnNames.Add(columnName);
                    }
                }
            }
        }

        /// <summary>
        /// Expands a bare star over usable stores whose source's parent is the cursor's own level
        /// store, so stores of other levels are skipped. A name seen a second time is marked, and
        /// every column with that name is then qualified: a(Id, X) plus b(Id, Y) gives both Ids
        /// qualified, X and Y bare.
        /// </summary>
        private static void ExpandStar(RecursiveTokenStore rts, PairedList<DataStore, DataStoreColumn> requiredColumns,
            IDictionary<string, object> stringDictionary, ISet<string> existingColumnNames)
        {
            foreach (DataStore store in rts.CursorAccessibleDataStores)
            {
                if (store.IsUsableDataStore && store.Source != null)
                {
                    if (store.Source.ParentStore == rts.CursorLevelStore)
                    {
                        foreach (DataStoreColumn column in store.Columns.Where(x => !x.IsHidden))
                        {
                            requiredColumns.Add(store, column);
                            string columnName = column.ColumnName;
                            if(!stringDictionary.ContainsKey(columnName))
                            {
                                stringDictionary.Add(columnName, null);
                            }
                            else
                            {
                                existingColumnNames.Add(columnName);
                            }
                        }
                    }
                }
            }
        }

        private static string GetReplacementText(
            RefactoringTextChange change, 
            TextRange replacementRange, 
            PairedList<DataStore, DataStoreColumn> requiredColumns, 
            bool alwaysQualify,
            ICollection<string> existingColumnNames)
        {
            var builder = new StringBuilder(128);
            // The character column where the replaced range starts becomes the vertical indent. In
            // "SELECT *" at a line's start the star sits at column 7, so each further column
            // starts a new line after seven spaces.
            int indentColumn = change.Snapshot.OffsetToPosition(replacementRange.StartOffset).Character;
            bool insertVertically = change.OptionsProvider.CompletionOptions.RefactoringOptions.ExpandWildcardsVertically;
            foreach (PairedEntry<DataStore, DataStoreColumn> store in requiredColumns)
            {
                // A separator goes before every entry but the first: a comma plus line break and
                // indent when vertical, otherwise a comma and a space.
                if (builder.Length > 0)
                {
                    if (insertVertically)
                    {
                        builder.AppendLine(",");
                        builder.Append(new string(' ', indentColumn));
                    }
                    else
                    {
                        builder.Append(", ");
                    }
                }
                string columnName = store.AssociatedEntry.ColumnName;
                bool onlyDelimitWhenNecessary = change.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary;
                // Qualified output is the store's insertable name, a dot and the column name, both
                // following the OnlyDelimitWhenNecessary setting.
                if (alwaysQualify)
                {
                    builder.Append(store.Entry.InsertableName(onlyDelimitWhenNecessary));
                    builder.Append(".");
                    builder.Append(columnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary));
                }
                else
                {
                    // Without forced qualification, only names marked as shared are qualified.
                    bool doQualify = existingColumnNames.Contains(columnName);
                    if(doQualify)
                    {
                        builder.Append(store.Entry.InsertableName(onlyDelimitWhenNecessary));
                        builder.Append(".");
                        builder.Append(columnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary));
                    }
                    else
                    {
                        builder.Append(columnName.DelimitSqlIdentifier(onlyDelimitWhenNecessary));
                    }
                }
            }
            return builder.ToString();
        }
    }
}
