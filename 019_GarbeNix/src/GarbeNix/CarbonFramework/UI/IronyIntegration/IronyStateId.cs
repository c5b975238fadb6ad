using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Utility;

namespace GarbeNix.CarbonFramework.UI.IronyIntegration
{
  /// <summary>
  /// Minimal ILexicalState that exists mainly to carry the Irony scanner state number in Id.
  /// </summary>
  public class IronyStateId : ILexicalState
  {
    private object tag;
    private ILexicalStateTransition transition;

    /// <summary>
    /// Initializes a new instance of the <see cref="IronyStateId"/> class.
    /// </summary>
    public IronyStateId()
    {
    }


    #region ILexicalState Members

    /// <summary>
    /// Gets the ILexicalStateCollection that contains the child ILexicalState for which this ILexicalState is a parent.
    /// </summary>
    /// <value>A ILexicalStateCollection that contains all the child ILexcicalState for which this ILexicalState is a parent.</value>
    public ILexicalStateCollection ChildLexicalStates
    {
      // No child states; callers must cope with null.
      get
      {
        return null;
      }
    }

    /// <summary>
    /// Gets or sets the default token ID used when lexing a token in this state and no lexical scope is active.
    /// </summary>
    /// <value>The default token ID used when lexing a token in this state and no lexical scope is active.</value>        
    public int DefaultTokenId
    {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the numeric ID that uniquely identifies this TextLexicalState instance as one that is recognized by the current ILexer.
    /// </summary>
    /// <value>The numeric ID that uniquely identifies this TextLexicalState instance as one that is recognized by the current ILexer.</value>
    public int Id
    {
      // Holds the Irony scanner state that IronyLexer passes back into VsReadToken when lexing
      // resumes.
      get;
      set;
    }

    /// <summary>
    /// Gets the key that uniquely identifies this object within its owning collection.
    /// </summary>
    /// <value>The key that uniquely identifies this object within its owning collection.</value>
    public string Key
    {
      get
      {
        // No key, lexer or scopes are provided; these members always return null.
        return null;
      }
    }

    /// <summary>
    /// Gets the ILexer instance uses this ILexicalState.
    /// </summary>
    /// <value>The ILexer instance uses this ILexicalState.</value>
    public ILexer Lexer
    {
      get
      {
        return null;
      }
    }

    /// <summary>
    /// Gets the ILexicalScopeCollection that contains the child token types for which this TextLexicalState is a lexical scope.
    /// </summary>
    /// <value>A ILexicalScopeCollection that contains all the child ILexicalScope instances for which this ILexicalState is a lexical scope.</value>
    public ILexicalScopeCollection LexicalScopes
    {
      get
      {
        return null;
      }
    }

    /// <summary>
    /// Gets or sets the object that can be used to associate additional information with this item.
    /// </summary>
    /// <value>The object used to associate additional information with this item.</value>
    public object Tag
    {
      get
      {
        return tag;
      }
      set
      {
        tag = value;
      }
    }

    /// <summary>
    /// Gets or sets an ILexicalStateTransition for this state.
    /// </summary>
    /// <value>The ILexicalStateTransition that indicates the next state as applicable.</value>
    public ILexicalStateTransition Transition
    {
      get
      {
        return transition;
      }
      set
      {
        transition = value;
      }
    }

    #endregion
  }
}
