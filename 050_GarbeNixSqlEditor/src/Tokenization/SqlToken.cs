using ActiproSoftware.Text.Lexing.Implementation;

namespace GarbeNix.SqlEditor.Tokenization
{
    /// <summary>
    /// Implements an IToken for the TSQL language.
    /// </summary>
    internal class SqlToken : TokenBase
    {
        /// <summary>
        /// The only member that differs from the base token.
        /// </summary>
        public override int Id { get; }
    }
}
