/*
 * Supplies ColorCode's C# language definition to the inherited highlighter, identified by type key
 * "CS".
 */
using ColorCode;

namespace GarbeNix.DocumentGen
{
  public class CSharpCodeHighlighter : ColorCodeHighlighter
  {

    public override string TypeIdentifier
    {
      get { return "CS"; }
    }

    protected override ILanguage Language
    {
      get { return Languages.CSharp; }
    }

  }
}
