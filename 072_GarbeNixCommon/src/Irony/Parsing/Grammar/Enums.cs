/*
 * Grammar-level enumerations: operator associativity, error levels, language and list-building
 * option flags, and term report grouping.
 */
using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.Common.Irony.Parsing.Grammar
{
  public enum Associativity {
    Left,
    Right,
    Neutral  //for non-associative ops like "="
  }
  /// <summary>
  /// Values rise in declaration order, from NoError 0 to InternalError 5.
  /// </summary>
  public enum GrammarErrorLevel {
    NoError,
    Info,
    Warning,
    Conflict,
    Error,
    InternalError
  }

  #region LanguageFlags
  [Flags]
  public enum LanguageFlags {
    None = 0,
    NewLineBeforeEOF = 0x01,
    EmitLineStartToken = 0x02,
    DisableScannerParserLink = 0x04,
    //Automatically creates ast nodes according to node types specified for non-terminals. 
    CreateAst= 0x08,

    SupportsCommandLine = 0x200,
    TailRecursive = 0x400,
    SupportsBigInt = 0x1000,
    SupportsComplex = 0x2000,
    SupportsRational = 0x4000,
    Default = None,
  }
  #endregion

  #region TermListOptions
  [Flags]
  public enum TermListOptions {
    None              = 0,
    AllowEmpty        = 0x01,
    AllowTrailingDelimiter = 0x02,
    AddPreferShiftHint= 0x04,
    /// <summary>
    /// PlusList is AddPreferShiftHint alone (0x04); StarList adds AllowEmpty, giving 0x05.
    /// </summary>
    PlusList = AddPreferShiftHint,
    StarList = AddPreferShiftHint | AllowEmpty
  }
  #endregion

  public enum TermReportGroupType {
    Normal,
    DoNotReport,
    Operator,
  }
}
