/*
 * A minimal scope-state node that carries only Irony's numeric lexical state, wrapped in an
 * IronyStateId. The scope and parent start as null and can be set.
 */
using Irony.Parsing;
using ActiproSoftware.Text;
using ActiproSoftware.Text.IO;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Parsing;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.CarbonFramework.UI.IronyIntegration
{
  public class IronyScopeStore : ILexicalScopeStateNode
  {
    private ILexicalScope lexicalScope;
    private ILexicalState lexicalState;
    private ILexicalScopeStateNode parent;

    #region ILexicalScopeStateNode Members

    public ILexicalScope LexicalScope
    {
      get
      {
        return lexicalScope;
      }
      set
      {
        lexicalScope = value;
      }
    }

    public ILexicalState LexicalState
    {
      get
      {
        return lexicalState;
      }
      set
      {
        lexicalState = value;
      }
    }

    public ILexicalScopeStateNode Parent
    {
      get
      {
        return parent;
      }
      set
      {
        parent = value;
      }
    }

    #endregion

    /// <summary>
    /// The Id set here matches how IronyLexer.Parse reads its resume state, through
    /// ScopeState.LexicalState.Id; the lexer creates one of these for each token whose state is not
    /// zero.
    /// </summary>
    public IronyScopeStore(int state)
    {
      LexicalState = new IronyStateId { Id = state };
    }
  }
}
