/*
 * Parser mode, option flag and status enumerations; the ParserAction alias names LRAction from the
 * Data namespace within this namespace block.
 */
using GarbeNix.Common.Irony.Parsing.Data;
using GarbeNix.Common.Irony.Parsing.Grammar;
using GarbeNix.Common.Irony.Parsing.Parser.SpecialActionsHints;
using GarbeNix.Common.Irony.Parsing.Scanner;

namespace GarbeNix.Common.Irony.Parsing.Parser
{
  using ParserAction = Data.LRAction;

  public enum ParseMode {
    File,
    VsLineScan,
    CommandLine
  }
  /// <summary>
  /// Bit flags: Reserved | AnalyzeCode is 0x11.
  /// </summary>
  [System.Flags]
  public enum ParseOptions {
    Reserved = 0x01,
    AnalyzeCode = 0x0010
  }

  /// <summary>
  /// Init is 0, so default(ParserStatus) is Init.
  /// </summary>
  public enum ParserStatus {
    Init = 0, //Just before restarted
    Parsing,
    Previewing,
    Recovering,
    Accepted, //final states
    AcceptedPartial, //used in recovery mode
    Error,
  }

}
