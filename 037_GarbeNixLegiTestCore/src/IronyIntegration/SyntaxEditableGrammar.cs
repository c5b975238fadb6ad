/*
 * Irony grammar base that must also supply the structure matcher and default highlighting styles
 * that IronySyntaxLanguage registers. Both constructors forward to Irony's Grammar, and the second
 * one passes case sensitivity.
 */
using Irony.Parsing;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Analysis;
using ActiproSoftware.Text.Analysis.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation;

namespace GarbeNix.LegiTest.Core.IronyIntegration {
    public abstract class SyntaxEditableGrammar : Irony.Parsing.Grammar {

        protected SyntaxEditableGrammar() {

        }

        protected SyntaxEditableGrammar(bool caseSensitive)
                : base(caseSensitive) {

        }

        public abstract StructureMatcher StructureMatcher { get; }
        public abstract HighlightingStyleRegistry DefaultStyleRegistry { get; }
    }
}
