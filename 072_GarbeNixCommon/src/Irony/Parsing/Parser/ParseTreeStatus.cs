/*
 * Status values of a parse tree: Parsing (the default 0), Partial, Parsed, Error.
 */
using GarbeNix.Common.Irony.Parsing.Data;

namespace GarbeNix.Common.Irony.Parsing.Parser
{
  public enum ParseTreeStatus {
    Parsing, 
    Partial,
    Parsed,
    Error
  }
}
