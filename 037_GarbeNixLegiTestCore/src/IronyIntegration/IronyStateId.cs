/*
 * Minimal ILexicalState that carries only a numeric Id, a default token ID, a tag and a
 * transition. Key, child states, lexer and scopes always return null, so callers must not rely on
 * them.
 */
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;

namespace GarbeNix.LegiTest.Core.IronyIntegration {
    public class IronyStateId : ILexicalState {
        public string Key {
            get { return null; }
        }

        public ILexicalStateCollection ChildLexicalStates {
            get { return null; }
        }

        public int DefaultTokenId {
            get;
            set;
        }

        /// <summary>
        /// Filled by IronyScopeStore from the integer state it receives.
        /// </summary>
        public int Id {
            get;
            set;
        }

        public ILexer Lexer {
            get { return null; }
        }

        public ILexicalScopeCollection LexicalScopes {
            get { return null; }
        }

        private object _tag;
        public object Tag {
            get {
                return _tag;
            }
            set {
                _tag = value;
            }
        }

        private ILexicalStateTransition _transition;
        public ILexicalStateTransition Transition {
            get {
                return this._transition;
            }
            set {
                this._transition = value;
            }
            
        }
    }
}
