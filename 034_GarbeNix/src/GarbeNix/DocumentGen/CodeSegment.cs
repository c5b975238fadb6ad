using System.Collections.Generic;
using App.Support;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
  public class CodeSegment : DocumentObject
  {
    private readonly string code;
    private readonly ICodeHighlighter highlighter;

    /// <summary>
    /// The highlighter and code are stored as given; neither is checked for null here.
    /// </summary>
    public CodeSegment(ICodeHighlighter highlighter, string code)
    {
      this.highlighter = highlighter;
      this.code = code;
    }

    public CodeSegment(string codeTypeIdentifier, string code) 
      : this(HighlighterFactory.For(codeTypeIdentifier), code)
    {
    }

    /// <summary>
    /// With no language key, the factory is asked with an empty string and its answer is used
    /// unchanged.
    /// </summary>
    public CodeSegment(string code)
      : this(HighlighterFactory.For(string.Empty), code)
    {
    }

    /// <summary>
    /// Returns the actual code text; this should be the exact text and character
    /// positions of how it is to be rendered, no indentation should be removed
    /// or stripped out ahead of time
    /// </summary>
    public string Code
    {
      get { return code; }
    }

    public ICodeHighlighter Highlighter
    {
      get { return highlighter; }
    }

    /// <summary>
    /// Returns the DocumentObjectType for this class
    /// </summary>
    public override DocumentObjectType ObjectType
    {
      get { return DocumentObjectType.CodeSegment; }
    }

    public IEnumerable<TextSpan> TextSpans
    {
      get
      {
        // Highlighting runs again on every read, so callers that enumerate twice pay for it twice.
        return highlighter.GetFormattedTextSpans(code);
      }
    }

    /// <summary>
    /// A code segment is a leaf; no child object is ever accepted.
    /// </summary>
    public override bool ItemIsAValidChild(DocumentObject document)
    {
      return false;
    }

    internal override void PostRender(IRenderer rendererObject, RenderState state)
    {
      rendererObject.PostRender(this);
    }

    internal override void PreRender(IRenderer rendererObject, RenderState state)
    {
      rendererObject.PreRender(this);
    }
  }
}
