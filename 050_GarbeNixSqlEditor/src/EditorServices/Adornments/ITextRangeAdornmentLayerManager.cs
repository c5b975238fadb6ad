/*
 * Contract for a manager that draws WPF elements over text ranges of an editor view. Callers add a
 * factory per range, which receives the range's text bounds, and can clear, close or test for
 * overlap.
 */
namespace GarbeNix.SqlEditor.EditorServices.Adornments
{
    using System;
    using System.Windows;
    using ActiproSoftware.Text;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.Adornments;

    public interface ITextRangeAdornmentLayerManager
    {
        void Add(Func<TextBounds, FrameworkElement> elementFactory, TextSnapshotRange range);
        void Add(Func<TextBounds, FrameworkElement> elementFactory, TextRange range);  
        void Close();
        IAdornmentLayer AdornmentLayer { get; }
        bool IsActive { get; set; }
        IEditorView View { get; }
        void Clear();

        bool OverlapsWith(TextRange textRange);
    }
}
