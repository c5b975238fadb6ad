using System;
using GarbeNix.Common.Irony.Parsing.Parser;
using GarbeNix.Common.Irony.Parsing.Terminals;
using GarbeNix.Common.Irony.Parsing.Scanner;
using GarbeNix;

namespace GarbeNix.Common.Irony.Parsing.TokenFilters
{
    /// <summary>
    /// Flags may be combined, for example ProduceIndents | CheckBraces = 0x03.
    /// </summary>
    [Flags]
    public enum OutlineOptions
    {
        None = 0,
        ProduceIndents = 0x01,  // produce INDENT/OUTDENT tokens
        CheckBraces = 0x02,  // check matching pairs of braces or parenthesis in the code, GENERATE error if mismatch
        CheckOperator = 0x04, // check that continuation line does not start with operator (which is likely an error)
    }
}
