using System.Linq;
using GarbeNix.Common.Sql.Batching;
using Xunit;

namespace GarbeNix.Common.Sql.Tests
{
    public class BatchParserTests
    {
        [Fact]
        public void ScriptIsSplitIntoBatchesOnTheSeparator()
        {
            const string script = "CREATE TABLE t (id int)\r\nGO\r\n" +
                                  "INSERT t VALUES (1) -- GO in a comment\r\n" +
                                  "SELECT 'GO' AS x\r\n/* GO\r\n*/\r\ngo 3\r\n" +
                                  "SELECT * FROM t";

            var batches = BatchParser.ParseBatches(script, "GO");

            Assert.Equal(3, batches.Count);
            Assert.Equal("CREATE TABLE t (id int)", batches[0].BatchSql.Trim());
            Assert.Equal(1, batches[0].StartLineNumber);
            Assert.StartsWith("INSERT t VALUES (1)", batches[1].BatchSql.Trim());
            Assert.Contains("SELECT 'GO' AS x", batches[1].BatchSql);
            Assert.Equal(3, batches[1].StartLineNumber);
            Assert.Equal(3, batches[1].RepetitionCount);
            Assert.Equal("SELECT * FROM t", batches[2].BatchSql.Trim());
            Assert.Equal(1, batches[2].RepetitionCount);
        }

        [Fact]
        public void MinimalTokenizeFindsIdentifiersAndFullTextKeywords()
        {
            bool fullText;
            var names = BatchParser.MinimalTokenize("SELECT * FROM dbo.[Orders] o JOIN CONTAINSTABLE(Docs, *, 'x') c ON 1=1", out fullText);

            Assert.True(fullText);
            Assert.Contains("ORDERS", names.Keys);
            Assert.Contains("DOCS", names.Keys);
            Assert.DoesNotContain("SELECT", names.Keys);
        }

        [Fact]
        public void RemoveSqlCommentsKeepsCommentMarksInsideStringLiterals()
        {
            var sql = "SELECT 'a--b', '/*c*/' AS x -- note\r\n/* block */SELECT 1";

            var stripped = BatchParser.RemoveSqlComments(sql);

            Assert.Equal("SELECT 'a--b', '/*c*/' AS x " + System.Environment.NewLine + "SELECT 1" + System.Environment.NewLine, stripped);
        }
    }
}
