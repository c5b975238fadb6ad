/*
 * Finds and renames references to a SQL variable within one statement. GetVariableReferences
 * lazily yields the ranges of variable tokens whose text equals the name, ignoring case, from an
 * offset up to the next reserved keyword. RenameVariable runs it over a new change's snapshot,
 * queuing an indicator and a replacement for each range before applying.
 */
using System;
using System.Collections.Generic;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using GarbeNix.SqlEditor.EditorServices.Indicators;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.Properties;
using GarbeNix.SqlEditor.Refactoring.ChangeHandling;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.Refactoring
{
    internal static class VariableRenamer
    {
        public static IEnumerable<TextRange> GetVariableReferences(ITextSnapshot snapshot, int offset, string variableName)
        {
            ITextSnapshotReader reader = snapshot.GetReader(offset);
            // If the first interesting token at the offset is itself a variable, it is skipped and
            // not yielded.
            IToken token = InterestingTokenStream.Read(reader);
            if (token != null && token.Id == (int)SqlLexerTokenId.Variable)
            {
                token = InterestingTokenStream.Read(reader);
            }

            while (token != null)
            {
                if (token.Id == (int) SqlLexerTokenId.Variable)
                {
                    // The raw token text is compared, with no undelimiting.
                    if (string.Equals(snapshot.GetSafeSubstring(token.TextRange), variableName, StringComparison.OrdinalIgnoreCase))
                    {
                        yield return token.TextRange;
                    }
                }
                else if (token.Id == (int) SqlLexerTokenId.KeywordReserved)
                {
                    break;
                }
                token = InterestingTokenStream.Read(reader);
            }
        }

        public static void RenameVariable(ISqlEditor editor, int offset, string oldName, string newName)
        {
            editor.ClearRefactoringIndicators();
            RefactoringTextChange change = editor.CreateTextChange(TextChangeTypes.AutoReplace);
            // Enumeration runs on the change's own snapshot, which stays unmodified until Apply,
            // so the yielded ranges remain valid while edits are queued.
            foreach (TextRange textRange in GetVariableReferences(change.Snapshot, offset, oldName))
            {
                string refactoringTip = TipBuilder.StartWithImage(RefactoringType.RenameVariable)
                    .Space
                    .Heading(Resources.VariableRenamer_RenameVariable_Renamed_variable)
                    .Indent
                        .Add(Resources.VariableRenamer_RenameVariable_Replaced__)
                        .Add(oldName)
                        .LineBreak
                    .Indent
                        .Add(Resources.VariableRenamer_RenameVariable_With__)
                        .Add(newName)
                        .ToString();
                change.AddRefactoringIndicator(
                    new TextSnapshotRange(change.Snapshot, textRange), 
                    new ModificationRefactoringTag(refactoringTip));
                // The replacement is newName exactly as given, with no delimiting.
                change.ReplaceText(textRange, newName);
            }
            change.Apply();
        }
    }
}
