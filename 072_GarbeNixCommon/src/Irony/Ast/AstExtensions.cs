/*
 * Picks the child parse nodes an AST node is built from: all children, unless the term's AST
 * config has a PartsMap.
 */
using GarbeNix.Common.Irony.Parsing;
using GarbeNix.Common.Irony.Parsing.Grammar;
using GarbeNix.Common.Irony.Parsing.Parser;

namespace GarbeNix.Common.Irony.Ast {
  public static class AstExtensions {
    public static ParseTreeNodeList GetMappedChildNodes(this ParseTreeNode node) {
      var term = node.Term;
      if(!term.HasAstConfig())
        return node.ChildNodes;
      var map = term.AstConfig.PartsMap;
      if(map == null)
        return node.ChildNodes;
      var nodes = new ParseTreeNodeList();
      for(var i = 0; i < map.Length; i++) {
        // Each map entry is a child index, so map {2, 0} returns child 2, then child 0.
        var childIndex = map[i];
        nodes.Add(node.ChildNodes[childIndex]);
      }//for i
      return nodes;
    }//method

  }//class
}//namespace
