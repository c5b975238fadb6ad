/*
 * Builds the label shown when a region node collapses: the text after the first case-insensitive
 * "region", cut at the first line break.
 */
using System;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining.Implementation;
using GarbeNix.SqlEditor.Helper;

namespace GarbeNix.SqlEditor.EditorServices.Outlining
{
    internal class RegionOutliningNodeDefinition : OutliningNodeDefinition
    {
        public RegionOutliningNodeDefinition()
            : base("Region")
        {
            this.IsImplementation = true;
        }

        public override object GetCollapsedContent(IOutliningNode node)
        {
            if (node == null)
            {
                throw new ArgumentNullException("node");
            }

            string name = node.SnapshotRange.GetText();

            int index = name.IndexOf("region", 0, StringComparison.OrdinalIgnoreCase);
            if (index > 0)
            {
                name = name.Substring(index + "region".Length).Trim(' ');
            }

            index = name.IndexOf('\n');
            if (index > 0)
            {
                name = name.Substring(0, index);
            }
            else if (index == 0)
            {
                name = string.Empty;
            }

            // A blank name falls back to " Unnamed Region ". Other names pass through
            // LimitToSingleLineOrCharacterLimit(60) and get a space on each side.
            return string.IsNullOrWhiteSpace(name) ? " Unnamed Region " : string.Format(" {0} ", name.LimitToSingleLineOrCharacterLimit(60));
        }
    }
}
