using System;
using System.Collections.Generic;
using GarbeNix.Common.Sql.Parsing;
using ActiproSoftware.Text.Lexing;

namespace GarbeNix.SqlEditor.Categorization {
  /// <summary>
  /// A wrapper for some fundamental token categorization tasks using the new parser/scanner.
  /// </summary>
  internal static class TokenCategorizer {
    /// <summary>
    /// Each array is indexed by the numeric token id, so each must be longer than the largest id it
    /// is looked up with.
    /// </summary>
    private static readonly bool[] ReservedWords;
    private static readonly bool[] AutoScopeDisallowed;
    private static readonly bool[] AutoUppercaseWords;

    private static void Set(IList<bool> array, params SqlTokenId[] tokenIds) {
      // The cast through byte truncates the id to 0–255; any index of 31 or more throws
      // IndexOutOfRangeException.
      foreach (var t in tokenIds) array[(byte)t] = true;
    }

    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline", Justification = "Much clearer")]
    static TokenCategorizer() {
      // All three tables hold 31 entries, so they cover token ids 0 to 30 only.
      ReservedWords = new bool[31];
      AutoScopeDisallowed = new bool[31];
      AutoUppercaseWords = new bool[31];

      // The ids are those the editor lexer gives (GarbeNix.Common.Sql.Parsing.SqlTokenId): a
      // keyword is a ReservedWord token unless it has a kind of its own (BEGIN, CASE, END...).
      Set(ReservedWords,
        SqlTokenId.ReservedWord);

      // Flags, unlike the other two tables, are inverted by IsAutoScopingAllowed, so every token
      // not named here allows auto-scoping: no brackets or quotes are closed inside a string
      // literal or a comment.
      Set(AutoScopeDisallowed,
        SqlTokenId.String,
        SqlTokenId.Comment,
        SqlTokenId.LineComment,
        SqlTokenId.MultilineComment);

      Set(AutoUppercaseWords,
        SqlTokenId.ReservedWord,
        SqlTokenId.Begin,
        SqlTokenId.Case,
        SqlTokenId.End,
        SqlTokenId.Go,
        SqlTokenId.Left,
        SqlTokenId.Right,
        SqlTokenId.Rollback,
        SqlTokenId.Transaction,
        SqlTokenId.Cursor);
    }

    public static bool IsReservedWord(this IToken token) {
      if (token == null) throw new ArgumentNullException("token");
      // token.Id indexes the array directly, so an id of 31 or more throws
      // IndexOutOfRangeException instead of returning false.
      return ReservedWords[token.Id];
    }

    public static bool IsAutoUppercaseWord(this IToken token) {
      if (token == null) throw new ArgumentNullException("token");
      return AutoUppercaseWords[token.Id];
    }
    public static bool IsAutoScopingAllowed(this IToken token) {
      if (token == null) throw new ArgumentNullException("token");
      return !AutoScopeDisallowed[token.Id];
    }
  }
}
