using System.Collections.Generic;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Lexing;
using GarbeNix.Common.Sql.Parsing;
using GarbeNix.SqlEditor.EditorServices.Outlining;
using GarbeNix.SqlEditor.Options;
using GarbeNix.SqlEditor.Refactoring;
using GarbeNix.SqlEditor.Tokenization;
using Garvibex.SchemaEngine.Enumerations;
using Microsoft.SqlServer.TransactSql.ScriptDom;
using Xunit;

namespace GarbeNix.SqlEditor.Tests
{
    public class SqlEditorTests
    {
        private static List<KeyValuePair<SqlTokenId, string>> Tokens(string sql)
        {
            var language = new SyntaxLanguage("T-SQL");
            language.RegisterLexer(new SqlLexer());
            var document = new CodeDocument { Language = language };
            document.SetText(sql);
            var snapshot = document.CurrentSnapshot;
            var reader = snapshot.GetReader(0);
            var tokens = new List<KeyValuePair<SqlTokenId, string>>();
            for (IToken token = reader.ReadToken(); token != null; token = reader.ReadToken())
                tokens.Add(new KeyValuePair<SqlTokenId, string>((SqlTokenId)token.Id, snapshot.GetSubstring(token.TextRange)));
            return tokens;
        }

        [Fact]
        public void LexerSplitsBatchIntoTokens()
        {
            var tokens = Tokens("SELECT @x = 1 -- note\r\ngo\r\nSELECT [a b] FROM t");

            var expected = new[]
            {
                SqlTokenId.ReservedWord, SqlTokenId.WhiteSpace, SqlTokenId.Variable, SqlTokenId.WhiteSpace,
                SqlTokenId.Operator, SqlTokenId.WhiteSpace, SqlTokenId.Number, SqlTokenId.WhiteSpace,
                SqlTokenId.LineComment, SqlTokenId.LineTerminator, SqlTokenId.Go, SqlTokenId.LineTerminator,
                SqlTokenId.ReservedWord, SqlTokenId.WhiteSpace, SqlTokenId.Identifier, SqlTokenId.WhiteSpace,
                SqlTokenId.ReservedWord, SqlTokenId.WhiteSpace, SqlTokenId.Identifier
            };
            Assert.Equal(string.Join(" ", expected), string.Join(" ", tokens.ConvertAll(t => t.Key)));
            Assert.Equal("[a b]", tokens[14].Value);
        }

        [Fact]
        public void LexerMarksRegionComments()
        {
            var tokens = Tokens("--region Setup\r\nSELECT 1\r\n--endregion");

            Assert.Equal(SqlTokenId.RegionStart, tokens[0].Key);
            Assert.Equal(SqlTokenId.RegionEnd, tokens[tokens.Count - 1].Key);
        }

        [Fact]
        public void OutliningSplitsBatchesAtGoAndFoldsRegions()
        {
            var language = new SyntaxLanguage("T-SQL");
            language.RegisterLexer(new SqlLexer());
            var document = new CodeDocument { Language = language };
            document.SetText("--region Load\r\nSELECT 1\r\n--endregion\r\nGO\r\nSELECT 2 /* a\r\nb */");

            var data = new SqlOutliningParseData();
            data.Parse(document.CurrentSnapshot);

            Assert.Equal(2, data.Batches.Count);
            Assert.Equal(new[] { "Region", "MultiLineComment" }, System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Select(data, n => n.Definition.Key)));
        }

        [Fact]
        public void FormatterRegeneratesStatementThroughScriptDom()
        {
            var parser = ParserFactory.GetParser(DatabaseServerVersion.SqlServer2016);
            IList<ParseError> errors;
            TSqlFragment fragment;
            using (var reader = new System.IO.StringReader("select a,b from dbo.t where a=1"))
                fragment = parser.Parse(reader, out errors);
            Assert.Empty(errors);

            var generator = ScriptGeneratorFactory.GetScriptGenerator(DatabaseServerVersion.SqlServer2016, new ScriptGeneratorOptions(), 4);
            string script;
            generator.GenerateScript(fragment, out script);

            var lines = script.Trim().Replace("\r\n", "\n").Split('\n');
            Assert.StartsWith("SELECT a,", lines[0]);
            Assert.Contains(lines, l => l.TrimStart().StartsWith("FROM   dbo.t"));
            Assert.Contains(lines, l => l.TrimStart().StartsWith("WHERE  a = 1;"));
        }
    }
}
