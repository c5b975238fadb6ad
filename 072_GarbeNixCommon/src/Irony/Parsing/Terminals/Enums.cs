/*
 * Terminal options: letter-case restrictions and flag sets for free-text and identifier terminals.
 */
using System;

namespace GarbeNix.Common.Irony.Parsing.Terminals
{
  public enum CaseRestriction {
    None,
    FirstUpper,
    FirstLower,
    AllUpper,
    AllLower
  }

  [Flags]
  public enum FreeTextOptions {
    None = 0,
    ConsumeTerminator = 0x01,
    IncludeTerminator = 0x02,
    AllowEof = 0x04,
  }

  [Flags]
  public enum IdOptions : short {
    None = 0,
    AllowsEscapes = 0x01,
    /// <summary>
    /// Includes AllowsEscapes, so CanStartWithEscape is 0x03 and setting it sets both bits.
    /// </summary>
    CanStartWithEscape = 0x02 | AllowsEscapes,
    IsNotKeyword = 0x10, //if "true", then ID cannot be equal to SAME-CASE keyword; 
    NameIncludesPrefix = 0x20,
  }

}
