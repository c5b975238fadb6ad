using System;
using GarbeNix.Common.Irony.Parsing.Scanner;

namespace GarbeNix.Common.Irony.Parsing.Terminals
{
    /// <summary>
    /// Builds a token from the current source position for the given terminal; this delegate only
    /// fixes the signature and says nothing of what a failed match returns.
    /// </summary>
    public delegate Token MatchHandler(Terminal terminal, Parser.ParsingContext context, ISourceStream source);

    /// <summary>
    /// Flag values combine with bitwise OR, so each one keeps a distinct bit; the radix flags start
    /// at 0x100, leaving the low byte for behaviour flags.
    /// </summary>
    [Flags]
    public enum NumberOptions
    {
        None = 0,
        /// <summary>
        /// Default shares the value 0 with None, so testing a value for Default with HasFlag is
        /// always true.
        /// </summary>
        Default = 0,       //Default: integer or real number, no leading or trailing dot
        AllowStartEndDot = 0x01,  //Default: off; allows leading and trailing dots in fraction part, like .123 or 123.
        IntOnly = 0x02,    //Default: off; only integer numbers are recognized.
        NoDotAfterInt = 0x04,
        AllowSign = 0x08,  //allow sign (+ or -) coming before number; in this case "5-3" will be tokenized as 2 numbers: 5 and -3; so use it only 
        //if white space explicitly separates operator and number
        DisableQuickParse = 0x10,  //always use full algorithm for parsing numbers, not the "double.Parse" method
        AllowLetterAfter = 0x20,   //allow identifier chars just after the number, e.g. 3mbx
        AllowUnderscore = 0x40,  //Ruby allows underscore inside a number for readability: a = 1_234;
        Binary = 0x100,   //0b1001
        Octal = 0x200,    //0255
        Hex = 0x400,      //0xf000ffff
    }

    /// <summary>
    /// Default turns on regex object creation and unique switches; None clears both.
    /// </summary>
    [Flags]
    public enum RegexTermOptions
    {
        None = 0,
        AllowLetterAfter = 0x01,  //default is not allowed
        CreateRegExObject = 0x02,  //if false, do not create regex object; analyzer will take care of it. Ex: JavaScript
        UniqueSwitches = 0x04,  //Switches should be unique; make it default
        Default = CreateRegExObject | UniqueSwitches,
    }

    /// <summary>
    /// Backed by short, so every flag has to fit in 16 bits; the highest used now is 0x80.
    /// </summary>
    [Flags]
    public enum StringOptions : short
    {
        None = 0,
        IsChar = 0x01,         //single-quoted char, like 'a'
        //VB strings can double quote inside, "...""..."""
        AllowsDoubledQuote = 0x02,
        //When true, allow strings to include line breaks; 
        AllowsLineBreak = 0x04,
        IsTemplate = 0x08,
        //if true, do not include escapes into token value; good example is JavaScript regex literals (/expr/) 
        // where we do not need to un-escape the value inside //
        NoEscapes = 0x10,
        //if true (default), Python-style: "....\uFFFF"
        AllowsUEscapes = 0x20,
        //Python and ECMA script style 
        AllowsXEscapes = 0x40,
        //if true, allow three-digit octal codes
        AllowsOctalEscapes = 0x80,

        /// <summary>
        /// A composite of the three escape flags (0x80 | 0x20 | 0x40 = 0xE0); NoEscapes is kept
        /// apart from it.
        /// </summary>
        AllowsAllEscapes = AllowsOctalEscapes | AllowsUEscapes | AllowsXEscapes,
    }


}
