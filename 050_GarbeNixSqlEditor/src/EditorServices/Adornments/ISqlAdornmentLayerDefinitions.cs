/*
 * Groups the named adornment layer managers of a SQL editor view, covering column data sources,
 * column sources, errors, unused items and auto errors. Callers can clear every layer, only the
 * refactoring subset, or a single manager.
 */
namespace GarbeNix.SqlEditor.EditorServices.Adornments
{
    using System.Collections.Generic;
    public interface ISqlAdornmentLayerDefinitions
    {
        ITextRangeAdornmentLayerManager ColumnDataSources { get; }
        ITextRangeAdornmentLayerManager ColumnSources { get; }
        ITextRangeAdornmentLayerManager Errors { get; }
        ITextRangeAdornmentLayerManager UnusedItems { get; }
        ITextRangeAdornmentLayerManager AutoErrors { get; }
        IEnumerable<ITextRangeAdornmentLayerManager> AllLayers { get; }
        IEnumerable<ITextRangeAdornmentLayerManager> RefactoringLayers { get; } 

        void ClearRefactoringLayers();
        void ClearAllLayers();
        void Clear(ITextRangeAdornmentLayerManager manager);
        ITextRangeAdornmentLayerManager GetCleanManager(ITextRangeAdornmentLayerManager manager);
    }
}
