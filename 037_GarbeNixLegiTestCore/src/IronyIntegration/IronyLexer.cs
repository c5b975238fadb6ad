/*
 * Adapts an Irony grammar to the editor's lexer interface. The constructor builds an Irony scanner
 * and a token id provider from the grammar. Parse copies the requested snapshot range into a
 * string and scans it token by token. It reports each token, with its snapshot positions and
 * optional lexical state, to the lexer target, between OnPreParse and OnPostParse calls.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Utility;
using Irony.Parsing;
using Irony.Parsing;
using Irony.Parsing;
using Irony.Parsing;
using Irony;

namespace GarbeNix.LegiTest.Core.IronyIntegration
{
	[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Lexer", Justification = "Is correct.")]
	public class IronyLexer : ILexer, IKeyedObject
	{
		private readonly Scanner _scanner;
		private readonly IronyTokenIdProvider _tokenIdProvider;
		private readonly string _key;

		public IronyLexer(Grammar grammar)
		{
			if (grammar == null)
			{
				throw new ArgumentNullException("grammar");
			}

			var languageData = new LanguageData(grammar);
			var parser = new Parser(grammar);
			_scanner = new Scanner(parser);
			_tokenIdProvider = new IronyTokenIdProvider(languageData);

			// The key is the grammar's type name plus "Lexer"; for example, a grammar class
			// ExprGrammar gives ExprGrammarLexer.
			_key = grammar.GetType().Name + "Lexer";
		}

		public int GetTokenId(string term)
		{
			return _tokenIdProvider.GetId(term);
		}

		public string Key { get { return _key; } }

		public TextRange Parse(TextSnapshotRange snapshotRange, ILexerTarget parseTarget)
		{
			if (parseTarget == null)
			{
				throw new ArgumentNullException("parseTarget");
			}

			int startOffset = snapshotRange.StartOffset;
			int endOffset = snapshotRange.EndOffset;

			// The target may move the start offset. Scanning begins at the returned value but
			// still stops at the original range end.
			ILexerContext context = parseTarget.OnPreParse(ref startOffset);

			int offset = startOffset;

			var bufferReader = snapshotRange.Snapshot.GetReader(startOffset).BufferReader;
			string source = bufferReader.GetSubstring(startOffset, endOffset - startOffset);

			// The scanner sees only the substring, so its token positions are relative to it, and
			// startOffset is added back below.
			_scanner.VsSetSource(source, 0);

			// Scanning resumes in the lexical state stored in the target's scope state, or in
			// state 0 when there is none.
			int lexicalState = context.ScopeState == null ? 0 : context.ScopeState.LexicalState.Id;
			Token token;

			// An IndexOutOfRangeException from the scanner is treated as running out of tokens.
			try
			{
				token = _scanner.VsReadToken(ref lexicalState);
			}
			catch (IndexOutOfRangeException)
			{
				token = null;
			}

			bool continueParsing = true;

			while (continueParsing && token != null)
			{
				// Example: with startOffset 100, a token at substring position 5 with length 3
				// gives offset 104. Its begin position is taken from offset 105 and its end
				// position from offset 107.
				offset = token.Location.Position + startOffset - 1;

				// A token that reaches past the range end ends the loop without being reported.
				if (offset + token.Length > snapshotRange.EndOffset)
				{
					token = null;
				}
				else
				{
					TextPosition end = snapshotRange.Snapshot.OffsetToPosition(token.Length + offset);
					TextPosition begin = snapshotRange.Snapshot.OffsetToPosition(offset + 1);

					string text;

					if (token.KeyTerm != null)
					{
						text = token.KeyTerm.Name;
					}
					else if (token.Terminal != null)
					{
						text = token.Terminal.Name;
					}
					else
					{
						text = token.Text;
					}

					var scopeStateNode = lexicalState == 0 ? null : new IronyScopeStore(lexicalState);

					continueParsing = parseTarget.OnTokenParsed(new IronyToken(offset + 1, token.Text.Length, begin, end, text, _tokenIdProvider), scopeStateNode);

					try
					{
						token = _scanner.VsReadToken(ref lexicalState);
					}
					catch (IndexOutOfRangeException)
					{
						token = null;
					}
				}
			}

			// When the offset reaches the buffer length, a zero-length document-end token is
			// reported at that offset, clamped to the range end, together with the final lexical
			// state.
			if (bufferReader.Length <= offset)
			{
				if (offset > snapshotRange.EndOffset)
				{
					offset = snapshotRange.EndOffset;
				}

				var documentEnd = IronyToken.DocumentEnd(endOffset, 0, snapshotRange.Snapshot.OffsetToPosition(offset), snapshotRange.Snapshot.OffsetToPosition(offset));
				parseTarget.OnTokenParsed(documentEnd, new IronyScopeStore(lexicalState));
			}

			parseTarget.OnPostParse(offset);
			return new TextRange(startOffset, offset);
		}

		public ITokenIdProvider TokenIdProvider
		{
			get
			{
				return _tokenIdProvider;
			}
		}
	}
}
