/*
 * Pairs a plain text range with the outlining definition for it; SqlOutliningParseData creates
 * these and SqlOutliningSource copies them into the editor.
 */
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining;

namespace GarbeNix.SqlEditor.EditorServices.Outlining
{
    internal class OutliningNode
    {
        public TextRange Range { get; private set; }
        public IOutliningNodeDefinition Definition { get; private set; }

        public OutliningNode(TextRange range, IOutliningNodeDefinition definition)
        {
            Range = range;
            Definition = definition;
        }
    }
}
