namespace GarbeNix.SqlEditor.Refactoring
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows.Media;

    using ActiproSoftware.Text;
    using ActiproSoftware.Text.Lexing;

    using Garvibex.SchemaEngine.SchemaElements;

    using GarbeNix.Common.Collections.Generic;
    using GarbeNix.Common.Events;
    using GarbeNix.Common.Sql;
    using GarbeNix.SqlEditor.EditorServices.Adornments;
    using GarbeNix.SqlEditor.EditorServices.Outlining;
    using GarbeNix.SqlEditor.Helper;
    using GarbeNix.SqlEditor.Tokenization;
    using GarbeNix.SqlEditor.Tokenization.Entities;
    using GarbeNix.SqlEditor.Tokenization.Stores;

    /// <summary>
    /// Analyzes the statement at the caret and marks unresolved and ambiguous references.
    /// </summary>
    public class AutoQueryAnalyzer
    {
        /// <summary>
        /// The token id of a user defined identifier.
        /// </summary>
        private const int UserDefinedIdentifierTokenId = 11;

        /// <summary>
        /// The token id of the DECLARE keyword.
        /// </summary>
        private const int DeclareTokenId = 22;

        /// <summary>
        /// The editor
        /// </summary>
        private readonly ISqlEditor _editor;

        /// <summary>
        /// Analyzes the specified editor.
        /// </summary>
        /// <param name="editor">The editor.</param>
        public static void Analyze(ISqlEditor editor)
        {
            var aq = new AutoQueryAnalyzer(editor);
            aq.RunAnalysis();
        
            // The layer is cleared first so marks from a previous run do not remain once an error
            // is fixed.
            var manager = editor.AdornmentLayers.GetCleanManager(editor.AdornmentLayers.AutoErrors);
            if (aq.ErrorTextRanges.Count > 0)
            {
                // Ranges starting or ending at offset 0 are treated as unset and skipped, and a
                // range already overlapping a mark in the layer is not drawn again.
                foreach (TextRange tr in aq.ErrorTextRanges.Where(tr => tr.StartOffset != 0 && tr.EndOffset != 0 && !manager.OverlapsWith(tr)))
                {
                    manager.Add(AdornmentFactory.Squiggle(Colors.Red), tr);
                }
            }

            // Errors are added before information ranges, so where both overlap the red mark
            // wins.
            foreach (TextRange tr in aq.InformationTextRanges.Where(tr => tr.StartOffset != 0 && tr.EndOffset != 0 && !manager.OverlapsWith(tr)))
            {
                manager.Add(AdornmentFactory.Squiggle(Colors.Blue), tr);
            }
        }
        
        /// <summary>
        /// Prevents a default instance of the <see cref="AutoQueryAnalyzer"/> class from being created.
        /// </summary>
        /// <param name="editor">The editor.</param>
        /// <exception cref="System.ArgumentNullException"></exception>
        private AutoQueryAnalyzer(ISqlEditor editor)
        {
            if (editor == null) throw new ArgumentNullException("editor");
            _editor = editor;
            InformationTextRanges = new List<TextRange>();
            ErrorTextRanges = new List<TextRange>();
            UnresolvedColumns = new List<DataStoreColumn>();
            UnresolvedIdentifiers = new List<TokenStorage>();
            AmbiguousColumns = new List<DataStoreColumn>();
        }

        /// <summary>
        /// Runs the analysis.
        /// </summary>
        private void RunAnalysis()
        {
            var rts = _editor.TokenStoreProvider.GetTokenStore(_editor.CaretOffset);

            // No token store at the caret means there is no statement to analyze and all lists
            // stay empty.
            if (rts == null)
                return;

            #region short-circuit creates
            // Statements starting with CREATE are skipped, because the objects they define do not
            // yet exist in the schema.
            if (rts.Count > 0)
            {
                var firstKeyToken = rts[0];
                if (firstKeyToken != null)
                {
                    if (string.Equals(firstKeyToken.Text, "CREATE", StringComparison.OrdinalIgnoreCase))
                       return;
                }
            }
            #endregion

            var rtsRecursor = new Recursor<RecursiveTokenStore>();
            rtsRecursor.PreRecurseItem += new EventHandler<PreRecurseEventArgs<RecursiveTokenStore>>(_rtsRecursor_PreRecurseItem);
            rtsRecursor.RecurseWithTopLevelEvents(rts);
        }

        /// <summary>
        /// Gets the ambiguous columns.
        /// </summary>
        /// <value>The ambiguous columns.</value>
        public IList<DataStoreColumn> AmbiguousColumns { get; private set; }

        /// <summary>
        /// Gets the unresolved columns.
        /// </summary>
        /// <value>The unresolved columns.</value>
        public IList<DataStoreColumn> UnresolvedColumns { get; private set; }

        /// <summary>
        /// Gets the unresolved identifiers.
        /// </summary>
        /// <value>The unresolved identifiers.</value>
        public IList<TokenStorage> UnresolvedIdentifiers { get; private set; }

        /// <summary>
        /// Gets or sets the error text ranges.
        /// </summary>
        /// <value>The error text ranges.</value>
        public IList<TextRange> ErrorTextRanges { get; private set; }

        /// <summary>
        /// Gets or sets the information text ranges.
        /// </summary>
        /// <value>The information text ranges.</value>
        public IList<TextRange> InformationTextRanges { get; private set; }

        /// <summary>
        /// Handles the PreRecurseItem event of the _rtsRecursor control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="GarbeNix.Common.Events.PreRecurseEventArgs&lt;RecursiveTokenStore&gt;" /> instance containing the event data.</param>
        private void _rtsRecursor_PreRecurseItem(object sender, PreRecurseEventArgs<RecursiveTokenStore> e)
        {
            // These clauses hold names that are being defined or are parameters rather than
            // references, so checking them would flag valid text.
            if (e.Item.WordType == TokenWordType.CteColumnsClause || 
                e.Item.WordType == TokenWordType.TableSpecification ||
                e.Item.WordType == TokenWordType.DbccParameterList ||
                e.Item.WordType == TokenWordType.SubQueryColumnAliasListClause)
            {
                return;
            }

            // DATE* functions take datepart keywords such as day or month as bare arguments, which
            // would otherwise be reported as unresolved identifiers.
            if (e.Item.WordType == TokenWordType.FunctionParameterList &&
                e.Item.PreviousToken != null && e.Item.PreviousToken.WordType == TokenWordType.Function &&
                e.Item.PreviousToken.Text.StartsWith("DATE", StringComparison.OrdinalIgnoreCase))
            {
                return;
            }

            var sources = e.Item.DataStoreList;
            if (sources != null)
            {
                foreach (var column in sources.Where(ds => ds.Columns != null).SelectMany(ds => ds.Columns))
                {
                    if (column.IsAmbiguous)
                    {
                        _addAmbiguousColumn(column);
                    }
                    else if (!column.IsResolved)
                    {
                        _addUnresolvedColumn(column);
                    }
                }
            }

            foreach (RecursiveTokenStore rts in e.Item)
            {
                if (rts.WordType == TokenWordType.Identifier)
                {
                    // A cursor reference ends processing of this whole store, so identifiers and
                    // variables after it in the same store are not checked.
                    if (rts.IsCursorReference)
                        return;

                    PreRecurseIdentifier(rts);
                }
                else if (rts.WordType == TokenWordType.Variable)
                {
                    // The variable search is bounded by the end of the batch holding this token,
                    // so declarations in other batches are not found.
                    var var = VariableFinder.FindVariable(_editor, rts.Text, _editor.GetBatchEndOffsetFromOffset(rts.Range.EndOffset));
                    if (var != null)
                    {
                        // A variable counts as declared only if its declaration starts no later
                        // than the end of this use; a later DECLARE in the same batch still leaves
                        // it flagged.
                        if (var.Range.StartOffset <= rts.Range.EndOffset)
                        {
                            // all is hunky-dory
                            continue;    
                        }
                    }

                    UnresolvedIdentifiers.Add(new TokenStorage(rts.Text, rts.Range, rts.WordType));
                    _addErrorRange(rts.Range);
                }
            }
        }

        /// <summary>
        /// Pres the in recurse identifier.
        /// </summary>
        /// <param name="rts">The RTS.</param>
        private void PreRecurseIdentifier(RecursiveTokenStore rts)
        {
            bool isColumn = rts.AssociatedColumn != null;
            bool hasColumns = rts.HasColumns;
            bool isTable = rts.AssociatedEntry != null;

            // Only when the parser gave no column, column list, table or reserved-word meaning is
            // a column lookup by name attempted; a resolved match marks the token as a column.
            if (!isColumn && !hasColumns && !isTable && !rts.IsNonPureReservedWord)
            {
                DataStoreColumn col = rts.GetColumnForIdentifier(rts.Text, rts.Range, _editor.Broker, out _);

                if (col != null)
                {
                    if (col.IsAmbiguous)
                    {
                        _addAmbiguousColumn(col);
                    }
                    else if (!col.IsResolved)
                    {
                        _addUnresolvedColumn(col);
                    }
                    else
                    {
                        isColumn = true;
                    }
                }

            }

            string lText = rts.Text;
            
            // A bare "::" has no name left after stripping, so it is skipped rather than looked up
            // as an empty identifier.
            if (lText == "::")
            {
                // shouldn't get this from the parser anyway, but be safe
                return; 
            }

            // Only one kind of affix is stripped, in this order; a name that is only "." or "::"
            // is kept as is.
            if (lText.EndsWith(".", StringComparison.Ordinal) && lText.Length > 1)
            {
                // strip the trailing period (from a parser quirk)
                lText = lText.Substring(0, lText.Length - 1);
            }
            else if (lText.EndsWith("::", StringComparison.Ordinal) && lText.Length > 2)
            {
                // strip the trailing '::' (from a parser quirk)
                lText = lText.Substring(0, lText.Length - 2);
            }
            else if (lText.StartsWith("::", StringComparison.Ordinal) && lText.Length > 2)
            {
                // strip the leading '::' (from a parser quirk)
                lText = lText.Substring(2);
            }

            // might be a column that didn't actually the definition lookup (i.e. table.*)
            isColumn = CheckIsColumn(rts, lText, isColumn);

            // Only when no column matched is the schema engine asked; any entry for the name
            // counts as a table.
            if (!isColumn)
            {
                // if can't find a column or validate, try to find something in the schema engine
                var foundEntries = _editor.Broker.GetEntryListForIdentifier(lText);
                if (foundEntries != null && foundEntries.Any())
                {
                    isTable = true;
                }
            }

            // Temp table names starting with # are never flagged, since they need not exist in the
            // schema.
            if (!isColumn && !hasColumns && !isTable && !rts.Text.RemoveEnclosingDelimiters().StartsWith("#", StringComparison.Ordinal))
            {
                if (FindCursorReference(rts.Text, rts.Range.StartOffset, _editor.Document) == null)
                {
                    // can't find anything, must be unresolved
                    // add to the identifier list to try and do further checking later
                    if (!rts.IsNonPureReservedWord)
                    {
                        UnresolvedIdentifiers.Add(new TokenStorage(rts.Text, rts.Range, rts.WordType));
                        _addErrorRange(rts.Range);
                    }
                }
            }
        }

        /// <summary>
        /// Checks the column.
        /// </summary>
        /// <param name="rts">The RTS.</param>
        /// <param name="lText">The l text.</param>
        /// <param name="isColumn">if set to <c>true</c> [is column].</param>
        /// <returns></returns>
        private static bool CheckIsColumn(RecursiveTokenStore rts, string lText, bool isColumn)
        {
            // large table columns may not have been resolved in advance, so 
            // check this scope's DataStores for matching names
            foreach (DataStore ds in rts.AccessibleDataStores)
            {
                if (ds.IdentifierApplies(lText))
                {
                    var ids = lText.SplitToSqlIdentifierParts();

                    if (ids.Length > 0)
                    {
                        // check the column names
                        string lastPart = ids[ids.Length - 1];
                        // Only the last dotted part is compared, so "dbo.t.col" matches a column
                        // named col, ignoring case.
                        if (ds.Columns.Any(dsc => string.Equals(dsc.ColumnName, lastPart, StringComparison.OrdinalIgnoreCase)))
                        {
                            // matched a column name with the end of our identifier, that works
                            isColumn = true;
                            break;
                        }
                    }

                    // check for fallthrough, where the ds was discovered via its columns
                    if (ds.IdentifierApplies(lText + ".c"))
                    {
                        isColumn = true;
                        break;
                    }
                }
                else if (ds.IdentifierApplies(lText + ".c"))
                {
                    // check for fallthrough, where the ds was discovered via its columns
                    isColumn = true;
                    break;
                }
            }
            return isColumn;
        }

        /// <summary>
        /// Finds the cursor reference.
        /// </summary>
        /// <param name="cursorName">Name of the cursor.</param>
        /// <param name="maxOffset">The max offset.</param>
        /// <param name="document">The document.</param>
        /// <returns></returns>
        /// <exception cref="System.ArgumentNullException"></exception>
        public static EntityDeclaration FindCursorReference(string cursorName, int maxOffset, ICodeDocument document)
        {
            // A null cursor name is not checked here; only the document is required.
            if (document == null)
                throw new ArgumentNullException("document");

            var cursorNodeTracker = document.GetCursorKeywordNodeTracker();
            if (cursorNodeTracker == null)
                return null;

            var cursorNameNoDelims = cursorName.RemoveEnclosingDelimiters();

            foreach (SnapshotToken cursorKeywordSnapshot in cursorNodeTracker.GetData())
            {
                // Only cursors declared at or before the reference count, so a use above its
                // DECLARE stays unresolved.
                if (cursorKeywordSnapshot.Range.StartOffset > maxOffset)
                {
                    continue;
                }

                // The reader is placed at the CURSOR keyword, so the first reverse read yields the
                // token before it (the cursor name) and the second the one before that (DECLARE),
                // matching "DECLARE name CURSOR".
                var reader = document.CurrentSnapshot.GetReader(cursorKeywordSnapshot.Range.StartOffset);
                // A keyword at offset 0 has nothing before it, so it cannot be preceded by a name
                // and DECLARE.
                if (reader.Offset <= 0)
                {
                    continue;
                }

                var nextToken = InterestingTokenStream.ReadReverse(reader);

                // The reader must still have room to step back once more for the DECLARE token;
                // names are compared without enclosing delimiters and ignoring case.
                if (reader.Offset <= 0 || nextToken == null || nextToken.Id != UserDefinedIdentifierTokenId ||
                    !document.GetSafeSubstring(nextToken.TextRange).RemoveEnclosingDelimiters().Equals(cursorNameNoDelims, StringComparison.OrdinalIgnoreCase))
                {
                    continue;
                }

                var prevToken = InterestingTokenStream.ReadReverse(reader);
                if (prevToken == null || prevToken.Id != DeclareTokenId)
                {
                    continue;
                }

                int so = nextToken.StartOffset;
                // The token id alone is not enough; the text must also read DECLARE before a
                // declaration is returned.
                if (document.GetSafeSubstring(prevToken.TextRange).Equals("DECLARE", StringComparison.OrdinalIgnoreCase))
                {
                    // The declaration range runs from the start of the cursor name to the end of
                    // the CURSOR keyword.
                    return EntityDeclarationFactory.CreateCursorEntity(cursorName, document.CurrentSnapshot.Lines.IndexOf(so), new TextRange(so, cursorKeywordSnapshot.Range.EndOffset));
                }
            }

            return null;
        }

        /// <summary>
        /// Adds the ambiguous column.
        /// </summary>
        /// <param name="column">The column.</param>
        private void _addAmbiguousColumn(DataStoreColumn column)
        {
            AmbiguousColumns.Add(column);

            // Only the first source range is marked; a column with none is still recorded but gets
            // no blue mark.
            if (column.SourceRanges.Count > 0)
            {
                _addInfoRange(column.SourceRanges[0]);
            }
        }

        /// <summary>
        /// Adds the unresolved column.
        /// </summary>
        /// <param name="column">The column.</param>
        private void _addUnresolvedColumn(DataStoreColumn column)
        {
            UnresolvedColumns.Add(column);

            // When the column is unresolved we only want to add errors for unresolved columns that actually have
            // a source range.  If we are missing a source range then we will handle the error on the table name
            // instead.
            if (column.SourceRanges.Count > 0)
            {
                _addErrorRange(column.SourceRanges[0]);
            }
            else
            {
                var trTemp = column.ResolvableTextRange;
                if (trTemp.StartOffset != 0 && trTemp.EndOffset != 0)
                {
                    _addErrorRange(trTemp);
                }
            }
        }

        /// <summary>
        /// Adds the error range.
        /// </summary>
        /// <param name="textRange">The text range.</param>
        private void _addErrorRange(TextRange textRange)
        {
            // A range intersecting one already recorded is dropped, so the first error at a place
            // wins and nested tokens are not marked twice.
            if (ErrorTextRanges.Any(tr => tr.IntersectsWith(textRange)))
            {
                return;
            }

            ErrorTextRanges.Add(textRange);
        }

        /// <summary>
        /// Adds the information range.
        /// </summary>
        /// <param name="textRange">The text range.</param>
        private void _addInfoRange(TextRange textRange)
        {
            // Same rule as for errors: the first intersecting information range is kept and later
            // ones are ignored.
            if (InformationTextRanges.Any(tr => tr.IntersectsWith(textRange)))
            {
                return;
            }

            InformationTextRanges.Add(textRange);
        }
    }
}
