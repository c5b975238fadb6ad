/*
 * Contract exposing an AST node's position and its child nodes for browsing.
 */
using System.Collections;

namespace GarbeNix.Common.Irony.Ast
{
  public interface IBrowsableAstNode {
    int Position {get;}
    IEnumerable GetChildNodes();
  }

}
