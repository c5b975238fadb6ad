/*
 * Produces quick info tooltips for SQL text under the pointer in an ActiproSoftware SyntaxEditor
 * view. GetContext captures the token, offset and owning editor in a QuickInfoContext.
 * RequestSession then takes the caret token from the editor's token store and routes it by word
 * type to handlers for identifiers and aliases, built-in keywords, variables and the * wildcard.
 * Handlers build HTML from images, headings, &nbsp; spacers and <br/> breaks, or reuse tips cached
 * in IntelliPromptCache. Some also redraw adornment layers or write results back onto the token,
 * and a null or empty result opens no session.
 */
using System;
using System.Collections.Generic;
using System.Text;
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using GarbeNix.Common.Sql;
using GarbeNix.SqlEditor.Categorization;
using GarbeNix.SqlEditor.EditorServices;
using GarbeNix.SqlEditor.EditorServices.Adornments;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.Options;
using GarbeNix.SqlEditor.Refactoring;
using GarbeNix.SqlEditor.Tokenization;
using GarbeNix.SqlEditor.Tokenization.Entities;
using GarbeNix.SqlEditor.Tokenization.Stores;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace GarbeNix.SqlEditor.IntelliPrompt.QuickInfo
{
    using System.Linq;
    internal class SqlQuickInfoProvider
        : QuickInfoProviderBase
    {
        /// <summary>
        /// Returns null, which stops quick info, in four cases: no token lies at the offset, the
        /// view has no SQL editor, quick info is off in the completion options, or the editor's
        /// broker has no primary container. Only when none of these holds is a context built from
        /// the token, offset and editor.
        /// </summary>
        public override object GetContext(IEditorView view, int offset)
        {
            // Validate the argument
            if (view == null)
            {
                throw new ArgumentNullException("view");
            }

            var token = view.CurrentSnapshot.GetReader(offset).ReadToken();
            if (token == null)
            {
                return null;
            }
            ISqlEditor editor = view.GetEditor();
            if (editor == null || !editor.OptionsProvider.CompletionOptions.QuickInfoEnabled)
            {
                return null;
            }
            if (editor.Broker.PrimaryContainer == null)
            {
                return null;
            }

            return new QuickInfoContext(token, offset, editor);
        }

        /// <summary>
        /// A session opens only when three things hold: the context is a QuickInfoContext, the
        /// token store at the stored offset has a caret token, and the built content is non-empty.
        /// Any other context type leaves qic null, so the null-conditional chain yields a null
        /// store and false is returned.
        /// </summary>
        protected override bool RequestSession(IEditorView view, object context)
        {
            // Validate the argument
            if (view == null)
            {
                throw new ArgumentNullException("view");
            }

            QuickInfoContext qic = context as QuickInfoContext;
            // The token store is looked up at the offset saved in the context, not at any newer
            // pointer position.
            RecursiveTokenStore rts = qic?.Editor.TokenStoreProvider.GetTokenStore(qic.Offset);
            if (rts?.CaretToken == null)
            {
                return false;
            }
            // Building the content can redraw adornments and update the token even when the result
            // is empty and no session opens.
            string contentText = _handleIntellipromptQuickInfo(rts, view.CurrentSnapshot, qic);
            if (string.IsNullOrEmpty(contentText))
            {
                return false;
            }

            // Create the IntelliPrompt session
            IntelliPromptContentProvider contentProvider = ContentProviderFactory.CreateContentProvider(contentText);
            IntelliPromptSessionBase session = new QuickInfoSession
            {
                Content = contentProvider.GetContent(),
                Context = context
            };

            // Open the session in the view
            session.Open(view, rts.CaretToken.Range);
            return true;
        }

        /// <summary>
        /// Declares QuickInfoContext as the only context type handled, matching the object
        /// GetContext returns.
        /// </summary>
        protected override IEnumerable<Type> ContextTypes
        {
            get
            {
                yield return typeof(QuickInfoContext);
            }
        }

        /// <summary>
        /// Dispatches on the caret token's word type and returns tooltip HTML or null. The siblings
        /// under the same parent store are read first. The wildcard and identifier handlers need
        /// them to recognize a qualified star such as t.*, which arrives as the tokens t. and *.
        /// </summary>
        private static string _handleIntellipromptQuickInfo(RecursiveTokenStore rts, ITextSnapshot snapshot,
            QuickInfoContext context)
        {
            // The store passed in is replaced by its own caret token; if that is null, no tooltip
            // is produced.
            rts = rts?.CaretToken;
            if (rts == null)
            {
                return null;
            }
            int offset = context.Offset;
            ISqlEditor editor = context.Editor;
            //Get Siblings
            RecursiveTokenStore rtsParent = rts.ParentStore;
            string rtsNextSiblingText = string.Empty;
            string rtsPreviousSiblingText = string.Empty;
            TokenWordType rtsPreviousSiblingType = TokenWordType.Unknown;
            // Without a parent the sibling text stays empty and the type stays Unknown, so the
            // qualified-star checks below cannot match.
            if (rtsParent != null)
            {
                // The bounds checks keep i+1 and i-1 inside the parent. A token at either end
                // leaves that sibling empty, and a null sibling entry also yields empty text.
                int i = rtsParent.IndexOf(rts);
                if (i < rtsParent.Count - 1)
                {
                    RecursiveTokenStore rtsNext = rtsParent[i + 1];
                    rtsNextSiblingText = rtsNext?.Text ?? string.Empty;
                }
                if (i > 0)
                {
                    RecursiveTokenStore rtsPrev = rtsParent[i - 1];
                    if (rtsPrev != null)
                    {
                        rtsPreviousSiblingText = rtsPrev.Text ?? string.Empty;
                        rtsPreviousSiblingType = rtsPrev.WordType;
                    }
                }
            }

            // When the handler returns false this falls through to null, for example for a #
            // temporary name with no resolved store.
            if (rts.WordType == TokenWordType.Identifier || rts.WordType == TokenWordType.Alias)
            {
                string content;
                if (HandleQuickInfoForIdentifier(rts, snapshot, context, rtsNextSiblingText, rtsParent, editor, offset, out content))
                {
                    return content;
                }
            }
            else if (rts.WordType == TokenWordType.Function || rts.WordType == TokenWordType.BuiltInFunction
                     || rts.WordType == TokenWordType.DbccKeyword || rts.WordType == TokenWordType.ReservedWord
                     || rts.WordType == TokenWordType.SystemVariable)
            {
                string content;
                // Functions, built-ins, DBCC keywords, reserved words and system variables share
                // one lookup by token text in the built-in keyword table; an unknown word produces
                // no tooltip.
                if (HandleQuickInfoForBuiltInFunction(rts, out content))
                {
                    return content;
                }
            }
            else if (rts.WordType == TokenWordType.Variable)
            {
                // Variables return directly, null or not, without reaching the final return.
                return HandleQuickInfoForVariable(rts, context, editor);
            }
            else if (rts.WordType == TokenWordType.Operator && rtsParent != null)
            {
                string content;
                // Operators are considered only when there is a parent store, because the star's
                // columns come from the parent's readable cursor-accessible data stores.
                if (HandleQuickInfoForWildcard(rts, rtsPreviousSiblingType, rtsPreviousSiblingText, rtsParent, out content))
                {
                    return content;
                }
            }
            return null;
        }

        /// <summary>
        /// Handles the * operator in two shapes. In the first, the previous sibling is an
        /// identifier longer than one character ending in a dot; for example t. gives t.*. The
        /// first readable store whose IdentifierApplies accepts t.* supplies the columns. If none
        /// does, a null store list yields the invalid-selection tooltip. Any other * lists all
        /// readable stores. Non-star operators return false.
        /// </summary>
        private static bool HandleQuickInfoForWildcard(RecursiveTokenStore rts, TokenWordType rtsPreviousSiblingType, string rtsPreviousSiblingText, RecursiveTokenStore rtsParent, out string content)
        {
            if (rts.Text == "*")
            {
                if (rtsPreviousSiblingType == TokenWordType.Identifier && rtsPreviousSiblingText.EndsWith(".", StringComparison.Ordinal) && rtsPreviousSiblingText.Length > 1)
                {
                    string text = rtsPreviousSiblingText + "*";
                    foreach (DataStore ds in rtsParent.ReadableCursorAccessibleDataStores)
                    {
                        if (ds.IdentifierApplies(text))
                        {
                            List<DataStore> stores = new List<DataStore>(1) { ds };
                            content = _getSelectStarToolTip(text, stores);
                            return true;
                        }
                    }
                    content = _getSelectStarToolTip(text, null);
                    return true;
                }
                content = _getSelectStarToolTip(rts.Text, rtsParent.ReadableCursorAccessibleDataStores);
                return true;

            }
            content = null;
            return false;
        }

        /// <summary>
        /// Looks up the declaration twice. The first call passes the offset one past the token's
        /// end; a hit marks the declaration in the editor and returns its InfoTip. Otherwise the
        /// search is repeated with the end offset of the token's batch. A declaration found there
        /// that starts before the token ends gets no tooltip. Finding none, or one that starts
        /// after the token, gives the Undeclared Variable tooltip.
        /// </summary>
        private static string HandleQuickInfoForVariable(RecursiveTokenStore rts, QuickInfoContext context, ISqlEditor editor)
        {
            EntityDeclaration vdl = VariableFinder.FindVariable(editor, rts.Text, rts.Range.EndOffset + 1);
            if (vdl != null)
            {
                _highlightVariableDeclarationRange(vdl, context.Editor);
                return vdl.InfoTip;
            }
            vdl = VariableFinder.FindVariable(editor, rts.Text, editor.GetBatchEndOffsetFromOffset(rts.Range.EndOffset));
            if (vdl != null)
            {
                if (vdl.Range.StartOffset < rts.Range.EndOffset)
                {
                    return null;
                }
            }
            return _getUndeclaredVariableTooltip(rts.Text);
        }

        private static bool HandleQuickInfoForBuiltInFunction(RecursiveTokenStore rts, out string content)
        {
            // The keyword's Description is returned unchanged, so a null description still counts
            // as handled and ends with no tooltip.
            BuiltInKeyword keyword = BuiltInKeywordIdentifier.Instance.GetBuiltInKeyword(rts.Text);
            if (keyword != null)
            {
                content = keyword.Description;
                return true;
            }
            content = null;
            return false;
        }

        /// <summary>
        /// Resolves an identifier or alias through the state attached to the token: its associated
        /// data store, column, CLR column member and schema entry, in that order of preference. The
        /// first check mirrors the wildcard handler from the identifier side: hovering t. when the
        /// next sibling is * describes t.* the same way. Anything not settled here goes to the
        /// overload that takes the associated entry.
        /// </summary>
        private static bool HandleQuickInfoForIdentifier(RecursiveTokenStore rts, ITextSnapshot snapshot, QuickInfoContext context, string rtsSiblingText, RecursiveTokenStore rtsParent, ISqlEditor editor, int offset, out string content)
        {
            DataStore ds;

            // Length > 1 excludes a lone dot, and rtsParent must exist because its readable stores
            // are searched.
            if (string.Equals(rtsSiblingText, "*", StringComparison.Ordinal) && rts.Text.EndsWith(".", StringComparison.Ordinal) && rts.Text.Length > 1 && rtsParent != null)
            {
                string intellipromptSelectStarText = rts.Text + "*";
                foreach (DataStore tempDs in rtsParent.ReadableCursorAccessibleDataStores)
                {
                    if (tempDs.IdentifierApplies(intellipromptSelectStarText))
                    {
                        List<DataStore> stores = new List<DataStore>(1) { tempDs };
                        content = _getSelectStarToolTip(intellipromptSelectStarText, stores);
                        return true;
                    }
                }
                content = _getSelectStarToolTip(intellipromptSelectStarText, null);
                return true;
            }
            ds = rts.AssociatedDataStore;
            DataStoreColumn storecolumn = rts.AssociatedColumn;
            ClrMemberSysEntry cmse = rts.AssociatedColumnMember;
            SysEntry associatedEntry = rts.AssociatedEntry;
            // If hasColumns is true, ds cannot be null; the alias branch below relies on this when
            // it reads ds.Identifier.
            bool hasColumns = ds?.Columns != null && ds.Columns.Count > 0;
            if (ds != null)
            {
                // CTE definitions and references take priority over any column or entry also
                // attached to the token.
                if (ds.StoreType == DataStoreType.CteReference || ds.StoreType == DataStoreType.Cte)
                {
                    content = _getCTEorSubQueryStoreToolTip(rts, ds, TokenWordType.CteReference);
                    return true;
                }
            }
            // A resolved column wins for tokens that are not aliases. A CLR member with a cache
            // entry supplies its cached tip. Otherwise, when column heritage markers are on, the
            // column's source ranges are highlighted before the column tip is built.
            if (storecolumn != null && rts.WordType != TokenWordType.Alias)
            {
                if (cmse != null)
                {
                    IntelliPromptCache ipc = IntelliPromptCache.GetIntelliPromptCacheForEntry(cmse, editor.Broker);
                    if (ipc != null)
                    {
                        content = ipc.QuickInfoTip;
                        return true;
                    }
                }
                if (editor.OptionsProvider.CompletionOptions.ColumnHeritageMarkersEnabled)
                {
                    _highlightDataStoreColumnTextRanges(storecolumn, context.Editor);
                }
                content = storecolumn.ColumnTip(context.Editor);

                return true;
            }
            // With no schema entry, a store that has columns is described directly. An alias of a
            // named store gets the alias tooltip; anything else, including an alias whose store
            // has no identifier, is shown as a sub query.
            if (associatedEntry == null)
            {
                if (hasColumns)
                {
                    if (rts.WordType == TokenWordType.Alias)
                    {
                        if (!string.IsNullOrEmpty(ds.Identifier))
                        {
                            content = _getAliasToolTip(rts, ds, null, context.Editor);
                            return true;
                        }
                    }
                    content = _getCTEorSubQueryStoreToolTip(rts, ds, TokenWordType.SubQuery);
                    return true;
                }
                // Both remaining paths delegate the same way; on this one associatedEntry is null.
                return HandleQuickInfoForIdentifier(rts, snapshot, context, rtsParent, editor, offset, out content, associatedEntry);
            }
            return HandleQuickInfoForIdentifier(rts, snapshot, context, rtsParent, editor, offset, out content, associatedEntry);
        }

        /// <summary>
        /// Continues identifier resolution. An alias outside a subquery column alias list gets the
        /// alias tooltip built from the token's own column. Otherwise the order is: a
        /// cursor-accessible store whose simple name matches the text ignoring case, then a cursor
        /// declaration, a three-part CLR member, and finally the schema entry tooltip. Names that
        /// start with # once undelimited skip all but the first check and return false.
        /// </summary>
        private static bool HandleQuickInfoForIdentifier(RecursiveTokenStore rts, ITextSnapshot snapshot, QuickInfoContext context, RecursiveTokenStore rtsParent, ISqlEditor editor, int offset, out string content, SysEntry associatedEntry)
        {
            // True when the parent is a subquery column alias list. Aliases there continue down
            // the identifier path, where GetEntryColumnTooltip can describe them through their
            // resolved column.
            bool usedSubqueryColumnAliasListClauseOrder = rtsParent != null && rtsParent.WordType == TokenWordType.SubQueryColumnAliasListClause;
            if (rts.WordType == TokenWordType.Alias && !usedSubqueryColumnAliasListClauseOrder)
            {
                content = _getAliasToolTip(rts, null, null, context.Editor);
                return true;
            }
            else
            {
                // The token store is fetched again at the hover offset, so the stores searched are
                // those in scope there. The loop returns on its first match.
                RecursiveTokenStore cts = editor.TokenStoreProvider.GetTokenStore(offset);
                if (cts != null && !string.IsNullOrEmpty(rts.Text))
                {
                    foreach (DataStore cursorStore in cts.CursorAccessibleDataStores.Where(ds => string.Equals(ds.SimpleName, rts.Text, StringComparison.OrdinalIgnoreCase)))
                    {
                        content = _getDataStoreReferenceTooltip(cursorStore);
                        return true;
                    }
                }
                // Temporary table names get no cursor, CLR or entry lookup here; control reaches
                // the final false return.
                if (rts.Text.UndelimitSqlIdentifier().StartsWith("#", StringComparison.Ordinal))
                {
                }
                else
                {
                    EntityDeclaration cursorDeclaration = null;
                    if (!string.IsNullOrEmpty(rts.Text))
                    {
                        //Assume this is an ambiguous reference to a cursor.
                        cursorDeclaration = AutoQueryAnalyzer.FindCursorReference(rts.Text, rts.Range.StartOffset, snapshot.Document as ICodeDocument);
                    }
                    // A found cursor declaration is highlighted in the editor. IsCursorReference
                    // is then set on the token before the declaration's InfoTip is returned.
                    if (cursorDeclaration != null)
                    {
                        _highlightVariableDeclarationRange(cursorDeclaration, context.Editor);
                        rts.IsCursorReference = true;
                        content = cursorDeclaration.InfoTip;
                        return true;
                    }
                    // Check for CLR member name in the form of assembly-name.class-name.method-name
                    if (HandleQuickInfoForClrMember(rts, editor, out content))
                    {
                        return true;
                    }
                    // Reached when nothing else matched; this call may still look up an entry and
                    // store it on the token.
                    content = _getEntryTooltip(rts, associatedEntry, context.Editor);
                    return true;
                }
            }
            content = null;
            return false;
        }

        /// <summary>
        /// Applies only when CLR member reflection is enabled and the text has exactly three SQL
        /// identifier parts. For example, a.b.c splits into assembly a, class b and method c.
        /// Assembly entries named a are listed using the editor's comparison options. Classes and
        /// methods match by name ignoring case, and the first matching method's tip is returned.
        /// </summary>
        private static bool HandleQuickInfoForClrMember(RecursiveTokenStore rts, ISqlEditor editor, out string content)
        {
            if (editor.OptionsProvider.CompletionOptions.UseClrMemberReflection)
            {
                string[] parts = rts.Text.SplitToSqlIdentifierParts();
                if (parts.Length == 3 && (editor.Broker?.PrimaryContainer != null))
                {
                    foreach (
                        SysEntry entry in
                            editor.Broker.PrimaryContainer.GetEntryListByClassAndName(DatabaseObjectClass.Assembly,
                                parts[0], editor.OptionsProvider.ComparisonOptions))
                    {
                        SysAssembly assembly = entry as SysAssembly;
                        if (assembly != null)
                        {
                            foreach (SysAssemblyClass c in assembly.Classes.Where(x => string.Equals(x.Name, parts[1], StringComparison.OrdinalIgnoreCase)))
                            {
                                foreach (SysAssemblyClassMethod m in c.Methods.Where(x => string.Equals(x.Name, parts[2], StringComparison.OrdinalIgnoreCase)))
                                {
                                    // A cache held in the method's Tag is reused; otherwise a new
                                    // cache is built with default qualification options and the
                                    // editor's completion options.
                                    IntelliPromptCache ipc = m.Tag as IntelliPromptCache ?? new IntelliPromptCache(m, new QualificationOptions(false, false, String.Empty, String.Empty, String.Empty),
                                            editor.OptionsProvider.CompletionOptions, editor.Broker);
                                    content = ipc.QuickInfoTip;
                                    return true;
                                }
                            }
                            // Only the first entry that is a SysAssembly is searched. If it holds
                            // no matching method, the loop stops and false is returned.
                            break;
                        }
                    }
                }
            }
            content = null;
            return false;
        }

        /// <summary>
        /// Clears the refactoring adornment layers, then marks the whole declaration range with the
        /// Source adornment in the column data sources layer.
        /// </summary>
        private static void _highlightVariableDeclarationRange(EntityDeclaration vdl, ISqlEditor editor)
        {
            editor.AdornmentLayers.ClearRefactoringLayers();
            editor.AdornmentLayers.GetCleanManager(editor.AdornmentLayers.ColumnDataSources).Add(AdornmentFactory.Source, vdl.Range);
        }

        /// <summary>
        /// Clears the refactoring layers, then draws column heritage markers in two layers. In the
        /// column sources layer, each source range that does not overlap an existing adornment is
        /// marked: the first added gets FirstColumn and later ones SecondColumn. In the column data
        /// sources layer, every column source's original range is marked: blue squiggles if the
        /// column or its type is ambiguous, Source otherwise.
        /// </summary>
        private static void _highlightDataStoreColumnTextRanges(DataStoreColumn column, ISqlEditor editor)
        {
            editor.AdornmentLayers.ClearRefactoringLayers();
            var cds = editor.AdornmentLayers.GetCleanManager(editor.AdornmentLayers.ColumnSources);
            if (column.SourceRanges.Count > 0)
            {
                bool first = true;
                foreach (TextRange tr in column.SourceRanges)
                {
                    // A skipped overlapping range does not use up the first marker, so FirstColumn
                    // goes to the first range actually added.
                    if (!cds.OverlapsWith(tr))
                    {
                        if(first)
                        {
                            cds.Add(AdornmentFactory.FirstColumn, tr);
                            first = false;
                        }
                        else
                        {
                            cds.Add(AdornmentFactory.SecondColumn, tr);
                        }
                    }
                }
            }
            cds = editor.AdornmentLayers.GetCleanManager(editor.AdornmentLayers.ColumnDataSources);
            if(column.IsAmbiguous || column.TypeIsAmbiguous)
            {
                foreach(DataStoreColumnSource dcs in column.ColumnSources)
                {
                    cds.Add(AdornmentFactory.Squiggle(System.Windows.Media.Colors.Blue), dcs.OriginalDataSourceRange);
                }
            }
            else
            {
                foreach (DataStoreColumnSource dcs in column.ColumnSources)
                {
                    cds.Add(AdornmentFactory.Source, dcs.OriginalDataSourceRange);
                }
            }
        }

        /// <summary>
        /// Builds the Reference tooltip for a data store found by simple name. The label is alias
        /// (Alias for identifier) when both exist, otherwise whichever one is set, and nothing when
        /// neither is. All columns, hidden ones included, follow under a Columns heading.
        /// </summary>
        private static string _getDataStoreReferenceTooltip(DataStore ds)
        {
            StringBuilder sb = new StringBuilder(128);
            int refrenceImageIndex = SqlImageHelper.GetImageIndex(TokenWordType.Alias);
            // Headers throughout this class follow one layout: image, space, heading, then seven
            // &nbsp; before the value.
            sb.Append(IntelliPromptCache.Image(refrenceImageIndex))
                .Append(" ")
                .Append(IntelliPromptCache.Heading(@"Reference"))
                .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");

            bool hasAlias = !string.IsNullOrEmpty(ds.Alias);
            bool hasName = !string.IsNullOrEmpty(ds.Identifier);
            if (hasAlias && hasName)
            {
                sb.Append(ds.Alias.DelimitSqlIdentifier());
                sb.Append(@" (Alias for ").Append(IntelliPromptCache.TypeDescription(ds.Identifier.DelimitSqlIdentifier())).Append(@")");
            }
            else if (hasName)
            {
                sb.Append(IntelliPromptCache.TypeDescription(ds.Identifier.DelimitSqlIdentifier()));
            }
            else if (hasAlias)
            {
                sb.Append(IntelliPromptCache.TypeDescription(ds.Alias.DelimitSqlIdentifier()));
            }
            _appendDataStoreColumnsToToolTip(ds, sb, true, true);
            return sb.ToString();
        }

        /// <summary>
        /// A failure-styled header followed by the raw variable name, with no delimiting or
        /// escaping applied.
        /// </summary>
        private static string _getUndeclaredVariableTooltip(string variablename)
        {
            StringBuilder sb = new StringBuilder(128);
            int refrenceImageIndex = SqlImageHelper.GetImageIndex(TokenWordType.UnknownIdentifier);
            sb.Append(IntelliPromptCache.Image(refrenceImageIndex))
                .Append(" ")
                .Append(IntelliPromptCache.FailureHeading(@"Undeclared Variable"))
                .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
            sb.Append(variablename);
            return sb.ToString();
        }

        #region Entry Tooltip Helpers

        /// <summary>
        /// When no entry is attached yet, column resolution is tried first, and a handled result,
        /// even null, ends here. Otherwise separators are trimmed before the broker lookup: dbo.
        /// becomes dbo, x:: becomes x, ::x becomes x, and :: alone yields nothing. The first entry
        /// found is written to rts.AssociatedEntry, so the token carries it from then on.
        /// </summary>
        private static string _getEntryTooltip(RecursiveTokenStore rts, SysEntry associatedEntry,
            ISqlEditor editor)
        {

            if (associatedEntry == null)
            {
                string content;
                if (GetEntryColumnTooltip(rts, editor, out content))
                {
                    return content;
                }

                string text = rts.Text;
                if (text == "::")
                {
                    return null;
                }
                if (text.EndsWith(".", StringComparison.Ordinal) && text.Length > 1)
                {
                    text = text.Substring(0, text.Length - 1);
                }
                else if (text.EndsWith("::", StringComparison.Ordinal) && text.Length > 2)
                {
                    text = text.Substring(0, text.Length - 2);
                }
                else if (text.StartsWith("::", StringComparison.Ordinal) && text.Length > 2)
                {
                    text = text.Substring(2);
                }
                var entry = editor.Broker.GetEntryListForIdentifier(text)?.FirstOrDefault();
                if (entry != null)
                {
                    associatedEntry = entry;
                    rts.AssociatedEntry = associatedEntry;
                }
            }
            return GetEntryTooltip(rts, associatedEntry, editor);
        }

        /// <summary>
        /// Returning true stops the caller, with or without content. In a CTE column list, the CTE
        /// Column Name tooltip is returned. Under a parent outside the listed contexts (subquery,
        /// parameter, pivot, values, insert, output, merge, CTE subquery, OVER), it returns true
        /// with null content, which suppresses the tooltip. Inside those contexts, a resolved
        /// column gives the column tooltip. Otherwise, or with no parent store, false lets the
        /// caller look up a schema entry.
        /// </summary>
        private static bool GetEntryColumnTooltip(RecursiveTokenStore rts, ISqlEditor editor, out string content)
        {
            if (rts.ParentStore != null)
            {
                TokenWordType parentType = rts.ParentStore.WordType;
                if (parentType == TokenWordType.CteColumnsClause)
                {
                    content = GetEntryTooltipForCteColumnsClause(rts);
                    return true;
                }
                if (!(parentType == TokenWordType.SubQueryColumnAliasListClause
                      || parentType == TokenWordType.FunctionParameterList
                      || parentType == TokenWordType.SubQuery
                      || parentType == TokenWordType.ScalarSubQuery
                      || parentType == TokenWordType.PivotClause
                      || parentType == TokenWordType.UnpivotClause
                      || parentType == TokenWordType.CorrelatedSubQuery
                      || parentType == TokenWordType.ValuesList
                      || parentType == TokenWordType.InsertTargetColumnsList
                      || parentType == TokenWordType.OutputIntoClause
                      || parentType == TokenWordType.MergeInsertColumnsClause
                      || parentType == TokenWordType.CteSubQuery
                      || parentType == TokenWordType.OverClause))
                {
                    content = null;
                    return true;
                }
                ClrMemberSysEntry cmse;
                // The column is resolved from the token's text and range through the editor's
                // broker, which also reports the CLR member behind the column, if any.
                DataStoreColumn column = rts.GetColumnForIdentifier(rts.Text, rts.Range, editor.Broker, out cmse);
                if (column != null)
                {
                    content = GetEntryTooltipForColumn(rts, editor, cmse, column, parentType);
                    return true;
                }
            }
            content = null;
            return false;
        }

        /// <summary>
        /// With an entry, three cases apply. A virtual-source store with its own entry uses the
        /// virtual entry tooltip built from the undelimited text. Synonyms and resolved objects go
        /// through the synonym helper. Any other entry uses its cached quick info, which may be
        /// null. Without an entry, a # name gets no tooltip and anything else is reported as an
        /// Unknown Identifier.
        /// </summary>
        private static string GetEntryTooltip(RecursiveTokenStore rts, SysEntry associatedEntry, ISqlEditor editor)
        {
            if (associatedEntry != null)
            {
                if (rts.AssociatedDataStore?.AssociatedEntry != null
                    && rts.AssociatedDataStore.StoreType == DataStoreType.VirtualSource)
                {
                    return IntelliPromptCache.GetVirtualEntryTooltip(rts.Text.RemoveEnclosingDelimiters(),
                        rts.AssociatedDataStore.AssociatedEntry,
                        editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary);
                }
                if (associatedEntry is SysSynonym || associatedEntry is IResolvedObject)
                {
                    return _handleSynonymTooltip(associatedEntry, editor);
                }
                return IntelliPromptCache.GetIntelliPromptCacheForEntry(associatedEntry, editor.Broker)?.QuickInfoTip;
            }
            if (rts.Text.RemoveEnclosingDelimiters().StartsWith("#", StringComparison.Ordinal))
            {
                //we have a temp because we couldn't find the #table.
            }
            else
            {
                StringBuilder sb = new StringBuilder(128);
                int element = SqlImageHelper.GetImageIndex(TokenWordType.UnknownIdentifier);
                sb.Append(IntelliPromptCache.Image(element))
                    .Append(" ")
                    .Append(IntelliPromptCache.FailureHeading(@"Unknown Identifier"))
                    .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                sb.Append(rts.Text);
                return sb.ToString();
            }
            return null;
        }

        /// <summary>
        /// A CLR member's cached tip takes precedence. Heritage markers are drawn only for
        /// ambiguous or resolved columns, and only when the option is on. Inside a subquery column
        /// alias list, the column is shown as an alias rather than with its column tip.
        /// </summary>
        private static string GetEntryTooltipForColumn(RecursiveTokenStore rts, ISqlEditor editor, SysEntry cmse, DataStoreColumn column, TokenWordType twt)
        {
            if (cmse != null)
            {
                IntelliPromptCache ipc = IntelliPromptCache.GetIntelliPromptCacheForEntry(cmse, editor.Broker);
                if (ipc != null)
                {
                    return ipc.QuickInfoTip;
                }
            }
            if (column.IsAmbiguous || column.IsResolved)
            {
                if (editor.OptionsProvider.CompletionOptions.ColumnHeritageMarkersEnabled)
                {
                    _highlightDataStoreColumnTextRanges(column, editor);
                }
            }
            if (twt == TokenWordType.SubQueryColumnAliasListClause)
            {
                return _getAliasToolTip(rts, null, column, editor);
            }
            return column.ColumnTip(editor);
        }

        /// <summary>
        /// Uses the CTE reference icon and shows the name delimited as a SQL identifier.
        /// </summary>
        private static string GetEntryTooltipForCteColumnsClause(RecursiveTokenStore rts)
        {
            int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.CteReference);
            StringBuilder sb = new StringBuilder(64);
            sb.Append(IntelliPromptCache.Image(imageIndex))
                .Append(" ")
                .Append(IntelliPromptCache.Heading(@"CTE Column Name"))
                .Append(@"&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
                .Append(rts.Text.DelimitSqlIdentifier());
            return sb.ToString();
        }
        #endregion

        #region ToolTip Building Helpers

        /// <summary>
        /// Returns the entry's cached quick info only when a non-empty base object name is found,
        /// taken from the synonym or else from the resolved object. The name is not displayed; it
        /// only gates the result.
        /// </summary>
        private static string _handleSynonymTooltip(SysEntry associatedEntry,
            ISqlEditor editor)
        {
            string entryName = string.Empty;

            SysSynonym synonym = associatedEntry as SysSynonym;
            IntelliPromptCache ipc;
            if (synonym != null)
            {
                entryName = synonym.BaseObjectName;
            }
            else
            {
                IResolvedObject resolved = associatedEntry as IResolvedObject;
                if (resolved != null)
                {
                    entryName = resolved.BaseObjectName;
                }
            }
            ipc = IntelliPromptCache.GetIntelliPromptCacheForEntry(associatedEntry, editor.Broker);
            if (!string.IsNullOrEmpty(entryName) && ipc != null)
            {
                return ipc.QuickInfoTip;
            }
            return null;
        }

        /// <summary>
        /// Builds the Alias tooltip in one of three modes. Given a store, it is a table alias:
        /// alias (Alias for identifier) plus all columns. Given a column, the tabular labels are
        /// used. With neither, the token's own column is used with the Expression Alias or
        /// Identifier Alias labels. An expression source shows the HTML of its original range
        /// (GetHtmlContent with 60), an identifier source shows store.column, and no source shows
        /// the reconstituted text.
        /// </summary>
        private static string _getAliasToolTip(RecursiveTokenStore rts, DataStore associatedStore,
                                               DataStoreColumn associatedColumn, ISqlEditor editor)
        {
            StringBuilder sb = new StringBuilder(128);
            int refrenceImageIndex = SqlImageHelper.GetImageIndex(TokenWordType.Alias);
            sb.Append(IntelliPromptCache.Image(refrenceImageIndex))
                .Append(" ")
                .Append(IntelliPromptCache.Heading(@"Alias"))
                .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
            if (associatedStore != null)
            {
                sb.Append(associatedStore.Alias.DelimitSqlIdentifier());
                sb.Append(@" (Alias for ").Append(IntelliPromptCache.TypeDescription(associatedStore.Identifier.DelimitSqlIdentifier())).Append(@")");
                _appendDataStoreColumnsToToolTip(associatedStore, sb, true, true);
            }
            else if (associatedColumn != null)
            {
                // Only the first column source is described, even when several exist.
                DataStoreColumnSource cds = associatedColumn.ColumnSources.Count > 0 ? associatedColumn.ColumnSources[0] : null;
                if (cds != null && cds.IsExpression)
                {
                    sb.Append(rts.Text.DelimitSqlIdentifier());
                    sb.Append(@" (Tabular Expression Alias)");
                    sb.Append(@"<br/><br/>");
                    sb.Append(IntelliPromptCache.Heading(@"Source:")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    sb.Append(editor.ActiveView.GetHtmlContent(cds.OriginalDataSourceRange, 60));
                }
                else if (cds != null)
                {
                    sb.Append(rts.Text.DelimitSqlIdentifier());
                    sb.Append(@" (Tabular Identifier Alias)");
                    sb.Append(@"<br/><br/>");
                    sb.Append(IntelliPromptCache.Heading(@"Source:")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    sb.Append(cds.Store.InsertableName(false) + "." + associatedColumn.OriginalName.DelimitSqlIdentifier());
                }
                else
                {
                    sb.Append(rts.Text.ReconstituteSqlIdentifier());
                }
            }
            else
            {
                // This branch replaces the null parameter with the token's own column, so callers
                // that pass neither argument still get source details.
                associatedColumn = rts.AssociatedColumn;
                if (associatedColumn != null)
                {
                    bool hasColumnSource = associatedColumn.ColumnSources.Count > 0;
                    DataStoreColumnSource cds = hasColumnSource ? associatedColumn.ColumnSources[0] : null;
                    if (hasColumnSource && cds.IsExpression)
                    {
                        sb.Append(rts.Text.DelimitSqlIdentifier());
                        sb.Append(@" (Expression Alias)");
                        sb.Append(@"<br/><br/>");
                        sb.Append(IntelliPromptCache.Heading(@"Source:")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                        sb.Append(editor.ActiveView.GetHtmlContent(cds.OriginalDataSourceRange, 60));
                    }
                    else if (hasColumnSource)
                    {
                        sb.Append(rts.Text.DelimitSqlIdentifier());
                        sb.Append(@" (Identifier Alias)");
                        sb.Append(@"<br/><br/>");
                        sb.Append(IntelliPromptCache.Heading(@"Source:")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                        sb.Append(cds.Store.InsertableName(false) + "." + associatedColumn.OriginalName.DelimitSqlIdentifier());
                    }
                    else
                    {
                        sb.Append(rts.Text.ReconstituteSqlIdentifier());
                    }
                }
                else
                {
                    sb.Append(rts.Text.ReconstituteSqlIdentifier());
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// A null store returns only the reconstituted token text, with no header. Otherwise the
        /// header and name are written first. A CTE with no columns of its own takes them from the
        /// CteSubQuery sibling two places after the token. Every other store lists its own columns,
        /// hidden ones included.
        /// </summary>
        private static string _getCTEorSubQueryStoreToolTip(RecursiveTokenStore rts, DataStore associatedStore, TokenWordType wordType)
        {
            if (associatedStore == null)
            {
                return rts.Text.ReconstituteSqlIdentifier();
            }
            StringBuilder sb = new StringBuilder(128);
            bool isTempTable = CreateCteOrSubQueryStoreTooltipHeader(associatedStore, wordType, sb);
            AppendCteOrSubQueryStoreTooltipEntity(rts, associatedStore, wordType, sb, isTempTable);
            if (associatedStore.StoreType == DataStoreType.Cte)
            {
                if (associatedStore.Columns == null || associatedStore.Columns.Count == 0)
                {
                    RecursiveTokenStore rtsParent = rts.ParentStore;
                    if (rtsParent != null)
                    {
                        int index = rtsParent.IndexOf(rts);
                        // index < Count - 2 keeps index + 2 in range; for example, Count 5 allows
                        // index up to 2, which reads position 4.
                        if (index < rtsParent.Count - 2)
                        {
                            RecursiveTokenStore rtsCte = rtsParent[index + 2];
                            if (rtsCte != null && rtsCte.WordType == TokenWordType.CteSubQuery)
                            {
                                if (rtsCte.AssociatedDataStore != null)
                                {
                                    _appendDataStoreColumnsToToolTip(rtsCte.AssociatedDataStore, sb, true, true);
                                }
                            }
                        }
                    }
                }
                else
                {
                    _appendDataStoreColumnsToToolTip(associatedStore, sb, true, true);
                }
            }
            else
            {
                _appendDataStoreColumnsToToolTip(associatedStore, sb, true, true);
            }
            return sb.ToString();
        }

        /// <summary>
        /// For CTE references the name depends on what was hovered. A CTE store shows its effective
        /// name. Otherwise the undelimited token text is compared with the alias ignoring case:
        /// hovering the alias gives alias (Alias for identifier), and hovering the name gives
        /// identifier (Aliased as alias). Outside CTE references, temporary tables show their
        /// identifier and other stores their alias.
        /// </summary>
        private static void AppendCteOrSubQueryStoreTooltipEntity(RecursiveTokenStore rts, DataStore associatedStore, TokenWordType wordType,
            StringBuilder sb, bool isTempTable)
        {
            if (wordType == TokenWordType.CteReference)
            {
                if (associatedStore.StoreType == DataStoreType.Cte)
                {
                    if (associatedStore.EffectiveName != null)
                    {
                        sb.Append(associatedStore.EffectiveName.DelimitSqlIdentifier());
                    }
                    return;
                }
                string rtxText = rts.Text ?? string.Empty;
                rtxText = rtxText.UndelimitSqlIdentifier();
                bool hasAlias = !string.IsNullOrEmpty(associatedStore.Alias);
                bool hasName = !string.IsNullOrEmpty(associatedStore.Identifier);
                if (hasAlias && hasName && rtxText.Equals(associatedStore.Alias, StringComparison.OrdinalIgnoreCase))
                {
                    sb.Append(associatedStore.Alias.DelimitSqlIdentifier());
                    sb.Append(@" (Alias for ").Append(IntelliPromptCache.TypeDescription(associatedStore.Identifier.DelimitSqlIdentifier())).Append(@")");
                }
                else if (hasAlias && hasName)
                {
                    sb.Append(associatedStore.Identifier.DelimitSqlIdentifier());
                    sb.Append(@" (Aliased as ").Append(IntelliPromptCache.TypeDescription(associatedStore.Alias.DelimitSqlIdentifier())).Append(@")");
                }
                else if (hasName)
                {
                    sb.Append(associatedStore.Identifier.DelimitSqlIdentifier());
                }
                else if (hasAlias)
                {
                    sb.Append(associatedStore.Alias.DelimitSqlIdentifier());
                }
            }
            else
            {
                sb.Append(isTempTable ? associatedStore.Identifier.DelimitSqlIdentifier() : associatedStore.Alias.DelimitSqlIdentifier());
            }
        }

        /// <summary>
        /// Writes the heading and returns true only for a temporary table, meaning the undelimited
        /// identifier starts with #; the caller then shows the identifier instead of the alias.
        /// CteReference word types get Common Table Expression for a CTE store and CTE Reference
        /// otherwise. Other word types get Temporary Table, Sub Query, or Common Table Expression
        /// for CTE stores.
        /// </summary>
        private static bool CreateCteOrSubQueryStoreTooltipHeader(DataStore associatedStore, TokenWordType wordType, StringBuilder sb)
        {
            bool isTempTable = false;
            if (wordType == TokenWordType.CteReference)
            {
                if (associatedStore.StoreType == DataStoreType.Cte)
                {
                    int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.CteReference);
                    sb.Append(IntelliPromptCache.Image(imageIndex))
                        .Append(" ")
                        .Append(IntelliPromptCache.Heading(@"Common Table Expression"))
                        .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                }
                else
                {
                    int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.CteReference);
                    sb.Append(IntelliPromptCache.Image(imageIndex))
                        .Append(" ")
                        .Append(IntelliPromptCache.Heading(@"CTE Reference"))
                        .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                }
            }
            else if (!string.IsNullOrEmpty(associatedStore.Identifier) && associatedStore.Identifier.RemoveEnclosingDelimiters().StartsWith("#", StringComparison.Ordinal))
            {
                isTempTable = true;
                int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.TempTable);
                sb.Append(IntelliPromptCache.Image(imageIndex))
                    .Append(" ")
                    .Append(IntelliPromptCache.Heading(@"Temporary Table"))
                    .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
            }
            else if (associatedStore.StoreType != DataStoreType.Cte && associatedStore.StoreType != DataStoreType.CteReference)
            {
                int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.SubQuery);
                sb.Append(IntelliPromptCache.Image(imageIndex))
                    .Append(" ")
                    .Append(IntelliPromptCache.Heading(@"Sub Query"))
                    .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
            }
            else
            {
                int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.CteReference);
                sb.Append(IntelliPromptCache.Image(imageIndex))
                    .Append(" ")
                    .Append(IntelliPromptCache.Heading(@"Common Table Expression"))
                    .Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
            }
            return isTempTable;
        }

        /// <summary>
        /// Appends one line per column, each after a &lt;br/&gt; and indented by the seven-space
        /// spacer. Hidden columns are skipped unless includeHidden is set. Names are delimited and
        /// then HTML-escaped, and a missing name shows Un-named column. Ambiguous columns or types
        /// get an Ambiguous Reference badge. Others show their first source's type description, or
        /// Expression when there is no source or description.
        /// </summary>
        private static void _appendDataStoreColumnsToToolTip(DataStore associatedStore, StringBuilder sb, bool withHeading, bool includeHidden)
        {
            if (withHeading)
            {
                sb.Append(@"<br/><br/>").Append(IntelliPromptCache.Heading(@"Columns:", false));
            }

            foreach (DataStoreColumn dsc in associatedStore.Columns.Where(x => includeHidden || !x.IsHidden))
            {
                string columnname = string.IsNullOrEmpty(dsc.ColumnName) ? IntelliPromptCache.InvalidTypeDescription(@"Un-named column") : HtmlContentProvider.Escape(dsc.ColumnName.DelimitSqlIdentifier());
                if (dsc.IsAmbiguous || dsc.TypeIsAmbiguous)
                {
                    sb.Append(@"<br/>").Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;").Append(columnname).Append(@" ").Append(IntelliPromptCache.InvalidTypeDescription(@"Ambiguous Reference"));
                }
                else
                {
                    string badgeName = null;
                    if (dsc.ColumnSources.Count > 0)
                    {
                        badgeName = dsc.ColumnSources[0].TypeDescription;
                    }
                    if (string.IsNullOrEmpty(badgeName))
                    {
                        badgeName = @"Expression";
                    }
                    sb.Append(@"<br/>").Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;").Append(columnname).Append(@" ").Append(IntelliPromptCache.TypeDescription(badgeName));
                }
            }
        }

        /// <summary>
        /// Builds the tooltip for * or a qualified t.*. A null store list means the qualifier
        /// matched no store and produces the Invalid Multiple Column Selection failure. For a
        /// qualified identifier the list must be non-empty, because the Source line reads its first
        /// store; a bare * just names itself. Columns of every non-null store are then appended,
        /// hidden ones excluded, with the Columns heading written once.
        /// </summary>
        private static string _getSelectStarToolTip(string identifier, IList<DataStore> associatedStores)
        {
            StringBuilder sb = new StringBuilder(128);
            if (associatedStores != null)
            {
                int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.AllColumns);
                if (identifier != @"*")
                {
                    sb.Append(IntelliPromptCache.Image(imageIndex))
                        .Append(" ")
                        .Append(IntelliPromptCache.Heading(@"Qualified Multiple Column Selection"))
                        .Append(@"&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    //We're qualified, we'll choose the first store...
                    sb.Append(identifier.ReconstituteSqlIdentifier());
                    sb.Append(@"<br/><br/>").Append(IntelliPromptCache.Heading(@"Source:")).Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    // The Source line shows the alias with (Alias for entry name) when there is a
                    // non-virtual associated entry, otherwise with the identifier, and marks an
                    // alias with neither as (SubQuery).
                    DataStore store = associatedStores[0];
                    if (!string.IsNullOrEmpty(store.Alias))
                    {
                        sb.Append(store.Alias.DelimitSqlIdentifier());
                        if (store.AssociatedEntry != null && store.StoreType != DataStoreType.VirtualSource)
                        {
                            sb.Append(@" (Alias for ");
                            sb.Append(IntelliPromptCache.TypeDescription(store.AssociatedEntry.ObjectQualifiedName));
                            sb.Append(@")");
                        }
                        else if (!string.IsNullOrEmpty(store.Identifier))
                        {
                            sb.Append(@" (Alias for ");
                            sb.Append(IntelliPromptCache.TypeDescription(store.Identifier.ReconstituteSqlIdentifier()));
                            sb.Append(@")");
                        }
                        else
                        {
                            sb.Append(@" (SubQuery)");
                        }
                    }
                    else if (store.AssociatedEntry != null && store.StoreType != DataStoreType.VirtualSource)
                    {
                        sb.Append(store.AssociatedEntry.ObjectQualifiedName);
                    }
                    else
                    {
                        sb.Append(store.Identifier.ReconstituteSqlIdentifier());
                    }
                }
                else
                {
                    sb.Append(IntelliPromptCache.Image(imageIndex))
                    .Append(" ")
                    .Append(IntelliPromptCache.Heading(@"Multiple Column Selection"))
                    .Append(@"&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    sb.Append(identifier.ReconstituteSqlIdentifier());
                }
                // first turns false only after a non-null store, so the heading goes with the
                // first store actually written.
                bool first = true;
                foreach (DataStore store in associatedStores)
                {
                    if (store != null)
                    {
                        _appendDataStoreColumnsToToolTip(store, sb, first, false);
                        first = false;
                    }
                }
            }
            else
            {
                int imageIndex = SqlImageHelper.GetImageIndex(TokenWordType.UnresolvedColumn);
                sb.Append(IntelliPromptCache.Image(imageIndex))
                .Append(" ")
                .Append(IntelliPromptCache.FailureHeading(@"Invalid Multiple Column Selection"))
                .Append(@"&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                sb.Append(identifier.ReconstituteSqlIdentifier());
            }
            return sb.ToString();
        }
        #endregion
    }
}
