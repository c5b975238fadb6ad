/*
 * Builds a SyntaxEditor language from one grammar instance. The constructor takes the default
 * highlighting styles from the grammar, then registers several services over that same grammar: an
 * IronyLexer, an IronyParser, a token tagger of the TTagger type, a parse-error tagger, a
 * delimiter highlight tagger and the grammar's structure matcher. Last, it registers the
 * display-item classification types. Any editor using this language therefore gets lexing,
 * parsing, error marking and delimiter matching from a single grammar object.
 */
using System;
using ActiproSoftware;
using Irony.Parsing;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Analysis;
using ActiproSoftware.Text.Analysis.Implementation;
using ActiproSoftware.Text.Execution;
using ActiproSoftware.Text.Execution.Implementation;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.Implementation;
using ActiproSoftware.Text.Tagging;
using ActiproSoftware.Text.Tagging.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation;
using Irony;

namespace GarbeNix.LegiTest.Core.IronyIntegration {
    public class IronySyntaxLanguage<TGrammar, TTagger> : SyntaxLanguage
        where TGrammar : SyntaxEditableGrammar
        where TTagger : class, ITagger<ITokenTag> {

        private readonly HighlightingStyleRegistry _defaultStyleRegistry;

        public HighlightingStyleRegistry DefaultStyleRegistry {
            get {
                return this._defaultStyleRegistry;
            }
        }
    
        /// <summary>
        /// The language key comes from typeof(TGrammar), the declared type argument. A subclass
        /// instance passed in still gets the declared type's name.
        /// </summary>
        public IronySyntaxLanguage(TGrammar grammar)
                : base(typeof(TGrammar).Name) {
            if (grammar == null)
                throw new ArgumentNullException("grammar");
            
            this._defaultStyleRegistry = grammar.DefaultStyleRegistry;

            // The lexer and the parser receive the same grammar instance, so token terms and parse
            // results come from one definition.
            this.RegisterLexer(new IronyLexer(grammar));
            this.RegisterParser(new IronyParser(grammar));
            this.RegisterService<TokenTaggerProvider<TTagger>>(new TokenTaggerProvider<TTagger>());
            this.RegisterService<CodeDocumentTaggerProvider<ParseErrorTagger>>(
                    new CodeDocumentTaggerProvider<ParseErrorTagger>(typeof(ParseErrorTagger)));

            var structureMatcher = grammar.StructureMatcher;

            // The delimiter tagger works per text view and is registered together with the
            // grammar's structure matcher on the next line.
            this.RegisterService<TextViewTaggerProvider<DelimiterHighlightTagger>>(
                    new TextViewTaggerProvider<DelimiterHighlightTagger>(typeof(DelimiterHighlightTagger)));
            this.RegisterStructureMatcher(structureMatcher);
            // Runs on every construction, so each new language instance repeats this registration.
            new DisplayItemClassificationTypeProvider().RegisterAll();
        }
    }
}
