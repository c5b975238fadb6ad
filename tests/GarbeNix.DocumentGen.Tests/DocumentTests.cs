using System;
using System.IO;
using System.Linq;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.DocumentGen;
using GarbeNix.DocumentGen.Enumerations;
using Xunit;

namespace GarbeNix.DocumentGen.Tests
{
    /// <summary>
    /// The document model and its pagination, and the renderers' licence check. Every renderer's
    /// constructor runs ClientLicenseManager.ThrowIfNoApplicationCodeLicensed, which refuses here, so
    /// the rendering itself (HTML, RTF, .docx, CHM project files) cannot be reached.
    /// </summary>
    public class DocumentTests
    {
        [Fact]
        public void SmallDocumentIsPaginatedAndNumbered()
        {
            var document = new Document("Guide");
            var overview = new Topic("Overview", true);
            var header = new Header("Settings");
            overview.Add(header);
            overview.Add(new Paragraph("The overview text."));
            var table = new Table();
            table.Add(new TableHeaderRow(new[] { "Key", "Value" }));
            table.Add(new TableDataRow(new[] { "Host", "127.0.0.1" }));
            overview.Add(table);
            overview.Add(new List(new[] { "one", "two" }));
            overview.Add(new CodeSegment("SQL", "SELECT 1"));
            var details = new Topic("Details");
            overview.Add(details);
            var appendix = new Topic("Appendix: A/B", true);
            document.Add(overview);
            document.Add(appendix);

            document.Repaginate();

            var pages = document.Pages.ToList();
            Assert.Equal(2, pages.Count);
            Assert.Equal(new[] { overview, details }, pages[0].Topics);
            Assert.Equal("_default", pages[0].FileTitle);
            Assert.Equal("000002.Appendix AB", pages[1].FileTitle);
            Assert.Equal(new[] { "1", "1.1", "2" }, new[] { overview.IndexString, details.IndexString, appendix.IndexString });
            Assert.Equal(2, details.IndexDepth);
            Assert.Same(overview, header.ParentTopic);
            Assert.Same(overview, details.ParentTopic);
            Assert.Equal(3, document.TopicCount());
        }

        [Fact]
        public void ObjectsRefuseChildrenOutsideTheirRules()
        {
            Assert.Throws<ArgumentException>(() => new Table().Add(new Paragraph("loose cell")));
            Assert.Throws<ArgumentException>(() => new Document("Guide").Add(new Paragraph("no topic")));
            Assert.Throws<ArgumentException>(() => new Paragraph("p").Add(new List()));
        }

        [Fact]
        public void EveryOutputStopsAtTheLicenceCheck()
        {
            var folder = Path.Combine(Path.GetTempPath(), "docgen-" + Guid.NewGuid().ToString("N"));
            foreach (var type in new[] { "OpenXml", "Rtf", "Chm", "Html", "HtmlFrameset" })
            {
                var output = new DocumentationOutput(type, Path.Combine(folder, "guide." + type)) { ChmCompilerFileName = "/nonexistent/hhc.exe" };
                // The licence manager refuses, or cannot start at all because its key material decodes to nothing.
                var refusal = Record.Exception(() => output.CreateRenderer());
                Assert.True(refusal is LicenseException || refusal is InvalidOperationException, type + ": " + refusal);
            }

            Assert.False(Directory.Exists(folder));
        }

        [Fact]
        public void CSharpCodeIsHighlightedThroughColorCode()
        {
            const string code = "int count = 1; // the count";

            var spans = new CodeSegment("cs", code).TextSpans.ToList();

            Assert.Equal(code, string.Concat(spans.Select(x => x.Text)));
            Assert.Contains(spans, x => x.Style == HighlightingStyle.Keyword && x.Text == "int");
            Assert.Contains(spans, x => x.Style == HighlightingStyle.Comment && x.Text == "// the count");
        }

        [Fact]
        public void SqlCodeIsHighlightedTokenByToken()
        {
            const string code = "SELECT name, 'x' FROM dbo.Items -- all\r\nWHERE id > 10";

            var spans = new CodeSegment("SQL", code).TextSpans.ToList();

            Assert.Equal(code, string.Concat(spans.Select(x => x.Text)));
            Assert.Contains(spans, x => x.Style == HighlightingStyle.Keyword && x.Text == "SELECT");
            Assert.Contains(spans, x => x.Style == HighlightingStyle.String && x.Text == "'x'");
            Assert.Contains(spans, x => x.Style == HighlightingStyle.Comment && x.Text == "-- all");
            Assert.Contains(spans, x => x.Style == HighlightingStyle.Number && x.Text == "10");
            Assert.Equal(HighlightingStyle.Unknown, new CodeSegment("COBOL", code).TextSpans.Single().Style);
        }
    }
}
