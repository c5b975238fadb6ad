/*
 * Flattens one nesting level of recursively tokenized SQL into a flat token list for pattern
 * matching. The constructor walks the RecursiveTokenStore items in order. Nested constructs such
 * as subqueries, OVER clauses and DEFAULT clauses become a single empty-text Identifier
 * placeholder that spans their range. ReadWithClause, WriteWithClause and OptionClause items are
 * dropped together with the token stored before them, and other non-empty tokens are copied as
 * SimpleTokenStorage. The two string properties then render the stored tokens through
 * TokenRegexEntryIdentifier, either in full or without the final token.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using ActiproSoftware.Text;
using GarbeNix.SqlEditor.Categorization;

namespace GarbeNix.SqlEditor.Tokenization {

public class PreParsedCursorLevelTokenStore: IEnumerable<TokenStorage> {
    private readonly List<TokenStorage> _tokenList = new List<TokenStorage>();
    private readonly TokenWordType _parentType;

    public TokenWordType ParentType {
        get {
            return _parentType;
        }
    }

    public int Count {
        get {
            return _tokenList.Count;
        }
    }

    public TokenStorage this[int index] {
        get {
            return _tokenList[index];
        }
    }

    public PreParsedCursorLevelTokenStore(IList<RecursiveTokenStore> recursiveTokenStoreList, TokenWordType parentType) {
        if (recursiveTokenStoreList == null) {
            throw new ArgumentNullException("recursiveTokenStoreList");
        }
        _parentType = parentType;
        for (int i = 0; i < recursiveTokenStoreList.Count; i++) {
            var item = recursiveTokenStoreList[i];
            var wordType = item.WordType;
            // A subquery counts as one identifier-like token, and any alias after it is consumed
            // so that it does not appear as a token of its own. Example: for SubQuery, AS,
            // Identifier at i = 0, i advances to 2 and the loop increment moves on to 3, leaving
            // one placeholder.
            if (wordType == TokenWordType.SubQuery || wordType == TokenWordType.CteSubQuery) {
                var nextText = i < recursiveTokenStoreList.Count - 1 ? recursiveTokenStoreList[i + 1].Text : String.Empty;
                var nextWordType = i < recursiveTokenStoreList.Count - 1 ? recursiveTokenStoreList[i + 1].WordType : default(TokenWordType);
                // The check i < Count - 2 ensures that index i + 2 exists; otherwise the default
                // word type keeps the AS form from matching.
                var nextnextWordType = i < recursiveTokenStoreList.Count - 2 ? recursiveTokenStoreList[i + 2].WordType : default(TokenWordType);
                if (String.Equals(nextText, "AS", StringComparison.OrdinalIgnoreCase) && nextnextWordType == TokenWordType.Identifier) { // e.g. token (...) AS <uniqueName>
                    i += 2;
                } else if (nextWordType == TokenWordType.Identifier) { // e.g. token (...) <uniqueName>
                    i++;
                }
                // The placeholder keeps the subquery's own range, so it is rendered by
                // RegexMatchingString whenever that range is non-empty.
                _tokenList.Add(new SimpleTokenStorage(String.Empty, item.Range, TokenWordType.Identifier));
                continue;
            }
            if (wordType == TokenWordType.ReadWithClause || wordType == TokenWordType.WriteWithClause || wordType == TokenWordType.OptionClause) {
                // The clause removes the token added just before it as well as itself; on an empty
                // list only the clause is dropped.
                if (_tokenList.Count > 0) {
                    _tokenList.RemoveAt(_tokenList.Count - 1);
                }
                continue;
            }
            if (wordType == TokenWordType.ScalarSubQuery ||
                wordType == TokenWordType.DefaultClause ||
                wordType == TokenWordType.OverClause ||
                wordType == TokenWordType.CorrelatedSubQuery ||
                wordType == TokenWordType.DbccParameterList
            ) {
                _tokenList.Add(new SimpleTokenStorage(String.Empty, item.Range, TokenWordType.Identifier));
                continue;
            }
            // Zero-length items are left out entirely rather than stored.
            if (item.Range.Length > 0) {
                _tokenList.Add(new SimpleTokenStorage(item.Text, item.Range, item.WordType));
            }
        }
    }

    public string RegexMatchingString {
        get {
            var sb = new StringBuilder(64);
            foreach (var item in _tokenList) {
                if (item.Range.Length > 0) {
                    sb.Append(TokenRegexEntryIdentifier.GetRegexToken(item));
                }
            }
            return sb.ToString();
        }
    }

    /// <summary>
    /// Renders like RegexMatchingString but stops before the last stored token, whatever that
    /// token's range is; with zero or one tokens the result is empty.
    /// </summary>
    public string PreLastTokenRegexMatchingString {
        get {
            var sb = new StringBuilder(64);
            for (int i = 0, last = _tokenList.Count - 1; i < last; i++) {
                var item = _tokenList[i];
                if (item.Range.Length > 0) {
                    sb.Append(TokenRegexEntryIdentifier.GetRegexToken(item));
                }
            }
            return sb.ToString();
        }
    }

    #region IEnumerable<TokenStorage> Members

    public IEnumerator<TokenStorage> GetEnumerator() {
        return _tokenList.GetEnumerator();
    }

    IEnumerator IEnumerable.GetEnumerator() {
        return _tokenList.GetEnumerator();
    }

    #endregion
}

}
