/*
 * Adapts an Irony parser to the ActiPro parsing framework. The constructor builds one Irony Parser
 * from the grammar and reuses it for every request. Parse runs it over the snapshot's full text
 * and wraps the tree, plus each parser message as an IronyParseError, in IronyParseData.
 */
using System;
using System.Linq;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Analysis;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.Implementation;
using App.Validation;
using Irony.Parsing;
using Irony.Parsing;
using Irony;

namespace GarbeNix.LegiTest.Core.IronyIntegration {
    public class IronyParser : ParserBase {

        private readonly Parser _parser;

        /// <summary>
        /// The base call runs before the body, so a null grammar is first named "UnknownParser" and
        /// only then rejected.
        /// </summary>
        public IronyParser(Grammar grammar)
                : base(grammar != null ? grammar.GetType().Name + "Parser" : "UnknownParser") {
            if (grammar == null)
                throw new ArgumentNullException("grammar");
            this._parser = new Parser(grammar);
        }

        public override IParseData Parse(IParseRequest request) {
            if (request == null)
                throw new ArgumentNullException("request");

            if (request.TextBufferReader == null)
                return null;

            var tree = this._parser.Parse(request.Snapshot.Text);
            return new IronyParseData(request.Snapshot, tree, tree.ParserMessages.Select(x => new IronyParseError(x, request.Snapshot)).ToList());
        }
    }
}
