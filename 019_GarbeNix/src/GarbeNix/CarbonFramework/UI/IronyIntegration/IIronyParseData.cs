using ActiproSoftware.Text.Parsing;
using Irony.Parsing;

namespace GarbeNix.CarbonFramework.UI.IronyIntegration
{
    /// <summary>
    /// Parse result that exposes the parse tree along with the parse errors.
    /// </summary>
    public interface IIronyParseData : IParseData, IParseErrorProvider
    {
        /// <summary>
        /// Gets the syntax tree root.
        /// </summary>
        ParseTree ParseTree { get; }

    }
}
