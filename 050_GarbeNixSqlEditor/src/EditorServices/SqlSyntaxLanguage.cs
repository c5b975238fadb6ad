/*
 * Defines the "GarbeNix.Sql" syntax language and registers its services in the constructor.
 * Lexer-based services cover auto-scoping, lexing, token tagging, quick info, smart tags,
 * parameter info and completion. Standard editor helpers cover word breaks, snippets, line
 * comments and bracket matching, and parser-based services cover parsing, query analysis and
 * outlining. ApplyOptions then adds or removes the keyword auto-case corrector and can be called
 * again later for changed options.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Analysis;
using ActiproSoftware.Text.Analysis.Implementation;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Tagging;
using ActiproSoftware.Text.Tagging.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;
using GarbeNix.SqlEditor.IntelliPrompt.ParameterInfo;
using GarbeNix.SqlEditor.IntelliPrompt.QuickInfo;
using GarbeNix.SqlEditor.IntelliPrompt.SmartTag;
using GarbeNix.SqlEditor.Options;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.EditorServices
{
    public class SqlSyntaxLanguage : SyntaxLanguage
    {
        /// <summary>
        /// Registers the display item classification types once for the type, before any instance
        /// is constructed.
        /// </summary>
        static SqlSyntaxLanguage()
        {
            var registry = new DisplayItemClassificationTypeProvider();
            registry.RegisterAll();
        }

        public SqlSyntaxLanguage(IOptionsProvider optionsProvider)
            : base("GarbeNix.Sql")
        {
            // Options are applied only after every fixed service is registered.
            RegisterLexerBasedServices();
            RegisterStandardServices();
            this.RegisterParserBasedServices();
            this.ApplyOptions(optionsProvider);
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Is a language service")]
        private void RegisterParserBasedServices()
        {
            RegisterService<IParser>(new SqlParser());
            RegisterService<AutoQueryAnalysisService>(new AutoQueryAnalysisService());
            RegisterService<IOutliner>(new SqlOutliner());
        }

        private void RegisterLexerBasedServices()
        {
            RegisterService<AutoScopeManager>(new AutoScopeManager());
            RegisterService<ILexer>(new SqlLexer());
            RegisterService<TokenTaggerProvider<SqlTokenTagger>>(new TokenTaggerProvider<SqlTokenTagger>());
            RegisterService<IQuickInfoProvider>(new SqlQuickInfoProvider());
            RegisterService(new SmartTagProvider());
            RegisterService<IParameterInfoProvider>(new SqlParameterInfoProvider());
            RegisterService<ICompletionProvider>(new SqlCompletionProvider());
        }

        private void RegisterStandardServices()
        {
            // Used for handling case sensitive keyword completion sessions
            var wordBreakFinder = new DefaultWordBreakFinder();
            // '@', '_' and '#' count as word characters, so names such as @id, #temp or first_name
            // are treated as one word.
            wordBreakFinder.WordContainsAdditionalCharacters.Add('@');
            wordBreakFinder.WordContainsAdditionalCharacters.Add('_');
            wordBreakFinder.WordContainsAdditionalCharacters.Add('#');
            this.RegisterWordBreakFinder(wordBreakFinder);

            // Snippets load from GarbeNix\Snippets under the user's Personal folder; if that
            // folder is absent, no snippet provider is registered.
            string snippetFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), @"GarbeNix\Snippets");
            if (Directory.Exists(snippetFolder))
            {
                var rootFolder = CodeSnippetFolder.LoadFrom(snippetFolder, null);
                this.RegisterService(new CodeSnippetProvider { RootFolder = rootFolder });
            }

            this.RegisterService(new IndicatorQuickInfoProvider());

            // Lines are commented with a "--" prefix, empty lines included.
            var commenter = new LineBasedLineCommenter { CanCommentEmptyLines = true, StartDelimiter = "--" };
            RegisterService<ILineCommenter>(commenter);

            // Only parentheses and square brackets are matched, identified by their T-SQL token
            // ids.
            var matcher = new StructureMatcher
                              {
                                  CanMatchAngleBraces = false,
                                  CanMatchSquareBraces = true,
                                  CanMatchCurlyBraces = false,
                                  CanMatchParentheses = true,
                                  OpenSquareBraceTokenId = (int)TSqlTokenType.LeftSquareBracket,
                                  CloseSquareBraceTokenId = (int)TSqlTokenType.RightSquareBracket,
                                  OpenParenthesisTokenId = (int)TSqlTokenType.LeftParenthesis,
                                  CloseParenthesisTokenId = (int)TSqlTokenType.RightParenthesis,
                              };

            RegisterService<ITextViewTaggerProvider>(new TextViewTaggerProvider<DelimiterHighlightTagger>(typeof(DelimiterHighlightTagger)));
            this.RegisterService<IStructureMatcher>(matcher);
        }

        /// <summary>
        /// Null options leave the current registration untouched. Otherwise the corrector is
        /// removed first and re-added only when auto-uppercase is enabled, so repeated calls switch
        /// it on and off without duplicates.
        /// </summary>
        public void ApplyOptions(IOptionsProvider options)
        {
            if (options == null)
            {
                return;
            }

            UnregisterService<SqlAutoCaseCorrector>();

            if (options.CompletionOptions.RefactoringOptions.AutoUppercaseKeywordsAsYouType)
            {
                RegisterService<SqlAutoCaseCorrector>(new SqlAutoCaseCorrector());
            }
        }
    }
}
