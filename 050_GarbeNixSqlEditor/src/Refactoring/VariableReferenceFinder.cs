/*
 * Highlights every reference to a variable in the editor's current snapshot. Reference ranges are
 * looked up by the variable's text from the end offset of the given token, and earlier refactoring
 * indicators are cleared. Each range then gets a second-column adornment and a refactoring
 * indicator.
 */
using ActiproSoftware.Text;
using GarbeNix.SqlEditor.EditorServices.Adornments;
using GarbeNix.SqlEditor.EditorServices.Indicators;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.Refactoring
{
    internal static class VariableReferenceFinder
    {
        public static void ShowAllReferences(ISqlEditor editor, RecursiveTokenStore variableToken)
        {
            var snapshot = editor.CurrentSnapshot;
            var localTokenRange = variableToken.Range;
            var references = VariableRenamer.GetVariableReferences(snapshot, localTokenRange.EndOffset,
                                                                   variableToken.Text);
            editor.ClearRefactoringIndicators();
            var mgr = editor.AdornmentLayers.GetCleanManager(editor.AdornmentLayers.ColumnSources);
            foreach (var range in references)
            {
                // A range overlapping one the adornment manager already holds is skipped, so
                // overlapping references are marked only once.
                if (mgr.OverlapsWith(range))
                    continue;

                mgr.Add(AdornmentFactory.SecondColumn, range);
                editor.AddRefactoringIndicator(new TextSnapshotRange(editor.CurrentSnapshot, range),
                                               new IndicatorRefactoringTag(null));
            }
        }
    }
}
