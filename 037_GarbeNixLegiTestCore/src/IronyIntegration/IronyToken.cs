/*
 * Token for the ActiPro lexer built from an Irony terminal. The public constructor resolves the Id
 * from the term name through IronyTokenIdProvider and keeps the term as Key. DocumentEnd instead
 * builds an end marker with Id -1 and Key "EOF".
 */
using System;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Lexing.Implementation;
using Irony;

namespace GarbeNix.LegiTest.Core.IronyIntegration {
    public class IronyToken : TokenBase {
        private readonly String _term;

        /// <summary>
        /// Only DocumentEnd calls this, which is why the term is fixed to "EOF".
        /// </summary>
        private IronyToken(int startOffset, int length, TextPosition startPosition, TextPosition endPosition, int id)
            : base(startOffset, length, startPosition, endPosition) {
            this.Id = id;
            this._term = "EOF";
        }

        public static IronyToken DocumentEnd(int startOffset, int length, TextPosition startPosition, TextPosition endPosition) {
            return new IronyToken(startOffset, length, startPosition, endPosition, -1);
        }

        public IronyToken(int startOffset, int length, TextPosition startPosition, TextPosition endPosition, string term, IronyTokenIdProvider provider)
            : base(startOffset, length, startPosition, endPosition) {
            if (provider == null)
                throw new ArgumentNullException("provider");

            // A term the provider does not know receives the provider's MaxId.
            this.Id = provider.GetId(term);
            this._term = term;
        }

        public override string Key {
            get { return _term; }
        }

        /// <summary>
        /// Getter-only override, so only the constructors can assign it.
        /// </summary>
        public override int Id {
            get;
        }
    }
}
