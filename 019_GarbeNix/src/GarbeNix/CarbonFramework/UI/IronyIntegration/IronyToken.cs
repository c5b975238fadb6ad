/*
 * Wraps a lexed Irony terminal as an editor token whose Key is the terminal name and whose Id
 * comes from the IronyTokenIdProvider map. DocumentEnd builds a marker token with id -1 and key
 * "EOF", and that id lies outside the provider's valid id range.
 */
namespace GarbeNix.CarbonFramework.UI.IronyIntegration
{
    using global::Irony.Parsing;
    using System;
    using ActiproSoftware.Text;
    using ActiproSoftware.Text.Lexing.Implementation;

    public class IronyToken : TokenBase
    {
        private readonly int _id;
        private readonly string _key;

        public IronyToken(
            int startOffset,
            int length,
            TextPosition startPosition,
            TextPosition endPosition,
            string term,
            IronyTokenIdProvider provider)
            : base(startOffset, length, startPosition, endPosition)
        {
            if (provider == null)
            {
                throw new ArgumentNullException("provider");
            }

            // The provider returns MaxId for a name it does not know, and that id is shared with
            // the last terminal, so the key keeps the original term.
            this._id = provider.GetId(term);
            this._key = term;
        }

        // This is constructor for Document End
        private IronyToken(
            int startOffset,
            int length,
            TextPosition startPosition,
            TextPosition endPosition,
            int id)
            : base(startOffset, length, startPosition, endPosition)
        {
            this._id = id;
            _key = "EOF";
        }

        public override int Id
        {
            get { return this._id; }
        }

        public override string Key
        {
            get { return this._key; }
        }

        public static IronyToken DocumentEnd(int startOffset, int length, TextPosition startPosition, TextPosition endPosition)
        {
            // Only this factory reaches the private end-of-document constructor.
            return new IronyToken(startOffset, length, startPosition, endPosition, -1);
        }
    }
}
