/*
 * Feeds every node from SqlOutliningParseData into the range-based outlining source for the given
 * snapshot, keeping each node's range and definition.
 */
using System;
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining.Implementation;

namespace GarbeNix.SqlEditor.EditorServices.Outlining
{
    internal sealed class SqlOutliningSource : RangeOutliningSourceBase
    {
        public SqlOutliningSource(ITextSnapshot snapshot, SqlOutliningParseData parseData)
            : base(snapshot)
        {
            foreach (var node in parseData)
            {
                this.AddNode(node.Range, node.Definition);
            }
        }
    }
}
