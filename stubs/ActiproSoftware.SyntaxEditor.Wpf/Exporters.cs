// Stand-in for Actipro's text exporters (ActiproSoftware.Text.Exporters: TextExporterFactory): writes ranges of a
// snapshot as an HTML fragment.
using System.Collections.Generic;
using System.Net;
using System.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting;

namespace ActiproSoftware.Text.Exporters
{
    public interface ITextExporter
    {
        string Export(ITextSnapshot snapshot, ICollection<TextRange> textRanges);
    }

    public class TextExporterFactory
    {
        public TextExporterFactory(IHighlightingStyleRegistry highlightingStyleRegistry)
        {
            HighlightingStyleRegistry = highlightingStyleRegistry;
        }

        public IHighlightingStyleRegistry HighlightingStyleRegistry { get; private set; }

        public ITextExporter CreateHtmlInlineFragment()
        {
            return new HtmlInlineFragmentExporter();
        }

        private sealed class HtmlInlineFragmentExporter : ITextExporter
        {
            public string Export(ITextSnapshot snapshot, ICollection<TextRange> textRanges)
            {
                var html = new StringBuilder("<span style=\"white-space: pre\">");
                foreach (var range in textRanges) html.Append(WebUtility.HtmlEncode(snapshot.GetSubstring(range)));
                return html.Append("</span>").ToString();
            }
        }
    }
}
