using System.Linq;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Implementation;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;
using GarbeNix.SqlEditor.Options;
using GarbeNix.SqlEditor.EditorServices;
using GarbeNix.SqlEditor.SchemaHandling;
using GarbeNix.SqlEditor.Tokenization;
using Garvibex.SchemaEngine.Configuration;
using Xunit;

namespace GarbeNix.SqlEditor.Tests
{
    public class RecursiveTokenStoreTests
    {
        internal static RecursiveTokenStore Parse(string sql, int caretOffset, out ITextSnapshot snapshot)
        {
            var language = new SyntaxLanguage("T-SQL");
            language.RegisterLexer(new SqlLexer());
            var document = new CodeDocument { Language = language };
            document.SetText(sql);
            snapshot = document.CurrentSnapshot;
            var tokens = new PreParsedTokenStore(CursorReferencedTokenStoreFactory.Create(snapshot, caretOffset));
            return new RecursiveTokenStore(tokens, null, new TextRange(tokens[0].Range.StartOffset, caretOffset));
        }

        internal static RecursiveTokenStore ParseWithStores(string sql, int caretOffset)
        {
            ITextSnapshot snapshot;
            var store = Parse(sql, caretOffset, out snapshot);
            var options = new OptionsProvider(new CodeCompletionOptions(), new ComparisonOptions(), new AutoReplaceEntries(), new EditorOptions(), new ScriptGeneratorOptions());
            store.InitializeDataStorageObjects(new DynamicLanguageBroker(options), caretOffset, snapshot);
            return store;
        }

        [Fact]
        public void ArgumentListStartingWithReservedWordNestsWholeList()
        {
            const string sql = "SELECT COUNT(DISTINCT a) FROM t";
            ITextSnapshot snapshot;

            var store = Parse(sql, sql.Length, out snapshot);

            Assert.Equal("(SELECT COUNT (DISTINCT a) FROM t)", store.ToString());
        }

        [Fact]
        public void LowerCaseOutputClauseOffersInsertedAndDeleted()
        {
            const string sql = "DECLARE @t TABLE (a int, b int)\r\nupdate @t set a = 1 output inserted.a where b = 2";
            int caret = sql.IndexOf("inserted.a") + "inserted.a".Length;

            var store = ParseWithStores(sql, caret);

            var names = store.CursorAccessibleDataStores.Select(ds => ds.Identifier).ToList();
            Assert.Contains("inserted", names);
            Assert.Contains("deleted", names);
        }
    }
}
