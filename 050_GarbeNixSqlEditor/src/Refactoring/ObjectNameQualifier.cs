/*
 * Qualifies partly qualified object and column names across the whole script. The public entry
 * clears old refactoring markers, builds one text change and runs the private worker through the
 * editor's waitable-action handler. The worker parses every batch, collects identifier tokens with
 * fewer than four parts and looks each one up through the change's broker. Schema-scoped objects
 * other than types get their qualified name, and columns get their parent-qualified name when
 * column qualification is on. Each replacement adds a tooltip marker. The change is applied, and
 * the caret restored, only when the waitable action reports success.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

using ActiproSoftware.Text;

using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

using GarbeNix.Common.Sql;
using GarbeNix.SqlEditor.EditorServices.Indicators;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.Properties;
using GarbeNix.SqlEditor.Refactoring.ChangeHandling;
using GarbeNix.SqlEditor.Tokenization;


namespace GarbeNix.SqlEditor.Refactoring
{
	internal class ObjectNameQualifier
	{
        /// <summary>
        /// Qualifies partial names found by the <see cref="PartialNameIndicatorHighlighter"/>
        /// </summary>
        /// <param name="editor"></param>
        public static void QualifyObjectNames(ISqlEditor editor)
        {
            editor.ClearRefactoringIndicators();

            var change = editor.CreateTextChange(TextChangeTypes.AutoFormat);

            // A zero-length range at the caret is taken on the pre-change snapshot so it can be
            // translated once the replacements shift offsets.
            var originalRange = new TextSnapshotRange(editor.CurrentSnapshot, editor.CaretOffset);

            // The worker only records edits into the change; nothing reaches the document unless
            // this call returns true.
            if(editor.HandleWaitableAction(() => QualifyObjectNames(change), "Qualifying object names"))
            {
                change.Apply();

                // The caret is placed at the translated end offset, so it follows the same text it
                // was next to before the names grew.
                var newRange = originalRange.TranslateTo(editor.CurrentSnapshot, TextRangeTrackingModes.ExclusiveStartExclusiveEnd);
                editor.CaretOffset = newRange.EndOffset;
            }
        }

        private static void QualifyObjectNames(RefactoringTextChange change)
        {
            List<TokenStorage> tagsToBeQualified = new List<TokenStorage>();
            PreParsedTokenStore nextBatch;
            // The reader starts at offset 0, and ParseBatch is called until it returns null, so
            // tokens from every batch are gathered.
            var reader = change.Snapshot.GetReader(0);
            while ((nextBatch = BatchParser.ParseBatch(reader)) != null)
            {
                // Four or more parts are treated as already fully qualified. For example,
                // "dbo.Orders" has 2 parts and is kept, while "srv.db.dbo.Orders" has 4 and is
                // skipped.
                tagsToBeQualified.AddRange(nextBatch.Where(ts => ts.WordType == TokenWordType.Identifier && ts.Text.SplitToSqlIdentifierParts().Length < 4));
            }

            // Go backwards since later names will impact the positions of earlier ones
            for (int i = tagsToBeQualified.Count - 1; i >= 0; i--)
            {
                var ts = tagsToBeQualified[i];
                // A null result, or an empty one (FirstOrDefault then gives null), leaves the
                // token unchanged; only the first match is used.
                var searchResult = change.Broker.GetEntryListForIdentifier(ts.Text);
                if (searchResult != null)
                {
                    var entry = searchResult.FirstOrDefault();

                    if(entry != null)
                    {
                        if (entry is ClrMemberSysEntry) // special handling for CLR members. We don't want to qualify them as server members.
                        {
                            int[] textOffsetLengths;
                            var textParts = ts.Text.SplitToSqlIdentifierParts(out textOffsetLengths);
                            // The first part is delimited according to OnlyDelimitWhenNecessary,
                            // the same setting used for the middle parts.
                            string modifiedIdentifier = textParts[0].DelimitSqlIdentifier(change.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary);
                            // The loop runs over the parts between the first and the last, so
                            // a CLR member call is resolved without its trailing member part.
                            for (int j = 1; j < (textParts.Length - 1); j++) // Only add the first two parts as we are dealing with a CLR object
                            {
                                modifiedIdentifier += "." + textParts[j].DelimitSqlIdentifier(change.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary);
                            }

                            // For a token "a.b.c", the lookup here is on "a.b", each part
                            // delimited as configured. If it fails, entry and ts stay as the CLR
                            // member found first.
                            var clrEntryresult = change.Broker.GetEntryListForIdentifier(modifiedIdentifier);
                            if (clrEntryresult != null)     // If the name can't be resolved for the core we don't want the original anyway so no need to check for length.
                            {
                                var clrEntry = clrEntryresult.FirstOrDefault();
                                if(clrEntry != null)                            // If we have a clr entry, we just want to replace it
                                {
                                    entry = clrEntry;
                                    // The range is narrowed to end before the trailing member part so
                                    // only the object portion is replaced.
                                    ts = new TokenStorage(ts.Text, new TextRange(ts.Range.StartOffset, ts.Range.StartOffset + textOffsetLengths[textParts.Length - 1] - 1), ts.WordType);
                                }
                            }
                        }
                        // Type entries are excluded, so names of types are never rewritten by this
                        // branch.
                        if (entry.IsSchemaScoped && !(entry is SysType))
                        {
                            var correctName = entry.ObjectQualifiedName;
                            // With CorrectObjectCasingWhenQualifyingObjects on, the comparison is
                            // ordinal, so "dbo.orders" is rewritten to "dbo.Orders". With it off,
                            // a case-only difference counts as equal and the token is left alone.
                            if (!String.Equals(correctName, ts.Text, change.OptionsProvider.CompletionOptions.RefactoringOptions.CorrectObjectCasingWhenQualifyingObjects ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase))
                            {
                                // Because tokens are handled from last to first, the ranges of
                                // tokens not yet visited still point at their original text.
                                change.ReplaceText(ts.Range, correctName);

                                // The tooltip records the original token text and the name that
                                // replaced it.
                                String tip = TipBuilder.StartWithImage(RefactoringType.AutoAlias)
                                          .Space.Heading(Resources.ObjectNameQualifier_QualifyObjectNames_Refactoring__Qualify_object)
                                          .Indent.Add(Resources.ObjectNameQualifier_QualifyObjectNames_Replaced).Add(ts.Text)
                                          .LineBreak
                                          .Indent.Add(Resources.ObjectNameQualifier_QualifyObjectNames_With).Add(correctName)
                                          .ToString();

                                var changedIndicator = new ModificationRefactoringTag(tip);
                                // The marker is attached to the token's range as it was before the
                                // replacement.
                                change.AddRefactoringIndicator(ts.Range, changedIndicator);
                            }
                        }
                        else if (entry is SysColumn && change.OptionsProvider.CompletionOptions.AlwaysQualifyColumns)
                        {
                            // need to handle columns we may have inadvertently removed the qualification from in the expansion, just replace it with a fully qualified name
                            var column = entry as SysColumn;
                            string fullyQualifiedName;

                            // When delimiting only where necessary, the parent's plain qualified
                            // name is combined with a minimally delimited column name. Otherwise
                            // the delimited qualified name and default delimiting are used.
                            if (change.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary)
                            {
                                fullyQualifiedName = String.Format(CultureInfo.InvariantCulture, Resources.ObjectNameQualifier_QualifyObjectNames__0___1_,
                                                                   column.ParentObject.PlainObjectQualifiedName,
                                                                   column.ObjectName.DelimitSqlIdentifier(true));
                            }
                            else
                            {
                                fullyQualifiedName = String.Format(CultureInfo.InvariantCulture, Resources.ObjectNameQualifier_QualifyObjectNames__0___1_,
                                                                   column.ParentObject.ObjectQualifiedName,
                                                                   column.ObjectName.DelimitSqlIdentifier());
                            }

                            // This overload compares ordinally, so a column differing only in case
                            // is always rewritten, whatever the casing option says.
                            if (!String.Equals(fullyQualifiedName, ts.Text))
                            {
                                change.ReplaceText(ts.Range, fullyQualifiedName);

                                String tip = TipBuilder.StartWithImage(RefactoringType.AutoAlias)
                                              .Space.Heading(Resources.ObjectNameQualifier_QualifyObjectNames_Refactoring__Qualify_object)
                                              .Indent.Add(Resources.ObjectNameQualifier_QualifyObjectNames_Replaced).Add(ts.Text)
                                              .LineBreak
                                              .Indent.Add(Resources.ObjectNameQualifier_QualifyObjectNames_With).Add(fullyQualifiedName)
                                              .ToString();

                                var changedIndicator = new ModificationRefactoringTag(tip);
                                change.AddRefactoringIndicator(ts.Range, changedIndicator);
                            }
                        }
                    }
                }
            }
        }
	}
}
