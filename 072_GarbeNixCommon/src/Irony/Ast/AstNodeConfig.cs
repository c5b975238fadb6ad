#region using
using System;
using GarbeNix.Common.Irony.Parsing.Grammar;

#endregion

namespace GarbeNix.Common.Irony.Ast {

  public class AstNodeConfig {
    public object Data;
    public DefaultAstNodeCreator DefaultNodeCreator;
    public AstNodeCreator NodeCreator;
    public Type NodeType;
    //By default, an AST node is constructed from node structure; if PartsMap is not null, it defines the custom mapping from
    // parse nodes to AST node.
    // For example "Declaration.AstConfig.PartsMap = new int[] { 1, 2 }" tells the AstBuilder to include only parts 1 and 2 from the Declaration parse match
    // to AST node.
    public int[] PartsMap;

    public AstNodeConfig() {
    }

    /// <summary>
    /// A node can be built only from NodeCreator or NodeType; DefaultNodeCreator and Data alone do
    /// not count.
    /// </summary>
    public bool CanCreateNode() {
      return NodeCreator != null || NodeType != null;
    }
  }//class

}//namespace
