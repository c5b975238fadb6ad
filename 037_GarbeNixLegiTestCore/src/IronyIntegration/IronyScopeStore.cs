/*
 * Scope-state node whose lexical state is an IronyStateId built from an integer state. Scope and
 * parent are plain settable properties.
 */
using ActiproSoftware.Text.Lexing;

namespace GarbeNix.LegiTest.Core.IronyIntegration {
    public class IronyScopeStore : ILexicalScopeStateNode {
        public IronyScopeStore(int state) {
            LexicalState = new IronyStateId { Id = state };
        }
        public ILexicalScope LexicalScope { get; set; }
        
        public ILexicalState LexicalState { get; set; }

        public ILexicalScopeStateNode Parent { get; set; }
    }
}
