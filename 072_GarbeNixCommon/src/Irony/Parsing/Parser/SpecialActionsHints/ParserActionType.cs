/*
 * Shift-or-reduce preference, plus delegate shapes for running and previewing custom parser
 * actions.
 */
namespace GarbeNix.Common.Irony.Parsing.Parser.SpecialActionsHints
{

  public enum PreferredActionType{ Shift, Reduce }

  public delegate void ExecuteActionMethod(ParsingContext context, CustomParserAction action);
  public delegate void PreviewActionMethod(CustomParserAction action);

}
