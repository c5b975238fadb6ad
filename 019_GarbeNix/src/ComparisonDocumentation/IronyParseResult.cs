/*
 * Bundles the parsed snapshot, Irony's parse tree and the converted parse errors into one result
 * with read-only properties, which IronyParser returns to the editor.
 */
using System.Collections.Generic;
using Irony.Parsing;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Parsing;
using GarbeNix.CarbonFramework.UI.IronyIntegration;

namespace ComparisonDocumentation
{
  internal class IronyParseResult : IIronyParseData
  {
    /// <summary>
    /// The field is typed as IParseError so that the IronyParseError sequence from the constructor
    /// can be exposed through the interface type.
    /// </summary>
    private IEnumerable<IParseError> errors;
    private ParseTree parseTree;
    private ITextSnapshot snapshot;

    /// <summary>
    /// The errors sequence is stored as given; IronyParser passes a list, so it is not re-evaluated
    /// on each enumeration.
    /// </summary>
    public IronyParseResult(ITextSnapshot snapshot, ParseTree parseTree, IEnumerable<IronyParseError> errors)
    {
      this.Snapshot = snapshot;
      this.ParseTree = parseTree;
      this.Errors = errors;
    }

    public IEnumerable<IParseError> Errors
    {
      get
      {
        return errors;
      }
      private set
      {
        errors = value;
      }
    }

    /// <summary>
    /// Gets the Irony parse tree.
    /// </summary>
    /// <value>The Irony parse tree.</value>
    public ParseTree ParseTree
    {
      get
      {
        return parseTree;
      }
      private set
      {
        parseTree = value;
      }
    }

    public ITextSnapshot Snapshot
    {
      get
      {
        return snapshot;
      }
      private set
      {
        snapshot = value;
      }
    }
  }
}
