/*
 * Parse data that adds an Irony parse tree to Actipro's parse data and parse-error contracts.
 */
using ActiproSoftware.Text.Parsing;
using Irony.Parsing;

namespace GarbeNix.LegiTest.Core.IronyIntegration
{
    public interface IIronyParseData : IParseData, IParseErrorProvider
    {
        ParseTree ParseTree { get; }
    }
}
