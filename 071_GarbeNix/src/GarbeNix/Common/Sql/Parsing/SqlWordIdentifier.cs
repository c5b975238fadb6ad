/*
 * Classifies single SQL words for a tokenizer using two case-insensitive lookup tables that the
 * static constructor fills once, before any member can run. GetTokenId maps a word to a token
 * category such as Keyword, Operator or SystemFunction from the larger table. It returns
 * Identifier for anything shorter than two characters, bracketed, double-quoted or not listed.
 * IsPureKeyword and IsValidNaturalIdentifier consult only the smaller reserved-word table; the
 * latter uses it to decide whether a name could be written without delimiters. The tables are
 * written only during construction, so every later call just reads shared state and needs no
 * particular call order.
 */
namespace GarbeNix.Common.Sql.Parsing
{
    #region Directives

    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;

    #endregion

    /// <summary>
    /// Callers pass each word on its own, already cut out of the SQL text. No method here splits
    /// text or trims whitespace, so " SELECT" with a leading space matches no key and is treated
    /// like any unknown word.
    /// </summary>
    public static class SqlWordIdentifier
    {
        #region Private Constants and Fields

        /// <summary>
        /// Maps every recognized word to the category GetTokenId returns. Besides plain Keyword it
        /// uses finer values: Operator, SystemFunction, SystemObject, Begin, End, Case, Cursor,
        /// Left, Right, KeywordGroupStart and KeywordGroupEnd. A dictionary holds one value per
        /// key, so each word has exactly one category. Because the comparer ignores case, 'select',
        /// 'Select' and 'SELECT' all resolve to the same entry.
        /// </summary>
        private static readonly Dictionary<string, SqlTokenId> KeywordDictionary;
        /// <summary>
        /// Reserved-word set used only for membership tests. Every value stored here is
        /// SqlTokenId.Keyword, and no method reads the values. Its contents and categories are
        /// independent of KeywordDictionary: ALL, for example, is Keyword here but Operator there.
        /// A word may also be present in one table and absent from the other.
        /// </summary>
        private static readonly Dictionary<string, SqlTokenId> PureKeywordDictionary;

        #endregion

        #region Constructors and Destructors
        // On CA1810: http://www.gotdotnet.com/Team/FxCop/Docs/Rules/Performance/InitializeReferenceTypeStaticFieldsInline.aspx
        // SUPPRESSION JUSTIFICATION: Not preferrable in this instance.
        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline", Justification = "Not preferrable in this instance.")]

        // On CA1505: http://www.gotdotnet.com/Team/FxCop/Docs/Rules/Maintainability/AvoidUnmaintainableCode.aspx
        // SUPPRESSION JUSTIFICATION: A list of keywords is about as maintainable as it comes.
        [SuppressMessage("Microsoft.Maintainability", "CA1505:AvoidUnmaintainableCode", Justification = "A list of keywords is about as maintainable as it comes.")]
        static SqlWordIdentifier()
        {
            // StringComparer.OrdinalIgnoreCase compares character codes while ignoring case, with
            // no culture-specific rules, so lookups give the same answer under any current
            // culture. The runtime runs this static constructor once, before the first use of any
            // member, and makes concurrent first callers wait for it. If it throws, for instance
            // on a duplicate Add, the type fails with TypeInitializationException for the rest of
            // the application domain.
            KeywordDictionary = new Dictionary<string, SqlTokenId>(StringComparer.OrdinalIgnoreCase);

            // The reserved list is filled first, but nothing depends on that order. The two tables
            // are independent, and both are complete before any public method can execute, because
            // the static constructor finishes before other members are reached.
            PureKeywordDictionary = new Dictionary<string, SqlTokenId>(StringComparer.OrdinalIgnoreCase);
            // Dictionary.Add throws ArgumentException when the key is already present. With this
            // comparer, a key differing only in case counts as present, so adding 'add' after
            // 'ADD' would fail the whole type initialization. Any new word has to be checked
            // against the entire list for its table, not just its alphabetical neighbours.
            PureKeywordDictionary.Add("ADD", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("ALL", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("ALTER", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("AND", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("ANY", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("APPLY", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("AS", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("ASC", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("AUTHORIZATION", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("BACKUP", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("BEGIN", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("BETWEEN", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("BREAK", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("BROWSE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("BULK", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("BY", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CASCADE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CASE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CHECK", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CHECKPOINT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CLOSE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CLUSTERED", SqlTokenId.Keyword);
            // COALESCE is recorded here as a reserved word, while KeywordDictionary lists it as
            // SystemFunction. The tables answer different questions, so IsPureKeyword("coalesce")
            // is true and GetTokenId("coalesce") returns SystemFunction.
            PureKeywordDictionary.Add("COALESCE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("COLLATE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("COLUMN", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("COMMIT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("COMPUTE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CONSTRAINT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CONTAINS", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CONTAINSTABLE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CONTINUE", SqlTokenId.Keyword);
            // CONVERT follows the same split: reserved here, SystemFunction in KeywordDictionary.
            // Because IsValidNaturalIdentifier rejects every word in this table, a column named
            // Convert has to be delimited, as [Convert], to come back from GetTokenId as
            // Identifier.
            PureKeywordDictionary.Add("CONVERT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CREATE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CROSS", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CURRENT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CURRENT_DATE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CURRENT_TIME", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CURRENT_TIMESTAMP", SqlTokenId.Keyword);
            // CURRENT_USER is reserved here but classified SystemFunction by GetTokenId. USER, by
            // contrast, is plain Keyword in both tables.
            PureKeywordDictionary.Add("CURRENT_USER", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("CURSOR", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("DATABASE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("DBCC", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("DEALLOCATE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("DECLARE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("DEFAULT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("DELETE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("DENY", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("DESC", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("DISK", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("DISTINCT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("DISTRIBUTED", SqlTokenId.Keyword);
            // DOUBLE has no entry in KeywordDictionary. A tokenizer using GetTokenId therefore
            // sees it as Identifier, even though IsPureKeyword reports it as reserved and
            // IsValidNaturalIdentifier refuses it as a bare name.
            PureKeywordDictionary.Add("DOUBLE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("DROP", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("DUMP", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("ELSE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("END", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("ERRLVL", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("ESCAPE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("EXCEPT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("EXEC", SqlTokenId.Keyword);
            // EXEC and EXECUTE, like PROC and PROCEDURE and TRAN and TRANSACTION, are separate
            // entries for the short and long spelling. Each spelling is refused by
            // IsValidNaturalIdentifier only because it has its own key here.
            PureKeywordDictionary.Add("EXECUTE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("EXISTS", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("EXIT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("EXTERNAL", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("FETCH", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("FILE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("FILLFACTOR", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("FOR", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("FOREIGN", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("FREETEXT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("FREETEXTTABLE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("FROM", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("FULL", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("FUNCTION", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("GOTO", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("GRANT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("GROUP", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("HAVING", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("HOLDLOCK", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("IDENTITY", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("IDENTITYCOL", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("IDENTITY_INSERT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("IF", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("IN", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("INDEX", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("INNER", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("INSERT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("INTERSECT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("INTO", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("IS", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("JOIN", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("KEY", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("KILL", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("LEFT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("LIKE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("LINENO", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("LOAD", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("MERGE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("NATIONAL", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("NOCHECK", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("NONCLUSTERED", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("NOT", SqlTokenId.Keyword);
            // NULL counts as reserved, so IsValidNaturalIdentifier("Null") is false. In
            // KeywordDictionary the same word is categorized as Operator, which is what GetTokenId
            // returns for it.
            PureKeywordDictionary.Add("NULL", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("NULLIF", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("OF", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("OFF", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("OFFSETS", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("ON", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("OPEN", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("OPENDATASOURCE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("OPENQUERY", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("OPENROWSET", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("OPENXML", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("OPTION", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("OR", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("ORDER", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("OUTER", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("OUTPUT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("OVER", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("PERCENT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("PIVOT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("PLAN", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("PRECISION", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("PRIMARY", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("PRINT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("PROC", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("PROCEDURE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("PUBLIC", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("RAISERROR", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("READ", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("READTEXT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("RECONFIGURE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("REFERENCES", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("REPLICATION", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("RESTORE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("RESTRICT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("RETURN", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("REVERT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("REVOKE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("RIGHT", SqlTokenId.Keyword);
            // ROLLBACK is a plain member here. Its KeywordGroupStart category in KeywordDictionary
            // has no bearing on IsPureKeyword, which only asks whether the key exists.
            PureKeywordDictionary.Add("ROLLBACK", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("ROWCOUNT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("ROWGUIDCOL", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("RULE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("SAVE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("SCHEMA", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("SECURITYAUDIT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("SELECT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("SESSION_USER", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("SET", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("SETUSER", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("SHUTDOWN", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("SOME", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("STATISTICS", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("SYSTEM_USER", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("TABLE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("TABLESAMPLE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("TEXTSIZE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("THEN", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("TO", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("TOP", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("TRAN", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("TRANSACTION", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("TRIGGER", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("TRUNCATE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("TSEQUAL", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("UNION", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("UNIQUE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("UNPIVOT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("UPDATE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("UPDATETEXT", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("USE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("USER", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("USING", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("VALUES", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("VARYING", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("VIEW", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("WAITFOR", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("WHEN", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("WHERE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("WHILE", SqlTokenId.Keyword);
            PureKeywordDictionary.Add("WITH", SqlTokenId.Keyword);
            // Last reserved entry. The list is alphabetical, which keeps duplicates easy to spot
            // but has no effect on lookups, since a hash-based Dictionary does not depend on
            // insertion order.
            PureKeywordDictionary.Add("WRITETEXT", SqlTokenId.Keyword);

            // From here on, each word gets the category GetTokenId will return for it. ABS as
            // SystemFunction and ABSOLUTE as Keyword show that similar spellings are independent
            // entries, because lookup matches the whole string and never a prefix.
            KeywordDictionary.Add("ABS", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ABSOLUTE", SqlTokenId.Keyword);
            KeywordDictionary.Add("ACOS", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ACTION", SqlTokenId.Keyword);
            KeywordDictionary.Add("ACTIVATION", SqlTokenId.Keyword);
            // Words such as ADD appear in both tables as separate copies. Changing one word's
            // category here leaves IsPureKeyword and IsValidNaturalIdentifier unaffected. Removing
            // a word only here makes GetTokenId return Identifier for it while it stays reserved.
            KeywordDictionary.Add("ADD", SqlTokenId.Keyword);
            KeywordDictionary.Add("ADDRESS", SqlTokenId.Keyword);
            KeywordDictionary.Add("AES_128", SqlTokenId.Keyword);
            KeywordDictionary.Add("AES_192", SqlTokenId.Keyword);
            KeywordDictionary.Add("AES_256", SqlTokenId.Keyword);
            KeywordDictionary.Add("AFTER", SqlTokenId.Keyword);
            KeywordDictionary.Add("AGGREGATE", SqlTokenId.Keyword);
            KeywordDictionary.Add("ALGORITHM", SqlTokenId.Keyword);
            // ALL is Operator here, although the reserved table stores Keyword for it; that stored
            // value is never read, so only this category reaches tokenizer callers. ANY, SOME, IN,
            // LIKE, BETWEEN and EXISTS get Operator in the same way, as do JOIN, INNER, OUTER,
            // CROSS and APPLY.
            KeywordDictionary.Add("ALL", SqlTokenId.Operator);
            KeywordDictionary.Add("ALL_CONSTRAINTS", SqlTokenId.Keyword);
            KeywordDictionary.Add("ALL_ERRORMSGS", SqlTokenId.Keyword);
            KeywordDictionary.Add("ALL_INDEXES", SqlTokenId.Keyword);
            KeywordDictionary.Add("ALL_LEVELS", SqlTokenId.Keyword);
            KeywordDictionary.Add("ALLOW_ROW_LOCKS", SqlTokenId.Keyword);
            KeywordDictionary.Add("ALTER", SqlTokenId.Keyword);
            // The logical connectives AND, OR and NOT all share the Operator category. A caller
            // therefore cannot tell them apart by category alone and must compare the word text if
            // the difference matters.
            KeywordDictionary.Add("AND", SqlTokenId.Operator);
            KeywordDictionary.Add("ANONYMOUS", SqlTokenId.Keyword);
            KeywordDictionary.Add("ANSI_DEFAULTS", SqlTokenId.Keyword);
            KeywordDictionary.Add("ANSI_NULLS", SqlTokenId.Keyword);
            KeywordDictionary.Add("ANSI_PADDING", SqlTokenId.Keyword);
            KeywordDictionary.Add("ANSI_WARNINGS", SqlTokenId.Keyword);
            KeywordDictionary.Add("ANY", SqlTokenId.Operator);
            KeywordDictionary.Add("APP_NAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("APPEND", SqlTokenId.Keyword);
            KeywordDictionary.Add("APPLICATION", SqlTokenId.Keyword);
            KeywordDictionary.Add("APPLY", SqlTokenId.Operator);
            KeywordDictionary.Add("ARITHABORT", SqlTokenId.Keyword);
            KeywordDictionary.Add("ARITHIGNORE", SqlTokenId.Keyword);
            KeywordDictionary.Add("AS", SqlTokenId.Keyword);
            KeywordDictionary.Add("ASC", SqlTokenId.Keyword);
            KeywordDictionary.Add("ASCII", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ASIN", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ASSEMBLY", SqlTokenId.Keyword);
            KeywordDictionary.Add("ASYMMETRIC", SqlTokenId.Keyword);
            KeywordDictionary.Add("ATAN", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ATN2", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("AUTHORIZATION", SqlTokenId.Keyword);
            KeywordDictionary.Add("AUTO", SqlTokenId.Keyword);
            KeywordDictionary.Add("AVG", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("BACKUP", SqlTokenId.Keyword);
            // BEGIN and END get their own categories, Begin and End, rather than Keyword, so a
            // caller can match them without comparing text. CASE and CURSOR are singled out the
            // same way.
            KeywordDictionary.Add("BEGIN", SqlTokenId.Begin);
            KeywordDictionary.Add("BETWEEN", SqlTokenId.Operator);
            KeywordDictionary.Add("BINDING", SqlTokenId.Keyword);
            KeywordDictionary.Add("BIT_LENGTH", SqlTokenId.Keyword);
            KeywordDictionary.Add("BOUNDING_BOX", SqlTokenId.Keyword);
            KeywordDictionary.Add("BREAK", SqlTokenId.Keyword);
            KeywordDictionary.Add("BROKER", SqlTokenId.Keyword);
            KeywordDictionary.Add("BROKER_INSTANCE", SqlTokenId.Keyword);
            KeywordDictionary.Add("BROWSE", SqlTokenId.Keyword);
            KeywordDictionary.Add("BULK", SqlTokenId.Keyword);
            KeywordDictionary.Add("BY", SqlTokenId.Keyword);
            KeywordDictionary.Add("CALLED", SqlTokenId.Keyword);
            KeywordDictionary.Add("CALLER", SqlTokenId.Keyword);
            KeywordDictionary.Add("CASCADE", SqlTokenId.Keyword);
            // CASE has the Case category while WHEN, THEN and ELSE remain plain Keyword. Only the
            // opening word of a CASE expression can therefore be recognized by category alone.
            KeywordDictionary.Add("CASE", SqlTokenId.Case);
            // CAST is classified as Keyword, whereas CONVERT is SystemFunction. A caller that
            // handles SystemFunction tokens differently from keywords will treat these two
            // conversion words differently.
            KeywordDictionary.Add("CAST", SqlTokenId.Keyword);
            KeywordDictionary.Add("CATALOG", SqlTokenId.Keyword);
            KeywordDictionary.Add("CATCH", SqlTokenId.Keyword);
            KeywordDictionary.Add("CEILING", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("CERTIFICATE", SqlTokenId.Keyword);
            KeywordDictionary.Add("CHANGE", SqlTokenId.Keyword);
            KeywordDictionary.Add("CHANGE_TRACKING", SqlTokenId.Keyword);
            KeywordDictionary.Add("CHARINDEX", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("CHECK", SqlTokenId.Keyword);
            KeywordDictionary.Add("CHECKALLOC", SqlTokenId.Keyword);
            KeywordDictionary.Add("CHECKCATALOG", SqlTokenId.Keyword);
            KeywordDictionary.Add("CHECKDB", SqlTokenId.Keyword);
            KeywordDictionary.Add("CHECKFILEGROUP", SqlTokenId.Keyword);
            KeywordDictionary.Add("CHECKIDENT", SqlTokenId.Keyword);
            KeywordDictionary.Add("CHECKPOINT", SqlTokenId.Keyword);
            KeywordDictionary.Add("CHECKSUM", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("CHECKSUM_AGG", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("CHECKTABLE", SqlTokenId.Keyword);
            KeywordDictionary.Add("CLEANTABLE", SqlTokenId.Keyword);
            KeywordDictionary.Add("CLOSE", SqlTokenId.Keyword);
            KeywordDictionary.Add("CLUSTERED", SqlTokenId.Keyword);
            KeywordDictionary.Add("COALESCE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("COL_LENGTH", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("COL_NAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("COLLATE", SqlTokenId.Keyword);
            KeywordDictionary.Add("COLLECTION", SqlTokenId.Keyword);
            KeywordDictionary.Add("COLUMN", SqlTokenId.Keyword);
            KeywordDictionary.Add("COLUMNPROPERTY", SqlTokenId.SystemFunction);
            // COMMIT stays plain Keyword, unlike ROLLBACK. So 'COMMIT TRAN' produces Keyword
            // followed by KeywordGroupEnd, while 'ROLLBACK TRAN' produces KeywordGroupStart
            // followed by KeywordGroupEnd.
            KeywordDictionary.Add("COMMIT", SqlTokenId.Keyword);
            KeywordDictionary.Add("COMMITTED", SqlTokenId.Keyword);
            KeywordDictionary.Add("COMPUTE", SqlTokenId.Keyword);
            // CONCAT is stored as Keyword, not SystemFunction, so GetTokenId("concat") returns
            // Keyword even though neighbouring built-ins such as COALESCE and CONVERT come back as
            // SystemFunction.
            KeywordDictionary.Add("CONCAT", SqlTokenId.Keyword);
            KeywordDictionary.Add("CONNECT", SqlTokenId.Keyword);
            KeywordDictionary.Add("CONSTRAINT", SqlTokenId.Keyword);
            KeywordDictionary.Add("CONTAINS", SqlTokenId.Keyword);
            KeywordDictionary.Add("CONTAINSTABLE", SqlTokenId.Keyword);
            KeywordDictionary.Add("CONTINUE", SqlTokenId.Keyword);
            KeywordDictionary.Add("CONTRACT", SqlTokenId.Keyword);
            KeywordDictionary.Add("CONTRACT_NAME", SqlTokenId.Keyword);
            KeywordDictionary.Add("CONTROL", SqlTokenId.Keyword);
            KeywordDictionary.Add("CONVERSATION", SqlTokenId.Keyword);
            KeywordDictionary.Add("CONVERT", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("COS", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("COT", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("COUNT", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("COUNT_BIG", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("COUNT_ROWS", SqlTokenId.Keyword);
            KeywordDictionary.Add("CREATE", SqlTokenId.Keyword);
            KeywordDictionary.Add("CREDENTIAL", SqlTokenId.Keyword);
            KeywordDictionary.Add("CROSS", SqlTokenId.Operator);
            KeywordDictionary.Add("CRYPTOGRAPHIC", SqlTokenId.Keyword);
            KeywordDictionary.Add("CURRENT", SqlTokenId.Keyword);
            KeywordDictionary.Add("CURRENT_DATE", SqlTokenId.Keyword);
            KeywordDictionary.Add("CURRENT_TIME", SqlTokenId.Keyword);
            KeywordDictionary.Add("CURRENT_USER", SqlTokenId.SystemFunction);
            // CURSOR gets the Cursor category, while CURSOR_STATUS in the entry that follows is a
            // SystemFunction. Matching is whole-word, so the longer name never picks up the
            // shorter one's category.
            KeywordDictionary.Add("CURSOR", SqlTokenId.Cursor);
            KeywordDictionary.Add("CURSOR_STATUS", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("DATA_PURITY", SqlTokenId.Keyword);
            KeywordDictionary.Add("DATABASE", SqlTokenId.Keyword);
            KeywordDictionary.Add("DATALENGTH", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("DATEADD", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("DATEDIFF", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("DATEFIRST", SqlTokenId.Keyword);
            KeywordDictionary.Add("DATEFORMAT", SqlTokenId.Keyword);
            KeywordDictionary.Add("DATENAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("DATEPART", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("DAY", SqlTokenId.SystemFunction);
            // DB_ID is SystemObject while its companion DB_NAME is SystemFunction. OBJECT_ID,
            // OBJECT_NAME, SCHEMA_ID and SCHEMA_NAME also use SystemObject, whereas
            // OBJECT_SCHEMA_NAME further down is SystemFunction.
            KeywordDictionary.Add("DB_ID", SqlTokenId.SystemObject);
            KeywordDictionary.Add("DB_NAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("DBCC", SqlTokenId.Keyword);
            KeywordDictionary.Add("DBREINDEX", SqlTokenId.Keyword);
            KeywordDictionary.Add("DEALLOCATE", SqlTokenId.Keyword);
            KeywordDictionary.Add("DECLARE", SqlTokenId.Keyword);
            KeywordDictionary.Add("DEFAULT", SqlTokenId.Keyword);
            KeywordDictionary.Add("DEFAULT_SCHEMA", SqlTokenId.Keyword);
            KeywordDictionary.Add("DEFINITION", SqlTokenId.Keyword);
            KeywordDictionary.Add("DEGREES", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("DELAY", SqlTokenId.Keyword);
            KeywordDictionary.Add("DELETE", SqlTokenId.Keyword);
            KeywordDictionary.Add("DENSITY_VECTOR", SqlTokenId.Keyword);
            KeywordDictionary.Add("DENY", SqlTokenId.Keyword);
            KeywordDictionary.Add("DESC", SqlTokenId.Keyword);
            KeywordDictionary.Add("DIFFERENCE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("DISABLE", SqlTokenId.Keyword);
            KeywordDictionary.Add("DISK", SqlTokenId.Keyword);
            KeywordDictionary.Add("DISTINCT", SqlTokenId.Keyword);
            KeywordDictionary.Add("DISTRIBUTED", SqlTokenId.Keyword);
            KeywordDictionary.Add("DLLNAME", SqlTokenId.Keyword);
            KeywordDictionary.Add("DROP", SqlTokenId.Keyword);
            KeywordDictionary.Add("DROP_EXISTING", SqlTokenId.Keyword);
            KeywordDictionary.Add("DUMP", SqlTokenId.Keyword);
            KeywordDictionary.Add("ELSE", SqlTokenId.Keyword);
            KeywordDictionary.Add("EMPTY", SqlTokenId.Keyword);
            KeywordDictionary.Add("ENABLE", SqlTokenId.Keyword);
            // END carries the End category. Both BEGIN blocks and CASE expressions close with this
            // same word, so GetTokenId returns End for either, and any distinction between the two
            // has to come from the caller's own context.
            KeywordDictionary.Add("END", SqlTokenId.End);
            KeywordDictionary.Add("ENCRYPTION", SqlTokenId.Keyword);
            KeywordDictionary.Add("ENDPOINT", SqlTokenId.Keyword);
            KeywordDictionary.Add("ERRLVL", SqlTokenId.Keyword);
            KeywordDictionary.Add("ERROR_LINE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ERROR_MESSAGE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ERROR_PROCEDURE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ERROR_SEVERITY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ERROR_STATE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ESCAPE", SqlTokenId.Keyword);
            KeywordDictionary.Add("ESTIMATEONLY", SqlTokenId.Keyword);
            KeywordDictionary.Add("EVENT", SqlTokenId.Keyword);
            KeywordDictionary.Add("EXCEPT", SqlTokenId.Keyword);
            KeywordDictionary.Add("EXEC", SqlTokenId.Keyword);
            KeywordDictionary.Add("EXECUTE", SqlTokenId.Keyword);
            KeywordDictionary.Add("EXISTS", SqlTokenId.Operator);
            KeywordDictionary.Add("EXIT", SqlTokenId.Keyword);
            KeywordDictionary.Add("EXP", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("EXPAND", SqlTokenId.Keyword);
            KeywordDictionary.Add("EXTERNAL", SqlTokenId.Keyword);
            KeywordDictionary.Add("FAN_IN", SqlTokenId.Keyword);
            KeywordDictionary.Add("FAST", SqlTokenId.Keyword);
            KeywordDictionary.Add("FASTFIRSTROW", SqlTokenId.Keyword);
            KeywordDictionary.Add("FETCH", SqlTokenId.Keyword);
            KeywordDictionary.Add("FILE", SqlTokenId.Keyword);
            KeywordDictionary.Add("FILE_ID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("FILE_IDEX", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("FILE_NAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("FILEGROUP", SqlTokenId.Keyword);
            KeywordDictionary.Add("FILEGROUP_ID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("FILEGROUP_NAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("FILEPROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("FILESTREAM", SqlTokenId.Keyword);
            KeywordDictionary.Add("FILESTREAM_ON", SqlTokenId.Keyword);
            KeywordDictionary.Add("FILLFACTOR", SqlTokenId.Keyword);
            KeywordDictionary.Add("FIPS_FLAGGER", SqlTokenId.Keyword);
            KeywordDictionary.Add("FIRST", SqlTokenId.Keyword);
            KeywordDictionary.Add("FLOOR", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("FMTONLY", SqlTokenId.Keyword);
            KeywordDictionary.Add("FOR", SqlTokenId.Keyword);
            KeywordDictionary.Add("FORCE", SqlTokenId.Keyword);
            KeywordDictionary.Add("FORCED", SqlTokenId.Keyword);
            KeywordDictionary.Add("FORCEPLAN", SqlTokenId.Keyword);
            KeywordDictionary.Add("FOREIGN", SqlTokenId.Keyword);
            KeywordDictionary.Add("FORMATMESSAGE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("FREE", SqlTokenId.Keyword);
            KeywordDictionary.Add("FREEPROCCACHE", SqlTokenId.Keyword);
            KeywordDictionary.Add("FREESYSTEMCACHE", SqlTokenId.Keyword);
            KeywordDictionary.Add("FREETEXT", SqlTokenId.Keyword);
            KeywordDictionary.Add("FREETEXTTABLE", SqlTokenId.Keyword);
            KeywordDictionary.Add("FROM", SqlTokenId.Keyword);
            KeywordDictionary.Add("FULL", SqlTokenId.Keyword);
            KeywordDictionary.Add("FULLSCAN", SqlTokenId.Keyword);
            KeywordDictionary.Add("FULLTEXT", SqlTokenId.Keyword);
            KeywordDictionary.Add("FUNCTION", SqlTokenId.Keyword);
            KeywordDictionary.Add("GEOGRAPHY_GRID", SqlTokenId.Keyword);
            KeywordDictionary.Add("GEOMETRY_GRID", SqlTokenId.Keyword);
            KeywordDictionary.Add("GET", SqlTokenId.Keyword);
            KeywordDictionary.Add("GETANSINULL", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("GETDATE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("GLOBAL", SqlTokenId.Keyword);
            KeywordDictionary.Add("GOTO", SqlTokenId.Keyword);
            KeywordDictionary.Add("GRANT", SqlTokenId.Keyword);
            KeywordDictionary.Add("GROUP", SqlTokenId.Keyword);
            KeywordDictionary.Add("GROUPING", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("GROUPING_ID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("HASH", SqlTokenId.Keyword);
            KeywordDictionary.Add("HAVING", SqlTokenId.Keyword);
            KeywordDictionary.Add("HELP", SqlTokenId.Keyword);
            KeywordDictionary.Add("HISTOGRAM", SqlTokenId.Keyword);
            KeywordDictionary.Add("HOLDLOCK", SqlTokenId.Keyword);
            KeywordDictionary.Add("HOST_ID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("HOST_NAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("HOUR", SqlTokenId.Keyword);
            KeywordDictionary.Add("IDENT_CURRENT", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("IDENT_INCR", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("IDENT_SEED", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("IDENTITY", SqlTokenId.Keyword);
            KeywordDictionary.Add("IDENTITY_INSERT", SqlTokenId.Keyword);
            KeywordDictionary.Add("IDENTITYCOL", SqlTokenId.Keyword);
            KeywordDictionary.Add("IF", SqlTokenId.Keyword);
            KeywordDictionary.Add("IGNORE_DUP_KEY", SqlTokenId.Keyword);
            KeywordDictionary.Add("IGNORE_TRIGGERS", SqlTokenId.Keyword);
            KeywordDictionary.Add("IMMEDIATE", SqlTokenId.Keyword);
            KeywordDictionary.Add("IN", SqlTokenId.Operator);
            KeywordDictionary.Add("INCLUDE", SqlTokenId.Keyword);
            KeywordDictionary.Add("INCREMENTAL", SqlTokenId.Keyword);
            KeywordDictionary.Add("INDEX", SqlTokenId.Keyword);
            KeywordDictionary.Add("INDEX_COL", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("INDEXDEFRAG", SqlTokenId.Keyword);
            KeywordDictionary.Add("INDEXPROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("INITIATOR", SqlTokenId.Keyword);
            KeywordDictionary.Add("INNER", SqlTokenId.Operator);
            KeywordDictionary.Add("INPUT", SqlTokenId.Keyword);
            KeywordDictionary.Add("INPUTBUFFER", SqlTokenId.Keyword);
            KeywordDictionary.Add("INSENSITIVE", SqlTokenId.Keyword);
            KeywordDictionary.Add("INSERT", SqlTokenId.Keyword);
            KeywordDictionary.Add("INSTEAD", SqlTokenId.Keyword);
            KeywordDictionary.Add("INTERSECT", SqlTokenId.Keyword);
            KeywordDictionary.Add("INTO", SqlTokenId.Keyword);
            KeywordDictionary.Add("IO", SqlTokenId.Keyword);
            KeywordDictionary.Add("IS", SqlTokenId.Operator);
            KeywordDictionary.Add("IS_MEMBER", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ISDATE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ISNULL", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ISNUMERIC", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ISOLATION", SqlTokenId.Keyword);
            KeywordDictionary.Add("JOIN", SqlTokenId.Operator);
            KeywordDictionary.Add("KEEP", SqlTokenId.Keyword);
            KeywordDictionary.Add("KEEPDEFAULTS", SqlTokenId.Keyword);
            KeywordDictionary.Add("KEEPFIXED", SqlTokenId.Keyword);
            KeywordDictionary.Add("KEEPIDENTITY", SqlTokenId.Keyword);
            KeywordDictionary.Add("KEY", SqlTokenId.Keyword);
            KeywordDictionary.Add("KILL", SqlTokenId.Keyword);
            KeywordDictionary.Add("LANGUAGE", SqlTokenId.Keyword);
            KeywordDictionary.Add("LAST", SqlTokenId.Keyword);
            // LEFT and RIGHT get the dedicated Left and Right categories instead of Operator,
            // unlike the other join words. In SQL both words also name string functions, so
            // callers receive a category different from both Operator and SystemFunction and
            // resolve the meaning from surrounding tokens.
            KeywordDictionary.Add("LEFT", SqlTokenId.Left);
            KeywordDictionary.Add("LEN", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("LEVEL", SqlTokenId.Keyword);
            KeywordDictionary.Add("LIFETIME", SqlTokenId.Keyword);
            KeywordDictionary.Add("LIKE", SqlTokenId.Operator);
            KeywordDictionary.Add("LINENO", SqlTokenId.Keyword);
            KeywordDictionary.Add("LOAD", SqlTokenId.Keyword);
            KeywordDictionary.Add("LOB_COMPACTION", SqlTokenId.Keyword);
            KeywordDictionary.Add("LOCAL", SqlTokenId.Keyword);
            KeywordDictionary.Add("LOCK_TIMEOUT", SqlTokenId.Keyword);
            KeywordDictionary.Add("LOG", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("LOG10", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("LOGIN", SqlTokenId.Keyword);
            KeywordDictionary.Add("LOGON", SqlTokenId.Keyword);
            KeywordDictionary.Add("LOOP", SqlTokenId.Keyword);
            KeywordDictionary.Add("LOWER", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("LTRIM", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("MANUAL", SqlTokenId.Keyword);
            KeywordDictionary.Add("MASTER", SqlTokenId.Keyword);
            KeywordDictionary.Add("MAX", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("MAX_CPU_PERCENT", SqlTokenId.Keyword);
            KeywordDictionary.Add("MAXDOP", SqlTokenId.Keyword);
            KeywordDictionary.Add("MERGE", SqlTokenId.Keyword);
            KeywordDictionary.Add("MESSAGE", SqlTokenId.Keyword);
            KeywordDictionary.Add("MIN", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("MIN_CPU_PERCENT", SqlTokenId.Keyword);
            KeywordDictionary.Add("MINUTE", SqlTokenId.Keyword);
            KeywordDictionary.Add("MIRROR_ADDRESS", SqlTokenId.Keyword);
            KeywordDictionary.Add("MONTH", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("NAME", SqlTokenId.Keyword);
            KeywordDictionary.Add("NATIONAL", SqlTokenId.Keyword);
            KeywordDictionary.Add("NEWID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("NEXT", SqlTokenId.Keyword);
            KeywordDictionary.Add("NO", SqlTokenId.Keyword);
            KeywordDictionary.Add("NO_INFOMSGS", SqlTokenId.Keyword);
            KeywordDictionary.Add("NOCHECK", SqlTokenId.Keyword);
            KeywordDictionary.Add("NOCOUNT", SqlTokenId.Keyword);
            KeywordDictionary.Add("NOEXEC", SqlTokenId.Keyword);
            KeywordDictionary.Add("NOEXPAND", SqlTokenId.Keyword);
            KeywordDictionary.Add("NOLOCK", SqlTokenId.Keyword);
            KeywordDictionary.Add("NONCLUSTERED", SqlTokenId.Keyword);
            KeywordDictionary.Add("NONE", SqlTokenId.Keyword);
            KeywordDictionary.Add("NORECOMPUTE", SqlTokenId.Keyword);
            KeywordDictionary.Add("NOT", SqlTokenId.Operator);
            KeywordDictionary.Add("NOTIFICATION", SqlTokenId.Keyword);
            KeywordDictionary.Add("NOWAIT", SqlTokenId.Keyword);
            KeywordDictionary.Add("NO_WAIT", SqlTokenId.Keyword);
            KeywordDictionary.Add("NTILE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("NULL", SqlTokenId.Operator);
            KeywordDictionary.Add("NULLIF", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("OBJECT", SqlTokenId.Keyword);
            KeywordDictionary.Add("OBJECT_ID", SqlTokenId.SystemObject);
            KeywordDictionary.Add("OBJECT_NAME", SqlTokenId.SystemObject);
            KeywordDictionary.Add("OBJECTPROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("OCTET_LENGTH", SqlTokenId.Keyword);
            KeywordDictionary.Add("OF", SqlTokenId.Keyword);
            KeywordDictionary.Add("OFF", SqlTokenId.Keyword);
            KeywordDictionary.Add("OFFSETS", SqlTokenId.Keyword);
            KeywordDictionary.Add("ON", SqlTokenId.Keyword);
            KeywordDictionary.Add("ONLINE", SqlTokenId.Keyword);
            KeywordDictionary.Add("OPEN", SqlTokenId.Keyword);
            KeywordDictionary.Add("OPENDATASOURCE", SqlTokenId.Keyword);
            KeywordDictionary.Add("OPENQUERY", SqlTokenId.Keyword);
            KeywordDictionary.Add("OPENROWSET", SqlTokenId.Keyword);
            KeywordDictionary.Add("OPENTRAN", SqlTokenId.Keyword);
            KeywordDictionary.Add("OPENXML", SqlTokenId.Keyword);
            KeywordDictionary.Add("OPTION", SqlTokenId.Keyword);
            KeywordDictionary.Add("OR", SqlTokenId.Operator);
            KeywordDictionary.Add("ORDER", SqlTokenId.Keyword);
            KeywordDictionary.Add("OUT", SqlTokenId.Keyword);
            KeywordDictionary.Add("OUTER", SqlTokenId.Operator);
            KeywordDictionary.Add("OUTPUT", SqlTokenId.Keyword);
            KeywordDictionary.Add("OUTPUTBUFFER", SqlTokenId.Keyword);
            KeywordDictionary.Add("OVER", SqlTokenId.Keyword);
            KeywordDictionary.Add("OWNER", SqlTokenId.Keyword);
            KeywordDictionary.Add("OWNERSHIP", SqlTokenId.Keyword);
            KeywordDictionary.Add("PAD_INDEX", SqlTokenId.Keyword);
            KeywordDictionary.Add("PAGE", SqlTokenId.Keyword);
            KeywordDictionary.Add("PAGLOCK", SqlTokenId.Keyword);
            KeywordDictionary.Add("PARSENAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("PARSEONLY", SqlTokenId.Keyword);
            KeywordDictionary.Add("PARTIAL", SqlTokenId.Keyword);
            KeywordDictionary.Add("PARTITION", SqlTokenId.Keyword);
            KeywordDictionary.Add("PARTITIONS", SqlTokenId.Keyword);
            KeywordDictionary.Add("PASSWORD", SqlTokenId.Keyword);
            KeywordDictionary.Add("PATH", SqlTokenId.Keyword);
            KeywordDictionary.Add("PATINDEX", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("PAUSE", SqlTokenId.Keyword);
            KeywordDictionary.Add("PERCENT", SqlTokenId.Keyword);
            KeywordDictionary.Add("PERMISSIONS", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("PERSISTED", SqlTokenId.Keyword);
            KeywordDictionary.Add("PHYSICAL_ONLY", SqlTokenId.Keyword);
            KeywordDictionary.Add("PI", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("PIVOT", SqlTokenId.Operator);
            KeywordDictionary.Add("PLAN", SqlTokenId.Keyword);
            KeywordDictionary.Add("POOL", SqlTokenId.Keyword);
            KeywordDictionary.Add("POPULATION", SqlTokenId.Keyword);
            KeywordDictionary.Add("POWER", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("PRECISION", SqlTokenId.Keyword);
            KeywordDictionary.Add("PRIMARY", SqlTokenId.Keyword);
            KeywordDictionary.Add("PRINT", SqlTokenId.Keyword);
            KeywordDictionary.Add("PRIOR", SqlTokenId.Keyword);
            KeywordDictionary.Add("PRIORITY", SqlTokenId.Keyword);
            KeywordDictionary.Add("PRIORITY_LEVEL", SqlTokenId.Keyword);
            KeywordDictionary.Add("PROC", SqlTokenId.Keyword);
            KeywordDictionary.Add("PROCCACHE", SqlTokenId.Keyword);
            KeywordDictionary.Add("PROCEDURE", SqlTokenId.Keyword);
            KeywordDictionary.Add("PROCEDURE_NAME", SqlTokenId.Keyword);
            KeywordDictionary.Add("PROFILE", SqlTokenId.Keyword);
            KeywordDictionary.Add("PROVIDER", SqlTokenId.Keyword);
            KeywordDictionary.Add("PUBLIC", SqlTokenId.Keyword);
            KeywordDictionary.Add("QUEUE", SqlTokenId.Keyword);
            KeywordDictionary.Add("QUOTENAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("RADIANS", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("RAISERROR", SqlTokenId.Keyword);
            KeywordDictionary.Add("RAND", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("RANGE", SqlTokenId.Keyword);
            KeywordDictionary.Add("READ", SqlTokenId.Keyword);
            KeywordDictionary.Add("READCOMMITTED", SqlTokenId.Keyword);
            KeywordDictionary.Add("READONLY", SqlTokenId.Keyword);
            KeywordDictionary.Add("READPAST", SqlTokenId.Keyword);
            KeywordDictionary.Add("READTEXT", SqlTokenId.Keyword);
            KeywordDictionary.Add("READUNCOMMITTED", SqlTokenId.Keyword);
            KeywordDictionary.Add("REBUILD", SqlTokenId.Keyword);
            KeywordDictionary.Add("RECEIVE", SqlTokenId.Keyword);
            KeywordDictionary.Add("RECOMPILE", SqlTokenId.Keyword);
            KeywordDictionary.Add("RECONFIGURE", SqlTokenId.Keyword);
            KeywordDictionary.Add("REFERENCES", SqlTokenId.Keyword);
            KeywordDictionary.Add("RELATIVE", SqlTokenId.Keyword);
            KeywordDictionary.Add("REMOTE", SqlTokenId.Keyword);
            KeywordDictionary.Add("REORGANIZE", SqlTokenId.Keyword);
            KeywordDictionary.Add("REPEATABLE", SqlTokenId.Keyword);
            KeywordDictionary.Add("REPEATABLEREAD", SqlTokenId.Keyword);
            KeywordDictionary.Add("REPLACE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("REPLICATE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("REPLICATION", SqlTokenId.Keyword);
            KeywordDictionary.Add("RESOURCE", SqlTokenId.Keyword);
            KeywordDictionary.Add("RESTORE", SqlTokenId.Keyword);
            KeywordDictionary.Add("RESTRICT", SqlTokenId.Keyword);
            KeywordDictionary.Add("RESUME", SqlTokenId.Keyword);
            KeywordDictionary.Add("RETENTION", SqlTokenId.Keyword);
            KeywordDictionary.Add("RETURN", SqlTokenId.Keyword);
            KeywordDictionary.Add("RETURNS", SqlTokenId.Keyword);
            KeywordDictionary.Add("REVERSE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("REVERT", SqlTokenId.Keyword);
            KeywordDictionary.Add("REVOKE", SqlTokenId.Keyword);
            KeywordDictionary.Add("RIGHT", SqlTokenId.Right);
            KeywordDictionary.Add("ROBUST", SqlTokenId.Keyword);
            KeywordDictionary.Add("ROLE", SqlTokenId.Keyword);
            // ROLLBACK is KeywordGroupStart, and TRAN and TRANSACTION are KeywordGroupEnd. No
            // other entry in either table uses these two categories, so they identify only these
            // three words.
            KeywordDictionary.Add("ROLLBACK", SqlTokenId.KeywordGroupStart);
            KeywordDictionary.Add("ROUND", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ROUTE", SqlTokenId.Keyword);
            KeywordDictionary.Add("ROW", SqlTokenId.Keyword);
            KeywordDictionary.Add("ROW_NUMBER", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ROWCOUNT", SqlTokenId.Keyword);
            KeywordDictionary.Add("ROWGUIDCOL", SqlTokenId.Keyword);
            KeywordDictionary.Add("ROWLOCK", SqlTokenId.Keyword);
            KeywordDictionary.Add("ROWS", SqlTokenId.Keyword);
            KeywordDictionary.Add("RTRIM", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("RULE", SqlTokenId.Keyword);
            KeywordDictionary.Add("SAMPLE", SqlTokenId.Keyword);
            KeywordDictionary.Add("SAVE", SqlTokenId.Keyword);
            KeywordDictionary.Add("SCHEMA", SqlTokenId.Keyword);
            KeywordDictionary.Add("SCHEMA_ID", SqlTokenId.SystemObject);
            KeywordDictionary.Add("SCHEMA_NAME", SqlTokenId.SystemObject);
            KeywordDictionary.Add("SCHEMABINDING", SqlTokenId.Keyword);
            KeywordDictionary.Add("SCHEME", SqlTokenId.Keyword);
            KeywordDictionary.Add("SCOPE_IDENTITY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SCROLL", SqlTokenId.Keyword);
            KeywordDictionary.Add("SECOND", SqlTokenId.Keyword);
            KeywordDictionary.Add("SECRET", SqlTokenId.Keyword);
            KeywordDictionary.Add("SECURITYAUDIT", SqlTokenId.Keyword);
            KeywordDictionary.Add("SELECT", SqlTokenId.Keyword);
            KeywordDictionary.Add("SELF", SqlTokenId.Keyword);
            KeywordDictionary.Add("SENT", SqlTokenId.Keyword);
            KeywordDictionary.Add("SERIALIZABLE", SqlTokenId.Keyword);
            KeywordDictionary.Add("SERVER", SqlTokenId.Keyword);
            KeywordDictionary.Add("SERVERPROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SERVICE", SqlTokenId.Keyword);
            KeywordDictionary.Add("SERVICE_NAME", SqlTokenId.Keyword);
            KeywordDictionary.Add("SESSION", SqlTokenId.Keyword);
            KeywordDictionary.Add("SESSION_USER", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SESSIONPROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SET", SqlTokenId.Keyword);
            KeywordDictionary.Add("SETUSER", SqlTokenId.Keyword);
            KeywordDictionary.Add("SHOW_STATISTICS", SqlTokenId.Keyword);
            KeywordDictionary.Add("SHOWCONTIG", SqlTokenId.Keyword);
            KeywordDictionary.Add("SHOWPLAN_ALL", SqlTokenId.Keyword);
            KeywordDictionary.Add("SHOWPLAN_TEXT", SqlTokenId.Keyword);
            KeywordDictionary.Add("SHRINKDATABASE", SqlTokenId.Keyword);
            KeywordDictionary.Add("SHRINKFILE", SqlTokenId.Keyword);
            KeywordDictionary.Add("SHUTDOWN", SqlTokenId.Keyword);
            KeywordDictionary.Add("SIGN", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SIMPLE", SqlTokenId.Keyword);
            KeywordDictionary.Add("SIN", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SNAPSHOT", SqlTokenId.Keyword);
            KeywordDictionary.Add("SOME", SqlTokenId.Operator);
            KeywordDictionary.Add("SORT_IN_TEMPDB", SqlTokenId.Keyword);
            KeywordDictionary.Add("SOUNDEX", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SOURCE", SqlTokenId.Keyword);
            KeywordDictionary.Add("SPACE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SPATIAL", SqlTokenId.Keyword);
            KeywordDictionary.Add("SPLIT", SqlTokenId.Keyword);
            KeywordDictionary.Add("SQLPERF", SqlTokenId.Keyword);
            KeywordDictionary.Add("SQRT", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SQUARE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("START", SqlTokenId.Keyword);
            KeywordDictionary.Add("STAT_HEADER", SqlTokenId.Keyword);
            KeywordDictionary.Add("STATISTICS", SqlTokenId.Keyword);
            KeywordDictionary.Add("STATS_DATE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("STATS_STREAM", SqlTokenId.Keyword);
            KeywordDictionary.Add("STATUS", SqlTokenId.Keyword);
            KeywordDictionary.Add("STDEV", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("STDEVP", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("STOP", SqlTokenId.Keyword);
            KeywordDictionary.Add("STOPLIST", SqlTokenId.Keyword);
            KeywordDictionary.Add("STR", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("STUFF", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SUBSTRING", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SUM", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SUSER_ID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SUSER_NAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SUSER_SID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SUSER_SNAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SYMMETRIC", SqlTokenId.Keyword);
            KeywordDictionary.Add("SYNONYM", SqlTokenId.Keyword);
            KeywordDictionary.Add("SYSTEM", SqlTokenId.Keyword);
            KeywordDictionary.Add("SYSTEM_USER", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("TABLE", SqlTokenId.Keyword);
            KeywordDictionary.Add("TABLERESULTS", SqlTokenId.Keyword);
            KeywordDictionary.Add("TABLESAMPLE", SqlTokenId.Keyword);
            KeywordDictionary.Add("TABLOCK", SqlTokenId.Keyword);
            KeywordDictionary.Add("TABLOCKX", SqlTokenId.Keyword);
            KeywordDictionary.Add("TAKE", SqlTokenId.Keyword);
            KeywordDictionary.Add("TAN", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("TAPE", SqlTokenId.Keyword);
            KeywordDictionary.Add("TARGET", SqlTokenId.Keyword);
            // MATCHED sits outside alphabetical order among the T entries. Order has no effect on
            // lookups, but a search of the M entries for an existing key will not find it.
            KeywordDictionary.Add("MATCHED", SqlTokenId.Keyword);
            KeywordDictionary.Add("TEXTIMAGE_ON", SqlTokenId.Keyword);
            KeywordDictionary.Add("TEXTPTR", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("TEXTSIZE", SqlTokenId.Keyword);
            KeywordDictionary.Add("TEXTVALID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("THEN", SqlTokenId.Keyword);
            KeywordDictionary.Add("TIME", SqlTokenId.Keyword);
            KeywordDictionary.Add("TO", SqlTokenId.Keyword);
            KeywordDictionary.Add("TOP", SqlTokenId.Keyword);
            KeywordDictionary.Add("TRACEOFF", SqlTokenId.Keyword);
            KeywordDictionary.Add("TRACEON", SqlTokenId.Keyword);
            KeywordDictionary.Add("TRACESTATUS", SqlTokenId.Keyword);
            KeywordDictionary.Add("TRACKING", SqlTokenId.Keyword);
            // TRAN and TRANSACTION both come back as KeywordGroupEnd whatever precedes them.
            // 'BEGIN TRAN' yields Begin then KeywordGroupEnd, and 'COMMIT TRANSACTION' yields
            // Keyword then KeywordGroupEnd.
            KeywordDictionary.Add("TRAN", SqlTokenId.KeywordGroupEnd);
            KeywordDictionary.Add("TRANSACTION", SqlTokenId.KeywordGroupEnd);
            KeywordDictionary.Add("TRANSFER", SqlTokenId.Keyword);
            KeywordDictionary.Add("TRIGGER", SqlTokenId.Keyword);
            KeywordDictionary.Add("TRIPLE_DES_3KEY", SqlTokenId.Keyword);
            KeywordDictionary.Add("TRUNCATE", SqlTokenId.Keyword);
            KeywordDictionary.Add("TRY", SqlTokenId.Keyword);
            KeywordDictionary.Add("TSEQUAL", SqlTokenId.Keyword);
            KeywordDictionary.Add("TYPE", SqlTokenId.Keyword);
            KeywordDictionary.Add("TYPE_ID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("TYPE_NAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("TYPEPROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("UNCOMMITTED", SqlTokenId.Keyword);
            KeywordDictionary.Add("UNICODE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("UNION", SqlTokenId.Keyword);
            KeywordDictionary.Add("UNIQUE", SqlTokenId.Keyword);
            KeywordDictionary.Add("UNPIVOT", SqlTokenId.Operator);
            KeywordDictionary.Add("UPDATE", SqlTokenId.Keyword);
            KeywordDictionary.Add("UPDATETEXT", SqlTokenId.Keyword);
            KeywordDictionary.Add("UPDATEUSAGE", SqlTokenId.Keyword);
            KeywordDictionary.Add("UPDLOCK", SqlTokenId.Keyword);
            KeywordDictionary.Add("UPPER", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("USE", SqlTokenId.Keyword);
            KeywordDictionary.Add("USED", SqlTokenId.Keyword);
            KeywordDictionary.Add("USER", SqlTokenId.Keyword);
            KeywordDictionary.Add("USER_ID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("USER_NAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("USEROPTIONS", SqlTokenId.Keyword);
            KeywordDictionary.Add("USING", SqlTokenId.Keyword);
            KeywordDictionary.Add("VALID_XML", SqlTokenId.Keyword);
            KeywordDictionary.Add("VALIDATION", SqlTokenId.Keyword);
            KeywordDictionary.Add("VALUES", SqlTokenId.Keyword);
            KeywordDictionary.Add("VAR", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("VARP", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("VARYING", SqlTokenId.Keyword);
            KeywordDictionary.Add("VIEW", SqlTokenId.Keyword);
            KeywordDictionary.Add("VIEW_METADATA", SqlTokenId.Keyword);
            KeywordDictionary.Add("WAITFOR", SqlTokenId.Keyword);
            KeywordDictionary.Add("WELL_FORMED_XML", SqlTokenId.Keyword);
            KeywordDictionary.Add("WHEN", SqlTokenId.Keyword);
            KeywordDictionary.Add("WHERE", SqlTokenId.Keyword);
            KeywordDictionary.Add("WHILE", SqlTokenId.Keyword);
            KeywordDictionary.Add("WITH", SqlTokenId.Keyword);
            KeywordDictionary.Add("WITHOUT", SqlTokenId.Keyword);
            KeywordDictionary.Add("WRITETEXT", SqlTokenId.Keyword);
            KeywordDictionary.Add("XACT_ABORT", SqlTokenId.Keyword);
            KeywordDictionary.Add("XLOCK", SqlTokenId.Keyword);
            KeywordDictionary.Add("XML", SqlTokenId.Keyword);
            // YEAR closes the alphabetical run. The groups that follow are not sorted, so checking
            // a new word for a duplicate means searching the whole constructor rather than one
            // alphabetical position.
            KeywordDictionary.Add("YEAR", SqlTokenId.SystemFunction);

            // RANK, DENSE_RANK and the date-time functions in this group are SystemFunction, like
            // ROW_NUMBER and NTILE in the alphabetical section. Callers therefore see one category
            // for all built-in functions, regardless of which group lists them.
            KeywordDictionary.Add("RANK", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("DENSE_RANK", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SWITCHOFFSET", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("GETUTCDATE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SYSUTCDATETIME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SYSDATETIME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ASYMKEY_ID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("PWDENCRYPT", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ASYMKEYPROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SYMKEYPROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("KEY_NAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("PWDCOMPARE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ERROR_NUMBER", SqlTokenId.SystemFunction);
            // Mixed-case keys such as Cert_ID, Key_GUID and Key_ID behave exactly like upper-case
            // ones because the comparer ignores case. GetTokenId("CERT_ID") and
            // GetTokenId("cert_id") both return SystemFunction, and adding CERT_ID again in
            // capitals would throw.
            KeywordDictionary.Add("Cert_ID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ROWCOUNT_BIG", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("COLUMNS_UPDATED", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("Key_GUID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("Key_ID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ORIGINAL_LOGIN", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("XACT_STATE", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("ASSEMBLYPROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("TODATETIMEOFFSET", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("OBJECT_SCHEMA_NAME", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("OBJECT_DEFINITION", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("SYSDATETIMEOFFSET", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("DATABASE_PRINCIPAL_ID", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("HAS_PERMS_BY_NAME", SqlTokenId.SystemFunction);

            // Entries in this group are not in alphabetical order. ALLOW_PAGE_LOCKS and
            // ALLOW_ROW_LOCKS in the alphabetical section are two separate keys, each with its own
            // category.
            KeywordDictionary.Add("ALLOW_PAGE_LOCKS", SqlTokenId.Keyword);
            KeywordDictionary.Add("CHECKCONSTRAINTS", SqlTokenId.Keyword);
            KeywordDictionary.Add("DATA_COMPRESSION", SqlTokenId.Keyword);
            KeywordDictionary.Add("DATABASEPROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("DROPCLEANBUFFERS", SqlTokenId.Keyword);
            KeywordDictionary.Add("FREESESSIONCACHE", SqlTokenId.Keyword);
            KeywordDictionary.Add("IS_SRVROLEMEMBER", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("OBJECTPROPERTYEX", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("PARAMETERIZATION", SqlTokenId.Keyword);
            KeywordDictionary.Add("ANSI_NULL_DFLT_ON", SqlTokenId.Keyword);
            KeywordDictionary.Add("COLLATIONPROPERTY", SqlTokenId.SystemFunction);
            // CURRENT_TIMESTAMP is SystemFunction here, while CURRENT_DATE and CURRENT_TIME in the
            // alphabetical section are Keyword. These three related words therefore reach callers
            // in two different categories.
            KeywordDictionary.Add("CURRENT_TIMESTAMP", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("DEADLOCK_PRIORITY", SqlTokenId.Keyword);
            KeywordDictionary.Add("FILEGROUPPROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("INDEXKEY_PROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("MAX_QUEUE_READERS", SqlTokenId.Keyword);
            KeywordDictionary.Add("QUOTED_IDENTIFIER", SqlTokenId.Keyword);
            KeywordDictionary.Add("READCOMMITTEDLOCK", SqlTokenId.Keyword);
            KeywordDictionary.Add("ACCENT_SENSITIVITY", SqlTokenId.Keyword);
            // Two Add calls share this line and both run. DATABASEPROPERTYEX is easy to miss when
            // scanning line starts for an existing key before adding a new one.
            KeywordDictionary.Add("ANSI_NULL_DFLT_OFF", SqlTokenId.Keyword); KeywordDictionary.Add("DATABASEPROPERTYEX", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("IGNORE_CONSTRAINTS", SqlTokenId.Keyword);
            KeywordDictionary.Add("LOCAL_SERVICE_NAME", SqlTokenId.Keyword);
            KeywordDictionary.Add("MAX_MEMORY_PERCENT", SqlTokenId.Keyword);
            KeywordDictionary.Add("MIN_MEMORY_PERCENT", SqlTokenId.Keyword);
            KeywordDictionary.Add("NUMERIC_ROUNDABORT", SqlTokenId.Keyword);
            KeywordDictionary.Add("REMOTE_SERVICE_NAME", SqlTokenId.Keyword);
            KeywordDictionary.Add("DISABLE_DEF_CNST_CHK", SqlTokenId.Keyword);
            KeywordDictionary.Add("SQL_VARIANT_PROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("IMPLICIT_TRANSACTIONS", SqlTokenId.Keyword);
            KeywordDictionary.Add("CURSOR_CLOSE_ON_COMMIT", SqlTokenId.Keyword);
            KeywordDictionary.Add("STATISTICS_NORECOMPUTE", SqlTokenId.Keyword);
            KeywordDictionary.Add("CONCAT_NULL_YIELDS_NULL", SqlTokenId.Keyword);
            KeywordDictionary.Add("EXTENDED_LOGICAL_CHECKS", SqlTokenId.Keyword);
            KeywordDictionary.Add("FULLTEXTCATALOGPROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("FULLTEXTSERVICEPROPERTY", SqlTokenId.SystemFunction);
            KeywordDictionary.Add("MARK_IN_USE_FOR_REMOVAL", SqlTokenId.Keyword);
            KeywordDictionary.Add("REMOTE_PROC_TRANSACTIONS", SqlTokenId.Keyword);
            KeywordDictionary.Add("QUERY_GOVERNOR_COST_LIMIT", SqlTokenId.Keyword);
            KeywordDictionary.Add("AUTO_UPDATE_STATISTICS_ASYNC", SqlTokenId.Keyword);
            KeywordDictionary.Add("DATE_CORRELATION_OPTIMIZATION", SqlTokenId.Keyword);
            KeywordDictionary.Add("AUTO_CLOSE", SqlTokenId.Keyword);
            KeywordDictionary.Add("AUTO_CREATE_STATISTICS", SqlTokenId.Keyword);
            KeywordDictionary.Add("AUTO_SHRINK", SqlTokenId.Keyword);
            KeywordDictionary.Add("AUTO_UPDATE_STATISTICS", SqlTokenId.Keyword);
            KeywordDictionary.Add("DB_CHAINING", SqlTokenId.Keyword);
            KeywordDictionary.Add("TRUSTWORTHY", SqlTokenId.Keyword);
            KeywordDictionary.Add("TORN_PAGE_DETECTION", SqlTokenId.Keyword);
            KeywordDictionary.Add("HONOR_BROKER_PRIORITY", SqlTokenId.Keyword);
            KeywordDictionary.Add("ALLOW_SNAPSHOT_ISOLATION", SqlTokenId.Keyword);
            KeywordDictionary.Add("READ_COMMITTED_SNAPSHOT", SqlTokenId.Keyword);
            KeywordDictionary.Add("ANSI_NULL_DEFAULT", SqlTokenId.Keyword);
            KeywordDictionary.Add("RECURSIVE_TRIGGERS", SqlTokenId.Keyword);
            KeywordDictionary.Add("CURSOR_DEFAULT", SqlTokenId.Keyword);
            KeywordDictionary.Add("RECOVERY", SqlTokenId.Keyword);
            KeywordDictionary.Add("PAGE_VERIFY", SqlTokenId.Keyword);
            KeywordDictionary.Add("COMPATIBILITY_LEVEL", SqlTokenId.Keyword);
            KeywordDictionary.Add("OFFLINE", SqlTokenId.Keyword);
            KeywordDictionary.Add("EMERGENCY", SqlTokenId.Keyword);
            KeywordDictionary.Add("READ_ONLY", SqlTokenId.Keyword);
            KeywordDictionary.Add("READ_WRITE", SqlTokenId.Keyword);
            KeywordDictionary.Add("SINGLE_USER", SqlTokenId.Keyword);
            KeywordDictionary.Add("RESTRICTED_USER", SqlTokenId.Keyword);
            KeywordDictionary.Add("MULTI_USER", SqlTokenId.Keyword);
            KeywordDictionary.Add("ENABLE_BROKER", SqlTokenId.Keyword);
            KeywordDictionary.Add("DISABLE_BROKER", SqlTokenId.Keyword);
            KeywordDictionary.Add("NEW_BROKER", SqlTokenId.Keyword);
            KeywordDictionary.Add("ERROR_BROKER_CONVERSATIONS", SqlTokenId.Keyword);
            KeywordDictionary.Add("VALUE", SqlTokenId.Keyword);
            // SEQUENCE and its options MINVALUE, MAXVALUE, CACHE and INCREMENT are plain Keyword.
            // None of them is in the reserved table, so IsValidNaturalIdentifier accepts each as
            // an unquoted name, for example a column called Cache.
            KeywordDictionary.Add("SEQUENCE", SqlTokenId.Keyword);
            KeywordDictionary.Add("MINVALUE", SqlTokenId.Keyword);
            KeywordDictionary.Add("MAXVALUE", SqlTokenId.Keyword);
            KeywordDictionary.Add("CACHE", SqlTokenId.Keyword);
            KeywordDictionary.Add("INCREMENT", SqlTokenId.Keyword);
            KeywordDictionary.Add("SEARCH", SqlTokenId.Keyword);
            KeywordDictionary.Add("PROPERTY", SqlTokenId.Keyword);
            KeywordDictionary.Add("LIST", SqlTokenId.Keyword);
            KeywordDictionary.Add("PROPERTY_SET_GUID", SqlTokenId.Keyword);
            KeywordDictionary.Add("PROPERTY_INT_ID", SqlTokenId.Keyword);
            KeywordDictionary.Add("PROPERTY_DESCRIPTION", SqlTokenId.Keyword);
            KeywordDictionary.Add("SCOPED", SqlTokenId.Keyword);
            KeywordDictionary.Add("COLUMN_MASTER_KEY", SqlTokenId.Keyword);
            KeywordDictionary.Add("ENCRYPTED_VALUE", SqlTokenId.Keyword);
            KeywordDictionary.Add("ENCRYPTED", SqlTokenId.Keyword);
            KeywordDictionary.Add("COLUMN_ENCRYPTION_KEY", SqlTokenId.Keyword);
            KeywordDictionary.Add("ENCRYPTION_TYPE", SqlTokenId.Keyword);
            KeywordDictionary.Add("RANDOMIZED", SqlTokenId.Keyword);
            KeywordDictionary.Add("DETERMINISTIC", SqlTokenId.Keyword);
            KeywordDictionary.Add("GENERATED", SqlTokenId.Keyword);
            KeywordDictionary.Add("ALWAYS", SqlTokenId.Keyword);
            KeywordDictionary.Add("MASKED", SqlTokenId.Keyword);
            KeywordDictionary.Add("SECURITY", SqlTokenId.Keyword);
            KeywordDictionary.Add("POLICY", SqlTokenId.Keyword);
            KeywordDictionary.Add("BLOCK", SqlTokenId.Keyword);
            KeywordDictionary.Add("FILTER", SqlTokenId.Keyword);
            KeywordDictionary.Add("PREDICATE", SqlTokenId.Keyword);
            KeywordDictionary.Add("STATE", SqlTokenId.Keyword);
            KeywordDictionary.Add("BEFORE", SqlTokenId.Keyword);
            KeywordDictionary.Add("PERIOD", SqlTokenId.Keyword);
            KeywordDictionary.Add("SYSTEM_TIME", SqlTokenId.Keyword);
            KeywordDictionary.Add("SYSTEM_VERSIONING", SqlTokenId.Keyword);
            KeywordDictionary.Add("HISTORY_TABLE", SqlTokenId.Keyword);
            KeywordDictionary.Add("DATA", SqlTokenId.Keyword);
            KeywordDictionary.Add("HADOOP", SqlTokenId.Keyword);
            KeywordDictionary.Add("LOCATION", SqlTokenId.Keyword);
            KeywordDictionary.Add("SHARD_MAP_MANAGER", SqlTokenId.Keyword);
            KeywordDictionary.Add("RESOURCE_MANAGER_LOCATION", SqlTokenId.Keyword);
            KeywordDictionary.Add("FORMAT", SqlTokenId.Keyword);
            KeywordDictionary.Add("FORMAT_TYPE", SqlTokenId.Keyword);
            KeywordDictionary.Add("DELIMITEDTEXT", SqlTokenId.Keyword);
            KeywordDictionary.Add("FORMAT_OPTIONS", SqlTokenId.Keyword);
            KeywordDictionary.Add("FIELD_TERMINATOR", SqlTokenId.Keyword);
            KeywordDictionary.Add("USE_TYPE_DEFAULT", SqlTokenId.Keyword);
            // TRUE and FALSE are listed as Keyword, so GetTokenId("true") returns Keyword. They
            // are not in the reserved table, so both still pass IsValidNaturalIdentifier.
            KeywordDictionary.Add("TRUE", SqlTokenId.Keyword);
            KeywordDictionary.Add("FALSE", SqlTokenId.Keyword);
            KeywordDictionary.Add("ORC", SqlTokenId.Keyword);
            KeywordDictionary.Add("RCFILE", SqlTokenId.Keyword);
            KeywordDictionary.Add("SERDE_METHOD", SqlTokenId.Keyword);
            KeywordDictionary.Add("STRING_DELIMITER", SqlTokenId.Keyword);
            KeywordDictionary.Add("DATE_FORMAT", SqlTokenId.Keyword);
            KeywordDictionary.Add("COLUMNSTORE", SqlTokenId.Keyword);
            KeywordDictionary.Add("DATA_SOURCE", SqlTokenId.Keyword);
            KeywordDictionary.Add("FILE_FORMAT", SqlTokenId.Keyword);
            KeywordDictionary.Add("REJECT_TYPE", SqlTokenId.Keyword);
            KeywordDictionary.Add("PERCENTAGE", SqlTokenId.Keyword);
            KeywordDictionary.Add("REJECT_VALUE", SqlTokenId.Keyword);
            KeywordDictionary.Add("REJECT_SAMPLE_VALUE", SqlTokenId.Keyword);
            KeywordDictionary.Add("KEY_STORE_PROVIDER_NAME", SqlTokenId.Keyword);
            KeywordDictionary.Add("KEY_PATH", SqlTokenId.Keyword);
            KeywordDictionary.Add("DISTRIBUTION", SqlTokenId.Keyword);
            KeywordDictionary.Add("SHARDED", SqlTokenId.Keyword);
            KeywordDictionary.Add("REPLICATED", SqlTokenId.Keyword);
            // ROUND_ROBIN is a separate key from ROUND. Whole-string lookup makes
            // GetTokenId("ROUND_ROBIN") return Keyword and GetTokenId("ROUND") return
            // SystemFunction.
            KeywordDictionary.Add("ROUND_ROBIN", SqlTokenId.Keyword);
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Returns the category for one word through a fixed sequence of checks. Null throws.
        /// Anything under two characters, or starting with a bracket or double quote, is
        /// Identifier. Everything else is looked up case-insensitively in KeywordDictionary,
        /// falling back to Identifier on a miss. Examples: "left" gives Left, "Count" gives
        /// SystemFunction, "[select]" gives Identifier, and "Customer" gives Identifier.
        /// </summary>
        static public SqlTokenId GetTokenId(string identifier)
        {
            // Null is a caller error and throws ArgumentNullException, unlike in IsPureKeyword,
            // which answers false for null. The empty string does not throw; it falls through to
            // the length check.
            if (null == identifier) 
                throw new ArgumentNullException("identifier");
            // Words shorter than two characters, including the empty string, are Identifier
            // without a lookup. Every key in KeywordDictionary has at least two characters, so
            // this shortcut changes no result. It also guarantees that index 0 exists for the
            // delimiter check.
            if (identifier.Length < 2)
                return SqlTokenId.Identifier;
            // A leading '[' or '"' marks a delimited name, so [ORDER] or a double-quoted SELECT is
            // Identifier even though the bare word is listed. Only the first character is
            // examined; a word like [abc with no closing bracket is Identifier too.
            if ('[' == identifier[0] || '"' == identifier[0]) 
                return SqlTokenId.Identifier;

            // TryGetValue leaves the out value at default(SqlTokenId) on a miss. The result is
            // therefore overwritten with Identifier explicitly, so unknown words never come back
            // as whatever that default happens to be.
            if (!KeywordDictionary.TryGetValue(identifier, out SqlTokenId identifierType))
                identifierType = SqlTokenId.Identifier;
            // The result is always either a value stored in KeywordDictionary or Identifier;
            // PureKeywordDictionary plays no part in this method.
            return identifierType;
        }

        /// <summary>
        /// Tests membership in the reserved table only, ignoring case. Unlike GetTokenId, it does
        /// not special-case delimiters, so [SELECT] is not reported as reserved: the brackets are
        /// part of the looked-up string. Words found only in KeywordDictionary, such as COUNT,
        /// return false.
        /// </summary>
        static public bool IsPureKeyword(string identifier)
        {
            // The null test comes first because Dictionary.ContainsKey throws
            // ArgumentNullException for a null key, and && stops evaluation before that call is
            // reached.
            return null != identifier && PureKeywordDictionary.ContainsKey(identifier);
        }

        /// <param name="identifier">Identifier</param>
        /// <returns>Returns true if the identifier conforms to the rules stated in http://msdn.microsoft.com/en-us/library/ms175874.aspx</returns>
        static public bool IsValidNaturalIdentifier(string identifier)
        {
            // Accepts a name that can be written without brackets or quotes. It must start with a
            // letter or underscore, continue with letters, digits, '#', '_' or '$', and not be a
            // reserved word. Null and empty fail first, which keeps identifier[0] in range.
            // Examples: "Order_1" is true; "ORDER" is false (reserved); "1st", "@id" and "#tmp"
            // are false; "COUNT" is true because it is not reserved.
            if (string.IsNullOrEmpty(identifier)) return false;
            // The first character has a narrower rule than the rest, so it is read separately, and
            // the loop below starts at index 1.
            char ch = identifier[0];
            // Char.IsLetter accepts any Unicode letter, not just A to Z, so a name such as Été
            // passes this test. Digits, '@', '#' and '$' are all refused in the first position.
            if (Char.IsLetter(ch) || ch == '_')
            {
                // Scans the remaining characters and returns false at the first one outside the
                // allowed set. A one-character name such as "_" or "x" skips the loop and goes
                // straight to the reserved-word check.
                for (int i = 1; i < identifier.Length; i++)
                {
                    ch = identifier[i];
                    // Char.IsLetterOrDigit also counts Unicode letters and decimal digits beyond
                    // ASCII. '#', '_' and '$' are the only punctuation allowed, so a space, '.',
                    // '-' or '@' after the first character makes the result false; for example,
                    // "dbo.T" fails on the dot.
                    if (!Char.IsLetterOrDigit(ch) && ch != '#' && ch != '_' && ch != '$') return false;
                }

                // The reserved table is consulted only after every character has passed, and
                // case-insensitively, so "select" and "Select" both fail here. Words that are
                // merely listed in KeywordDictionary, like COUNT or NAME, still pass.
                return !PureKeywordDictionary.ContainsKey(identifier);
            }
            else
                return false;
        }

        #endregion
    }
}
