/*
 * Renames references to a temporary table name, from the statement around a given offset to the
 * end of the document. It scans back to the nearest reserved keyword, then forward, collecting
 * ranges of matching identifiers. For each range it queues one replacement and adds one indicator,
 * and applies everything in a single change at the end.
 */
using System;
using System.Collections.Generic;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using GarbeNix.Common.Sql;
using GarbeNix.SqlEditor.Categorization;
using GarbeNix.SqlEditor.EditorServices.Indicators;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.Properties;
using GarbeNix.SqlEditor.Refactoring.ChangeHandling;

namespace GarbeNix.SqlEditor.Refactoring
{
    internal static class TemporaryTableRenamer
    {
        public static void RenameTemporaryTable(ISqlEditor editor, int startOffset, string oldName, string newName)
        {
            IEditorDocument editorDocument = editor.Document;
            ITextSnapshotReader reader = editor.CurrentSnapshot.GetReader(startOffset);
            // Moving back stops at a reserved keyword or at the document start; the forward scan
            // begins where this one stopped.
            while(reader.Offset > 0)
            {
                var token = reader.ReadTokenReverse();
                if(token == null || token.Id == (int)SqlLexerTokenId.KeywordReserved)
                {
                    break;
                }
            }
            var offsetList = new List<TextRange>();
            IToken nextToken;
            while ((nextToken = reader.ReadToken()) != null)
            {
                if (nextToken.Id == (int)SqlLexerTokenId.Identifier)
                {
                    // Delimiters are stripped and case is ignored, so bracketed and bare spellings
                    // of the old name both match.
                    string tokenName = editorDocument.GetSafeSubstring(nextToken.TextRange).UndelimitSqlIdentifier();
                    if (string.Equals(tokenName, oldName, StringComparison.OrdinalIgnoreCase))
                    {
                        offsetList.Add(nextToken.TextRange);
                    }
                }
            }
            // The new name stays bare only when the option allows it and it is a valid natural
            // identifier; otherwise it is delimited.
            string safeNewName = editor.OptionsProvider.CompletionOptions.OnlyDelimitWhenNecessary &&
                                 ReservedWordIdentifier.Instance.IsValidNaturalIdentifier(newName)
                                     ? newName
                                     : newName.DelimitSqlIdentifier();
            editor.ClearRefactoringIndicators();
            RefactoringTextChange documentChange = editor.CreateTextChange(TextChangeTypes.AutoReplace);
            foreach (TextRange textRange in offsetList)
            {
                documentChange.ReplaceText(textRange, safeNewName);
                string displayTip = TipBuilder.StartWithImage(RefactoringType.RenameTemporaryTable)
                    .Space
                    .Heading(Resources.TemporaryTableRenamer_RenameTemporaryTable_Renamed_temporary_table)
                    .Indent
                        .Add(Resources.TemporaryTableRenamer_RenameTemporaryTable_Replaced__)
                        .Add(oldName)
                        .LineBreak
                    .Indent
                        .Add(Resources.TemporaryTableRenamer_RenameTemporaryTable_With__)
                        .Add(newName)
                        .ToString();
                // Indicators go onto the editor against the current, still unchanged snapshot,
                // before the replacements are applied.
                editor.AddRefactoringIndicator(new TextSnapshotRange(editor.CurrentSnapshot, textRange), 
                    new ModificationRefactoringTag(displayTip));
            }
            documentChange.Apply();
        }
    }
}
