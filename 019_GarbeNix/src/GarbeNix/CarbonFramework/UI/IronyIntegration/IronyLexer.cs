/*
 * Runs an Irony scanner over a range of an editor snapshot and reports each token to the lexer
 * target. It carries Irony's numeric lexical state so lexing can resume where it left off. Parse
 * calls OnPreParse, then OnTokenParsed for each token, possibly an end-of-document token, and then
 * OnPostParse.
 */
using System;

using ActiproSoftware.Text;
using ActiproSoftware.Text.IO;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Parsing;
using Irony.Parsing;

using System.Diagnostics.CodeAnalysis;
namespace GarbeNix.CarbonFramework.UI.IronyIntegration
{
  [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Lexer", Justification = "Is correct.")]  
  public class IronyLexer : ILexer
  {
    private readonly Scanner scanner;
    private readonly IronyTokenIdProvider tokenIDProvider;
    private string key;

    public IronyLexer(Grammar grammar)
    {
      if (grammar == null)
      {
        throw new ArgumentNullException("grammar");
      }
    
      LanguageData data = new LanguageData(grammar);
      var parser = new Irony.Parsing.Parser(grammar);

      this.scanner = new Scanner(parser);

      this.tokenIDProvider = new IronyTokenIdProvider(data);

      // For example, a grammar class named ExprGrammar gives the key ExprGrammarLexer.
      Key = grammar.GetType().Name + "Lexer";
    }

    #region ILexer Members

    public string Key
    {
      get
      {
        return key;
      }
      private set
      {
        key = value;
      }
    }

    public ITokenIdProvider TokenIdProvider
    {
      get
      {
        return tokenIDProvider;
      }
    }

    public int GetTokenId(string term)
    {
      return tokenIDProvider.GetId(term);
    }

    public TextRange Parse(TextSnapshotRange snapshotRange, ILexerTarget parseTarget)
    {
      if (parseTarget == null)
      {
        throw new ArgumentNullException("parseTarget");
      }

      int startOffset = snapshotRange.StartOffset;
      int endOffset = snapshotRange.EndOffset;

      // OnPreParse may change startOffset through ref, so all later offsets use the adjusted
      // value.
      ILexerContext context = parseTarget.OnPreParse(ref startOffset);

      int newLastTokenOffset = startOffset;
      ITextBufferReader bufferReader = snapshotRange.Snapshot.GetReader(startOffset).BufferReader;

      // The scanner sees only this substring, so token positions are relative to startOffset and
      // are shifted below.
      string sourceText = bufferReader.GetSubstring(startOffset, endOffset - startOffset);
      scanner.VsSetSource(sourceText, 0);
      // Lexing resumes in the lexical state stored on the context, or in state 0 when there is
      // none.
      int lexicalState = context.ScopeState == null ? 0 : context.ScopeState.LexicalState.Id;

      Token token;

      // Throws an exception for empty strings   
      try
      {
        token = scanner.VsReadToken(ref lexicalState);
      }
      catch (IndexOutOfRangeException)
      {
        token = null;
      }

      bool continueParsing = true;
      while (continueParsing && token != null)
      {
        // The stored offset is one less than the token's absolute start, and the +1 below restores
        // it. For example, startOffset 100 and token position 4 give 103, so the token starts at
        // 104.
        newLastTokenOffset = token.Location.Position + startOffset - 1;

        // A token that runs past the end of the range stops lexing before it is reported.
        if (newLastTokenOffset + token.Length > snapshotRange.EndOffset)
        {
          break;
        }


        TextPosition endPosition = snapshotRange.Snapshot.OffsetToPosition(token.Length + newLastTokenOffset);
        TextPosition startPosition = snapshotRange.Snapshot.OffsetToPosition((newLastTokenOffset) + 1);

        string terminalName;
        // The terminal name comes from the key term if there is one, otherwise from the terminal,
        // otherwise from the token's raw text.
        if (token.KeyTerm != null)
        {
          terminalName = token.KeyTerm.Name;
        }
        else if (token.Terminal != null)
        {
          terminalName = token.Terminal.Name;
        }
        else
        {
          terminalName = token.Text;
        }

        // State 0 is reported with no scope node.
        IronyScopeStore node = lexicalState == 0 ? null : new IronyScopeStore(lexicalState);

        // Lexing stops when the target returns false.
        continueParsing = parseTarget.OnTokenParsed(new IronyToken((newLastTokenOffset) + 1, token.Text.Length, startPosition, endPosition, terminalName, tokenIDProvider), node);

        try
        {
          // If the scanner throws here, token is cleared and lexing ends.
          token = scanner.VsReadToken(ref lexicalState);
        }
        catch (IndexOutOfRangeException)
        {
          token = null;
        }
      }

      // An end-of-document token is sent only when the last token offset reaches the buffer
      // reader's length, and that offset is clamped to the range end.
      if (bufferReader.Length <= newLastTokenOffset)
      {
        if (newLastTokenOffset > snapshotRange.EndOffset)
        {
          newLastTokenOffset = snapshotRange.EndOffset;
        }

        IronyToken endOfDocumentToken = IronyToken.DocumentEnd(endOffset, 0, snapshotRange.Snapshot.OffsetToPosition(newLastTokenOffset), snapshotRange.Snapshot.OffsetToPosition(newLastTokenOffset));
        parseTarget.OnTokenParsed(endOfDocumentToken, new IronyScopeStore(lexicalState));
      }

      // OnPostParse runs even when no token was read; the returned range ends at the last token
      // offset.
      parseTarget.OnPostParse(newLastTokenOffset);

      return new TextRange(startOffset, newLastTokenOffset);
    }

    #endregion /// End of ILexer Members
  }
}
