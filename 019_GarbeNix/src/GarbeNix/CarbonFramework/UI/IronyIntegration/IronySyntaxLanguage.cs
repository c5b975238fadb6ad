/*
 * Builds an editor syntax language from an Irony grammar. It registers a lexer and parser for the
 * grammar, taggers for token colouring, parse errors and delimiter highlights, and a matcher for
 * parentheses and square brackets. The highlighting styles it registers go into the shared ambient
 * registry, keyed by the classification types that IronyTokenTagger creates in its static
 * constructor, so every constructed language writes to the same entries.
 */
namespace GarbeNix.CarbonFramework.UI.IronyIntegration
{
    #region Using Directives
    using ActiproSoftware.Text;
    using ActiproSoftware.Text.Analysis.Implementation;
    using ActiproSoftware.Text.Implementation;
    using ActiproSoftware.Text.Tagging.Implementation;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation;
    using global::Irony.Parsing;
    using System.Windows.Media;

    #endregion ## Using Directives ##

    public class IronySyntaxLanguage<T> : SyntaxLanguage where T : Grammar
    {
        #region Constructors
        /// <summary>
        /// The language is named after the grammar type, so two languages over the same grammar
        /// type share a name.
        /// </summary>
        public IronySyntaxLanguage(T grammar) : base (typeof(T).Name)
        {
            this.RegisterLexer(new IronyLexer(grammar));
            this.RegisterParser(new IronyParser(grammar));

            this.RegisterService(new TokenTaggerProvider<IronyTokenTagger>());
            this.RegisterService(new CodeDocumentTaggerProvider<ParseErrorTagger>(typeof(ParseErrorTagger)));
            // Each bracket token id comes from a new lexer over the same grammar, so these ids
            // must equal the ids the registered lexer gives those symbols for brackets to pair up;
            // curly braces are not matched.
            StructureMatcher matcher = new StructureMatcher
                                           {
                                               CanMatchSquareBraces = true,
                                               CanMatchCurlyBraces = false,
                                               CanMatchParentheses = true,
                                               OpenParenthesisTokenId = new IronyLexer(grammar).GetTokenId("("),
                                               CloseParenthesisTokenId = new IronyLexer(grammar).GetTokenId(")"),
                                               OpenSquareBraceTokenId = new IronyLexer(grammar).GetTokenId("["),
                                               CloseSquareBraceTokenId = new IronyLexer(grammar).GetTokenId("]")
                                           };

            this.RegisterService(new TextViewTaggerProvider<DelimiterHighlightTagger>(typeof(DelimiterHighlightTagger)));
            this.RegisterStructureMatcher(matcher);

            // Create and register highlighting styles
            DisplayItemClassificationTypeProvider displayItemClassificationTypes = new DisplayItemClassificationTypeProvider();
            // Registers the display item classification types so that DelimiterMatching, which the
            // last style below uses, is set up.
            displayItemClassificationTypes.RegisterAll();

            // Strings are dark red, punctuation and operators black, objects and object functions
            // steel blue and dark orange, and properties and property functions get custom RGB
            // colours.
            AmbientHighlightingStyleRegistry.Instance.Register(IronyTokenTagger.StringType, new HighlightingStyle(Brushes.DarkRed));

            AmbientHighlightingStyleRegistry.Instance.Register(IronyTokenTagger.PunctuationType, new HighlightingStyle(Brushes.Black));
            AmbientHighlightingStyleRegistry.Instance.Register(IronyTokenTagger.OperatorType, new HighlightingStyle(Brushes.Black));

            AmbientHighlightingStyleRegistry.Instance.Register(IronyTokenTagger.ObjectType, new HighlightingStyle(Brushes.SteelBlue));
            AmbientHighlightingStyleRegistry.Instance.Register(IronyTokenTagger.PropertyType, new HighlightingStyle(new SolidColorBrush(Color.FromRgb(81, 1, 21))));
            AmbientHighlightingStyleRegistry.Instance.Register(IronyTokenTagger.ObjectFunctionType, new HighlightingStyle(Brushes.DarkOrange));
            AmbientHighlightingStyleRegistry.Instance.Register(IronyTokenTagger.PropertyFunctionType, new HighlightingStyle(new SolidColorBrush(Color.FromRgb(205, 192, 146))));

            // Matched delimiters are drawn black on a light gray background.
            AmbientHighlightingStyleRegistry.Instance.Register(displayItemClassificationTypes.DelimiterMatching, new HighlightingStyle(Brushes.Black, Brushes.LightGray), true);
        }

        #endregion ## Constructors ##
    }
}
