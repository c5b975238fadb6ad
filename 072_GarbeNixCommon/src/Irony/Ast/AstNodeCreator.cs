/*
 * Delegate and interface shapes for creating or initializing AST nodes from parse-tree nodes.
 */
using GarbeNix.Common.Irony.Parsing.Parser;

namespace GarbeNix.Common.Irony.Ast
{
  public delegate void AstNodeCreator(AstContext context, ParseTreeNode parseNode);
  public delegate object DefaultAstNodeCreator();

  public interface IAstNodeInit {
    void Init(AstContext context, ParseTreeNode parseNode);
  }
}
