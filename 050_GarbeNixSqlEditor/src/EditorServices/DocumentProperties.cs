/*
 * Finds the ISqlEditor stored in a document's Properties under the shared Editor key, reached from
 * a SyntaxEditor, a view or the document itself.
 */
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor;

namespace GarbeNix.SqlEditor.EditorServices
{
    internal static class DocumentProperties
    {
        /// <summary>
        /// The key works by object identity, so lookups must use this very instance.
        /// </summary>
        public static object Editor { get; } = new object();

        public static ISqlEditor GetEditor(this SyntaxEditor editor)
        {
            return editor == null ? null : GetEditor(editor.Document);
        }

        public static ISqlEditor GetEditor(this IEditorView view)
        {
            return view == null ? null : GetEditor(view.SyntaxEditor.Document);
        }

        public static ISqlEditor GetEditor(this ICodeDocument document)
        {
            // Null input, a missing key or a value that isn't an ISqlEditor all yield null.
            return document != null && document.Properties.ContainsKey(Editor) ? document.Properties[Editor] as ISqlEditor : null;
        }
    }
}
