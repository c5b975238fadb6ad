/*
 * Builds the token sequence for one SQL batch and merges names joined by "." or ":" into single
 * tokens. GetBatchFromDocumentOffset reads tokens backwards from a document offset until a stop
 * token and restores their order. It then passes them with the offset through
 * CursorReferencedTokenStore to the merging constructor. That constructor walks the tokens once,
 * tracks whether the previous, current and next tokens are name-like or separators, and collects
 * qualifying runs in a StringBuilder. Each run is flushed as one Identifier or Variable token; the
 * other constructor stores a given sequence as it is.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Windows.Extensions;
using GarbeNix.Common.Sql.Parsing;
using GarbeNix.SqlEditor.Helper;

namespace GarbeNix.SqlEditor.Tokenization {

public class PreParsedTokenStore: IEnumerable<TokenStorage> {
    private readonly IList<TokenStorage> _outputList = new List<TokenStorage>();

    public TokenStorage this[int index] {
        get {
            return _outputList[index];
        }
        set {
            _outputList[index] = value;
        }
    }

    public int Count {
        get {
            return _outputList.Count;
        }
    }

    /// <summary>
    /// The cursor's document offset, carried along unchanged from the input store or constructor
    /// argument.
    /// </summary>
    public int CursorOffset {
        get;
        private set;
    }

    public TextRange Range {
        get {
            if (_outputList.Count == 0) {
                return TextRange.Deleted;
            }
            return new TextRange(_outputList.First().Range.StartOffset, _outputList.Last().Range.EndOffset);
        }
    }

    /// <summary>
    /// Adds the given tokens as they are, without merging any names.
    /// </summary>
    public PreParsedTokenStore(IEnumerable<TokenStorage> subQueryList, int cursorOffset) {
        _outputList.AddRange(subQueryList);
        CursorOffset = cursorOffset;
    }

    public PreParsedTokenStore(CursorReferencedTokenStore initialTokenStore) {
        if (initialTokenStore == null) {
            throw new ArgumentNullException("initialTokenStore");
        }
        var inputList = initialTokenStore.Tokens;
        CursorOffset = initialTokenStore.CursorOffset;
        // The Pre flags mean a token is name-like: an Identifier, a Variable, or a ReservedWord
        // that is not a pure keyword. The Post flags mean the token is a "." or ":" separator. The
        // isPreValid and isPostValid flags describe the next token, and the Name flags describe
        // the current one.
        var isPreNameValid = false;
        var isPreValid = false;
        var isInJoinBlock = false;
        int startOffset = -1, endOffset = -1;
        var sb = new StringBuilder(32);
        var isPostNameValid = false;
        var isPostValid = false;
        var joinWordType = TokenWordType.Identifier;
        for (int i = 0; i < inputList.Count; i++) {
            // Seeds the next-token flags from token 0, so that the shift at the top of each
            // iteration yields the current token's flags.
            if (i == 0) {
                var first = inputList[0];
                isPostValid = first.Text == "." || first.Text == ":";
                isPreValid = first.WordType == TokenWordType.Identifier ||
                             first.WordType == TokenWordType.Variable ||
                             (
                                first.WordType == TokenWordType.ReservedWord &&
                                !SqlWordIdentifier.IsPureKeyword(first.Text)
                             );
            }
            var current = inputList[i];
            var currentText = current.Text;
            // Shifts the window: the current flags become the previous-token flags and the next
            // flags become the current ones, before the next-token flags are recomputed below.
            var wasPostNameValid = isPostNameValid;
            isPostNameValid = isPostValid;
            var preOfPreValid = isPreNameValid;
            isPreNameValid = isPreValid;
            if (i < inputList.Count - 1) {
                var next = inputList[i + 1];
                var nextText = next.Text;
                isPostValid = (
                                  nextText == "." ||
                                  nextText == ":"
                              );
                switch (next.WordType) {
                case TokenWordType.Identifier:
                case TokenWordType.Variable:
                    isPreValid = true;
                    break;
                case TokenWordType.ReservedWord:
                    isPreValid = !SqlWordIdentifier.IsPureKeyword(nextText);
                    break;
                default:
                    isPreValid = false;
                    break;
                }
            } else {
                // Past the last token there is no next token, so neither next-token flag holds.
                isPostValid = false;
                isPreValid = false;
            }
            // A name merges when a separator touches it on either side, and a separator merges
            // when a name or separator is on either side. Example: for a . b c, with a dot whose
            // word type is none of the name types, a starts a block and the dot and b are
            // appended. Then c, with no separator next to it, closes the block, giving a.b
            // followed by c.
            var mergingNamesIsValid = isPreNameValid && (isPostValid || wasPostNameValid) ||
                            isPostNameValid && (wasPostNameValid || isPostValid || isPreValid || preOfPreValid);
            // Two name-like tokens in a row cannot form one name, so inside a block this ends the
            // current name and starts a new one at the current token.
            var mergingNamesIsInvalid = preOfPreValid && isPreNameValid;
            if (mergingNamesIsValid && isInJoinBlock) {
                if (mergingNamesIsInvalid) {
                    // The merged token spans from the first to the last collected token, and its
                    // type is Variable only if the block began with a variable.
                    _outputList.Add(new TokenStorage(sb.ToString(), new TextRange(startOffset, endOffset), joinWordType));
                    joinWordType = current.WordType == TokenWordType.Variable ? TokenWordType.Variable : TokenWordType.Identifier;

                    // restart collection
                    sb.Length = 0;
                    startOffset = current.Range.StartOffset;
                    endOffset = current.Range.EndOffset;
                    sb.Append(currentText);
                } else {
                    sb.Append(currentText);
                    endOffset = current.Range.EndOffset;
                }
            } else if (mergingNamesIsValid && !isInJoinBlock) {
                joinWordType = current.WordType == TokenWordType.Variable ? TokenWordType.Variable : TokenWordType.Identifier;
                isInJoinBlock = true;
                sb.Length = 0;
                sb.Append(currentText);
                startOffset = current.Range.StartOffset;
                endOffset = current.Range.EndOffset;
            } else if (!mergingNamesIsValid && isInJoinBlock) {
                isInJoinBlock = false;
                // The token that breaks the run is kept unmerged after the flushed name.
                _outputList.Add(new TokenStorage(sb.ToString(), new TextRange(startOffset, endOffset), joinWordType));
                _outputList.Add(current);
                // restart discovery
                startOffset = -1;
                endOffset = -1;
            } else {
                _outputList.Add(current);
            }
        }
        // Flushes a name that is still being collected when the input ends.
        if (isInJoinBlock) {
            _outputList.Add(new TokenStorage(sb.ToString(), new TextRange(startOffset, endOffset), joinWordType));
        }
    }

    #region IEnumerable<TokenStorage> Members

    public IEnumerator<TokenStorage> GetEnumerator() {
        return _outputList.GetEnumerator();
    }

    IEnumerator IEnumerable.GetEnumerator() {
        return _outputList.GetEnumerator();
    }

    #endregion

    /// <summary>
    /// Collects the batch that ends at offset by reading tokens backwards and inserting each at the
    /// front to restore document order. Reading stops when no token is returned or at the first
    /// token with Id 10, which is itself excluded.
    /// </summary>
    internal static PreParsedTokenStore GetBatchFromDocumentOffset(ITextSnapshot snapshot, int offset) {
        var documentReader = snapshot.GetReader(offset);
        var tokenStorageList = new List<TokenStorage>();
        var token = InterestingTokenStream.ReadReverse(documentReader);
        while (token != null) {
            if (token.Id == 10) {
                break;
            }
            // The token text is taken from the snapshot by the token's range.
            tokenStorageList.Insert(0, new TokenStorage(snapshot.GetSafeSubstring(token.TextRange), token));
            token = InterestingTokenStream.ReadReverse(documentReader);
        }
        return new PreParsedTokenStore(new CursorReferencedTokenStore(tokenStorageList, offset));
    }
}

}
