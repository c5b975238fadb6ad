/*
 * Reparses the whole snapshot text with an Irony parser built from the grammar, then wraps the
 * tree and its messages for the editor.
 */
using System;
using System.Linq;

using Irony.Parsing;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.Implementation;
using ComparisonDocumentation;

namespace GarbeNix.CarbonFramework.UI.IronyIntegration
{
  public class IronyParser : ParserBase
  {
    private readonly Irony.Parsing.Parser parser;

    public IronyParser(Grammar grammar)
      : base((grammar == null ? "UnknownParser" : grammar.GetType().Name + "Parser"))
    {
      this.parser = new Irony.Parsing.Parser(grammar);
    }

    public override IParseData Parse(IParseRequest request)
    {
      if (request == null)
      {
        throw new ArgumentNullException("request");
      }

      // Without a text buffer reader, null is returned instead of a result.
      if (request.TextBufferReader == null)
      {
        return null;
      }

      var tree = parser.Parse(request.Snapshot.Text);
      return new IronyParseResult(request.Snapshot, tree, tree.ParserMessages.Select(x => new IronyParseError(x, request.Snapshot)).ToList());
    }
  }
}
