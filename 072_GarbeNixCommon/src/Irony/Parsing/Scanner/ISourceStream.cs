/*
 * Scanner input contract: committed and preview positions, preview characters, symbol matching, an
 * end-of-input test and token creation for a terminal.
 */
using GarbeNix.Common.Irony.Parsing.Terminals;

namespace GarbeNix.Common.Irony.Parsing.Scanner
{
  public interface ISourceStream {
    SourceLocation Location { get; set; }
    char NextPreviewChar { get; }
    int Position { get; set; }
    char PreviewChar { get; }
    int PreviewPosition { get; set; }
    string Text { get; }
    Token CreateToken(Terminal terminal);
    Token CreateToken(Terminal terminal, object value);
    bool EOF();
    bool MatchSymbol(string symbol);
  }

}
