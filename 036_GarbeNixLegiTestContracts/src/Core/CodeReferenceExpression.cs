/*
 * Wraps a CodeDOM expression, and its constructors limit it to four kinds: variable, property,
 * field and primitive expressions. Any of these can then travel through one parameter or property
 * type. Implicit conversions let callers pass such CodeDOM objects directly, and the static
 * ToCodeReferenceExpression overloads give named equivalents.
 */
using System.CodeDom;

namespace  GarbeNix.LegiTest.Contracts.Core
{
  public class CodeReferenceExpression
  {
    
    /// <summary>
    /// Held as the CodeExpression base type and set only by the constructors. No constructor checks
    /// for null, so a null argument gives a null Expression.
    /// </summary>
    private CodeExpression expression;

    public CodeReferenceExpression (CodeVariableReferenceExpression expression)
    {
      this.Expression = expression;
    }

    public CodeReferenceExpression(CodePropertyReferenceExpression expression)
    {
      this.Expression = expression;
    }

    public CodeReferenceExpression(CodeFieldReferenceExpression expression)
    {
      this.Expression = expression;
    }

    public CodeReferenceExpression(CodePrimitiveExpression expression)
    {
      this.Expression = expression;
    }

    /// <summary>
    /// Returns the wrapped expression as its base type, so callers needing the concrete kind must
    /// type-test or cast it.
    /// </summary>
    public CodeExpression Expression
    {
      get
      {
        return this.expression;
      }
      private set
      {
        this.expression = value;
      }
    }

    /// <summary>
    /// Each conversion builds a new wrapper, so two conversions of the same expression give
    /// distinct, reference-unequal instances.
    /// </summary>
    public static implicit operator CodeReferenceExpression(CodeVariableReferenceExpression expression)
    {
      return new CodeReferenceExpression(expression);
    }

    public static CodeReferenceExpression ToCodeReferenceExpression(CodeVariableReferenceExpression expression)
    {
      return new CodeReferenceExpression(expression);
    }

    public static implicit operator CodeReferenceExpression(CodePropertyReferenceExpression expression)
    {
      return new CodeReferenceExpression(expression);
    }

    public static CodeReferenceExpression ToCodeReferenceExpression(CodePropertyReferenceExpression expression)
    {
      return new CodeReferenceExpression(expression);
    }

    public static implicit operator CodeReferenceExpression(CodePrimitiveExpression expression)
    {
      return new CodeReferenceExpression(expression);
    }

    public static CodeReferenceExpression ToCodeReferenceExpression(CodePrimitiveExpression expression)
    {
      return new CodeReferenceExpression(expression);
    }

    public static implicit operator CodeReferenceExpression(CodeFieldReferenceExpression expression)
    {
      return new CodeReferenceExpression(expression);
    }

    public static CodeReferenceExpression ToCodeReferenceExpression(CodeFieldReferenceExpression expression)
    {
      return new CodeReferenceExpression(expression);
    }
  }
}
