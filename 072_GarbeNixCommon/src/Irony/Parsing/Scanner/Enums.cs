using System;

namespace GarbeNix.Common.Irony.Parsing.Scanner
{
  public enum TokenCategory {
    Content,
    Outline,  //collapsible outline region
    Comment,
    Directive,  // #pragma, #include in c++; #reg in C#
    Error,
  }

  public enum TokenColor {
    Text,
    Keyword,
    Comment,
    Identifier,
    String,
    Number
  }
  /// <summary>
  /// IsIncomplete is 0x01; the other bits are unassigned.
  /// </summary>
  public enum TokenFlags {
    /// <summary>This flag is set if the token stream freeform text, not a valid token.</summary>
    IsIncomplete            = 0x01,
  }

  [Flags]
  public enum TokenTriggers {
    None = 0,
    MemberSelect = 0x01, //trigger parameters/members list
    MatchBraces = 0x02, //trigger braces highlighting
    //these are used to trigger param help
    ParameterStart = 0x10,
    ParameterNext = 0x20,
    ParameterEnd = 0x40,
    Parameter = 0x80,
    /// <summary>
    /// Combines all four parameter triggers: 0x10|0x20|0x40|0x80 = 0xF0.
    /// </summary>
    MethodTip = ParameterStart | ParameterNext | ParameterEnd | Parameter,
  }

  public enum TokenType   {
    Unknown,
    Text,
    Keyword,
    Identifier,
    String,
    Literal,
    Operator,
    Delimiter,
    WhiteSpace,
    LineComment,
    Comment,
  }

}
