/*
 * Answers whether a word is one of a fixed set of SQL keywords, and whether a name can be written
 * bare, without quoting, as an identifier. One shared instance is built lazily on first access to
 * Instance. Its private constructor fills a case-insensitive set once, and every later call reads
 * that set. IsValidNaturalIdentifier checks the name's shape character by character and then
 * consults the same set through IsReservedWord. A name with the right characters that matches a
 * keyword in any letter case is therefore still rejected.
 */
using System;
using System.Collections.Generic;

namespace GarbeNix.SqlEditor.Categorization {
  /// <summary>
  /// Determines if an identifier is a reserved keyword.
  /// </summary>
  public sealed class ReservedWordIdentifier {
    /// <summary>
    /// Lazy&lt;T&gt; in its default thread-safety mode runs the factory at most once, even when
    /// several threads read Instance together, so the set is filled exactly once.
    /// </summary>
    private static readonly Lazy<ReservedWordIdentifier> lazy =
        new Lazy<ReservedWordIdentifier>(() => new ReservedWordIdentifier());
    public static ReservedWordIdentifier Instance {
      get { return lazy.Value; }
    }
    /// <summary>
    /// OrdinalIgnoreCase compares by character code without culture rules and ignores case, so
    /// "select", "Select" and "SELECT" all match the stored "SELECT".
    /// </summary>
    private readonly ISet<String> _reservedWords = new HashSet<String>(StringComparer.OrdinalIgnoreCase);
    /// <summary>
    /// Private, so Instance is the only way to obtain an object, and the set is complete before the
    /// constructor returns.
    /// </summary>
    ReservedWordIdentifier() {
      _initialiseDefaults();
    }

    /// <summary>
    /// Only a whole-word match counts: "SELECTED" is not reserved even though it starts with
    /// SELECT.
    /// </summary>
    public bool IsReservedWord(String value) {
      return _reservedWords.Contains(value);
    }
    /// <summary>
    /// A name is natural when it starts with a letter or underscore, continues with letters,
    /// digits, '#', '_' or '$', and is not a keyword. For example, "_tmp#1" returns true, "1abc"
    /// fails at the first character, "my-col" fails at '-', and "order" passes the character checks
    /// but is rejected as reserved.
    /// </summary>
    public bool IsValidNaturalIdentifier(String value) {
      // Null or empty input has no first character to test, so it is rejected before value[0] is
      // read.
      if (string.IsNullOrEmpty(value)) return false;
      var first = value[0];
      // char.IsLetter accepts any Unicode letter, not only A to Z, so a name such as "café" passes
      // this test.
      if (!char.IsLetter(first) && first != '_') return false;
      for (int i = 1; i < value.Length; i++) {
        // first is reused to hold the current character. Later positions allow more characters
        // than the first one, where a digit, '#' or '$' is refused.
        first = value[i];
        if (!char.IsLetterOrDigit(first) && first != '#' && first != '_' && first != '$') return false;
      }
      // The keyword lookup comes last, so it runs only for names whose characters are already
      // valid.
      if (IsReservedWord(value)) return false;
      return true;
    }
    /// <summary>
    /// Returns the set itself as an enumerable. HashSet gives no ordering guarantee, so callers
    /// cannot rely on the order in which words come back.
    /// </summary>
    public IEnumerable<String> ReservedWords {
      get { return _reservedWords; }
    }
    /// <summary>
    /// Runs once, from the constructor. The words are listed in rows of three rather than
    /// alphabetically, but order has no effect on lookups, and HashSet.Add ignores a repeat. A word
    /// added here becomes reserved for both IsReservedWord and IsValidNaturalIdentifier.
    /// </summary>
    void _initialiseDefaults() {
      _reservedWords.Add("ADD");
      _reservedWords.Add("EXISTS");
      _reservedWords.Add("PRECISION");
      _reservedWords.Add("ALL");
      _reservedWords.Add("EXIT");
      _reservedWords.Add("PRIMARY");
      _reservedWords.Add("ALTER");
      _reservedWords.Add("EXTERNAL");
      _reservedWords.Add("PRINT");
      _reservedWords.Add("AND");
      _reservedWords.Add("FETCH");
      _reservedWords.Add("PROC");
      _reservedWords.Add("ANY");
      _reservedWords.Add("FILE");
      _reservedWords.Add("PROCEDURE");
      _reservedWords.Add("AS");
      _reservedWords.Add("FILLFACTOR");
      _reservedWords.Add("PUBLIC");
      _reservedWords.Add("ASC");
      _reservedWords.Add("FOR");
      _reservedWords.Add("RAISERROR");
      _reservedWords.Add("AUTHORIZATION");
      _reservedWords.Add("FOREIGN");
      _reservedWords.Add("READ");
      _reservedWords.Add("BACKUP");
      _reservedWords.Add("FREETEXT");
      _reservedWords.Add("READTEXT");
      _reservedWords.Add("BEGIN");
      _reservedWords.Add("FREETEXTTABLE");
      _reservedWords.Add("RECONFIGURE");
      _reservedWords.Add("BETWEEN");
      _reservedWords.Add("FROM");
      _reservedWords.Add("REFERENCES");
      _reservedWords.Add("BREAK");
      _reservedWords.Add("FULL");
      _reservedWords.Add("REPLICATION");
      _reservedWords.Add("BROWSE");
      _reservedWords.Add("FUNCTION");
      _reservedWords.Add("RESTORE");
      _reservedWords.Add("BULK");
      _reservedWords.Add("GOTO");
      _reservedWords.Add("RESTRICT");
      _reservedWords.Add("BY");
      _reservedWords.Add("GRANT");
      _reservedWords.Add("RETURN");
      _reservedWords.Add("CASCADE");
      _reservedWords.Add("GROUP");
      _reservedWords.Add("REVERT");
      _reservedWords.Add("CASE");
      _reservedWords.Add("HAVING");
      _reservedWords.Add("REVOKE");
      _reservedWords.Add("CHECK");
      _reservedWords.Add("HOLDLOCK");
      _reservedWords.Add("RIGHT");
      _reservedWords.Add("CHECKPOINT");
      _reservedWords.Add("IDENTITY");
      _reservedWords.Add("ROLLBACK");
      _reservedWords.Add("CLOSE");
      _reservedWords.Add("IDENTITY_INSERT");
      _reservedWords.Add("ROWCOUNT");
      _reservedWords.Add("CLUSTERED");
      _reservedWords.Add("IDENTITYCOL");
      _reservedWords.Add("ROWGUIDCOL");
      _reservedWords.Add("COALESCE");
      _reservedWords.Add("IF");
      _reservedWords.Add("RULE");
      _reservedWords.Add("COLLATE");
      _reservedWords.Add("IN");
      _reservedWords.Add("SAVE");
      _reservedWords.Add("COLUMN");
      _reservedWords.Add("INDEX");
      _reservedWords.Add("SCHEMA");
      _reservedWords.Add("COMMIT");
      _reservedWords.Add("INNER");
      _reservedWords.Add("SECURITYAUDIT");
      _reservedWords.Add("COMPUTE");
      _reservedWords.Add("INSERT");
      _reservedWords.Add("SELECT");
      _reservedWords.Add("CONSTRAINT");
      _reservedWords.Add("INTERSECT");
      _reservedWords.Add("SESSION_USER");
      _reservedWords.Add("CONTAINS");
      _reservedWords.Add("INTO");
      _reservedWords.Add("SET");
      _reservedWords.Add("CONTAINSTABLE");
      _reservedWords.Add("IS");
      _reservedWords.Add("SETUSER");
      _reservedWords.Add("CONTINUE");
      _reservedWords.Add("JOIN");
      _reservedWords.Add("SHUTDOWN");
      _reservedWords.Add("CONVERT");
      _reservedWords.Add("KEY");
      _reservedWords.Add("SOME");
      _reservedWords.Add("CREATE");
      _reservedWords.Add("KILL");
      _reservedWords.Add("STATISTICS");
      _reservedWords.Add("CROSS");
      _reservedWords.Add("LEFT");
      _reservedWords.Add("SYSTEM_USER");
      _reservedWords.Add("CURRENT");
      _reservedWords.Add("LIKE");
      _reservedWords.Add("TABLE");
      _reservedWords.Add("CURRENT_DATE");
      _reservedWords.Add("LINENO");
      _reservedWords.Add("TABLESAMPLE");
      _reservedWords.Add("CURRENT_TIME");
      _reservedWords.Add("LOAD");
      _reservedWords.Add("TEXTSIZE");
      _reservedWords.Add("CURRENT_TIMESTAMP");
      _reservedWords.Add("MERGE");
      _reservedWords.Add("THEN");
      _reservedWords.Add("CURRENT_USER");
      _reservedWords.Add("NATIONAL");
      _reservedWords.Add("TO");
      _reservedWords.Add("CURSOR");
      _reservedWords.Add("NOCHECK");
      _reservedWords.Add("TOP");
      _reservedWords.Add("DATABASE");
      _reservedWords.Add("NONCLUSTERED");
      _reservedWords.Add("TRAN");
      _reservedWords.Add("DBCC");
      _reservedWords.Add("NOT");
      _reservedWords.Add("TRANSACTION");
      _reservedWords.Add("DEALLOCATE");
      _reservedWords.Add("NULL");
      _reservedWords.Add("TRIGGER");
      _reservedWords.Add("DECLARE");
      _reservedWords.Add("NULLIF");
      _reservedWords.Add("TRUNCATE");
      _reservedWords.Add("DEFAULT");
      _reservedWords.Add("OF");
      _reservedWords.Add("TSEQUAL");
      _reservedWords.Add("DELETE");
      _reservedWords.Add("OFF");
      _reservedWords.Add("UNION");
      _reservedWords.Add("DENY");
      _reservedWords.Add("OFFSETS");
      _reservedWords.Add("UNIQUE");
      _reservedWords.Add("DESC");
      _reservedWords.Add("ON");
      _reservedWords.Add("UNPIVOT");
      _reservedWords.Add("DISK");
      _reservedWords.Add("OPEN");
      _reservedWords.Add("UPDATE");
      _reservedWords.Add("DISTINCT");
      _reservedWords.Add("OPENDATASOURCE");
      _reservedWords.Add("UPDATETEXT");
      _reservedWords.Add("DISTRIBUTED");
      _reservedWords.Add("OPENQUERY");
      _reservedWords.Add("USE");
      _reservedWords.Add("DOUBLE");
      _reservedWords.Add("OPENROWSET");
      _reservedWords.Add("USER");
      _reservedWords.Add("DROP");
      _reservedWords.Add("OPENXML");
      _reservedWords.Add("VALUES");
      _reservedWords.Add("DUMP");
      _reservedWords.Add("OPTION");
      _reservedWords.Add("VARYING");
      _reservedWords.Add("ELSE");
      _reservedWords.Add("OR");
      _reservedWords.Add("VIEW");
      _reservedWords.Add("END");
      _reservedWords.Add("ORDER");
      _reservedWords.Add("WAITFOR");
      _reservedWords.Add("ERRLVL");
      _reservedWords.Add("OUTER");
      _reservedWords.Add("WHEN");
      _reservedWords.Add("ESCAPE");
      _reservedWords.Add("OVER");
      _reservedWords.Add("WHERE");
      _reservedWords.Add("EXCEPT");
      _reservedWords.Add("PERCENT");
      _reservedWords.Add("WHILE");
      _reservedWords.Add("EXEC");
      _reservedWords.Add("PIVOT");
      _reservedWords.Add("WITH");
      _reservedWords.Add("EXECUTE");
      _reservedWords.Add("PLAN");
      _reservedWords.Add("WRITETEXT");
    }
  }
}
