/*
 * Event data carrying a parse tree node; AstNode reads that node's AST node on each access rather
 * than storing it.
 */
using System;
using GarbeNix.Common.Irony.Parsing.Parser;

namespace GarbeNix.Common.Irony.Ast {
  public class AstNodeEventArgs : EventArgs {
    public readonly ParseTreeNode ParseTreeNode;

    public AstNodeEventArgs(ParseTreeNode parseTreeNode) {
      ParseTreeNode = parseTreeNode;
    }
    public object AstNode { get { return ParseTreeNode.AstNode; } }
  }//class
}
