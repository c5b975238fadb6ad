/*
 * Converts tokenized SQL words into short codes. A static, case-insensitive table maps several
 * hundred T-SQL keywords to two-character strings, and GetRegexToken picks the code for one
 * TokenStorage at a time. The static constructor creates the dictionary and then fills it through
 * _seed, so every lookup sees the complete table; nothing in the class writes to it after that.
 * GetRegexToken sorts by word type first: variables, values and punctuation get fixed codes
 * without consulting the table, while every other token is looked up by its text, and only on a
 * miss does its word type choose between an operator code and a generic identifier code. Every
 * code in the table and every literal the method returns is two characters long, and many keywords
 * share a code, so those words cannot be told apart from the result alone.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.Categorization
{
    /// <summary>
    /// Holds no per-instance state; all callers share the one dictionary built during type
    /// initialization.
    /// </summary>
    public static class TokenRegexEntryIdentifier
    {
        /// <summary>
        /// Keyword-to-code table. Keys compare with OrdinalIgnoreCase, so "select", "Select" and
        /// "SELECT" all find "SE". The comparer applies only to keys: values such as "Ya" and "ya"
        /// stay distinct strings. readonly fixes only the reference; the contents come from _seed.
        /// </summary>
        private static readonly Dictionary<string, string> TokenIdentifierList;

        /// <summary>
        /// The CLR runs this constructor once, before the first access to any static member, so
        /// GetRegexToken never sees a missing or partly filled table. The dictionary must be
        /// created before _seed runs, because _seed adds to the field directly; in the other order
        /// the first Add would throw NullReferenceException. Any exception here, such as a
        /// duplicate key in _seed, surfaces as TypeInitializationException, and every later use of
        /// the class fails as well.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline", Justification = "Much clearer")]
        static TokenRegexEntryIdentifier()
        {
            TokenIdentifierList = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            _seed();
        }

        /// <summary>
        /// Adds each keyword with Dictionary.Add, which throws ArgumentException if the key is
        /// already present. Because the comparer ignores case, two keys that differ only in letter
        /// case also count as duplicates. A new keyword must therefore be checked against the whole
        /// list, not only its neighbours, or type initialization fails. Codes, unlike keys, may
        /// repeat freely.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1505:AvoidUnmaintainableCode", Justification = "Static data setup.")]
        private static void _seed()
        {
            // This block gives one shared code, "Yi", to a set of database on/off options, so
            // AUTO_CLOSE, TRUSTWORTHY, RECURSIVE_TRIGGERS and the others in it all produce the
            // same result.
            TokenIdentifierList.Add("AUTO_CLOSE", "Yi");
            TokenIdentifierList.Add("AUTO_CREATE_STATISTICS", "Yi");
            TokenIdentifierList.Add("AUTO_SHRINK", "Yi");
            TokenIdentifierList.Add("AUTO_UPDATE_STATISTICS", "Yi");
            TokenIdentifierList.Add("AUTO_UPDATE_STATISTICS_ASYNC", "Yi");
            TokenIdentifierList.Add("DATE_CORRELATION_OPTIMIZATION", "Yi");
            TokenIdentifierList.Add("DB_CHAINING", "Yi");
            TokenIdentifierList.Add("TRUSTWORTHY", "Yi");
            TokenIdentifierList.Add("TORN_PAGE_DETECTION", "Yi");
            TokenIdentifierList.Add("HONOR_BROKER_PRIORITY", "Yi");
            TokenIdentifierList.Add("ALLOW_SNAPSHOT_ISOLATION", "Yi");
            TokenIdentifierList.Add("READ_COMMITTED_SNAPSHOT", "Yi");
            TokenIdentifierList.Add("ANSI_NULL_DEFAULT", "Yi");
            TokenIdentifierList.Add("RECURSIVE_TRIGGERS", "Yi");
            // These three options each get their own code from a separate "W" series instead of
            // the shared "Yi".
            TokenIdentifierList.Add("CURSOR_DEFAULT", "WA");
            TokenIdentifierList.Add("RECOVERY", "WB");
            TokenIdentifierList.Add("PAGE_VERIFY", "WC");
            // From here the codes follow a running sequence: "Y" followed by a to z, then 0 to 9,
            // then A to Z, then 0 to 9 again. The same pattern then repeats with the prefixes "y",
            // "Z" and "z". Because each prefix passes through the digits twice, digit codes recur;
            // for example, CHECKCONSTRAINTS and DISTINCT both get "Y0".
            TokenIdentifierList.Add("ABSOLUTE", "Ya");
            TokenIdentifierList.Add("ACTION", "Yb");
            TokenIdentifierList.Add("ACTIVATION", "Yc");
            TokenIdentifierList.Add("ALLOW_PAGE_LOCKS", "Yd");
            TokenIdentifierList.Add("ALLOW_ROW_LOCKS", "Ye");
            TokenIdentifierList.Add("ANSI_DEFAULTS", "Yf");
            TokenIdentifierList.Add("ANSI_NULL_DFLT_OFF", "Yg");
            TokenIdentifierList.Add("ANSI_NULL_DFLT_ON", "Yh");
            // ANSI_NULLS falls on the "Yi" slot of the sequence, which is the same code as the
            // shared option block above, so it produces the same result as AUTO_CLOSE.
            TokenIdentifierList.Add("ANSI_NULLS", "Yi");
            TokenIdentifierList.Add("ANSI_PADDING", "Yj");
            TokenIdentifierList.Add("ANSI_WARNINGS", "Yk");
            TokenIdentifierList.Add("ARITHABORT", "Yl");
            TokenIdentifierList.Add("ARITHIGNORE", "Ym");
            TokenIdentifierList.Add("AS", "Yn");
            TokenIdentifierList.Add("ASC", "Yo");
            TokenIdentifierList.Add("BACKUP", "Yp");
            TokenIdentifierList.Add("BIT_LENGTH", "Yq");
            TokenIdentifierList.Add("BREAK", "Yr");
            TokenIdentifierList.Add("BROWSE", "Ys");
            TokenIdentifierList.Add("BULK", "Yt");
            TokenIdentifierList.Add("CASCADE", "Yu");
            TokenIdentifierList.Add("CASE", "Yv");
            TokenIdentifierList.Add("CATCH", "Yw");
            TokenIdentifierList.Add("CHANGE", "Yx");
            TokenIdentifierList.Add("CHECKALLOC", "Yy");
            TokenIdentifierList.Add("CHECKCATALOG", "Yz");
            // The first digit pass of the "Y" prefix starts here. DISTINCT through ESCAPE reuse
            // "Y0" to "Y9" later, so CHECKCONSTRAINTS/DISTINCT, CHECKDB/DISTRIBUTED and so on give
            // identical output.
            TokenIdentifierList.Add("CHECKCONSTRAINTS", "Y0");
            TokenIdentifierList.Add("CHECKDB", "Y1");
            TokenIdentifierList.Add("CHECKFILEGROUP", "Y2");
            TokenIdentifierList.Add("CHECKIDENT", "Y3");
            TokenIdentifierList.Add("CHECKPOINT", "Y4");
            TokenIdentifierList.Add("CHECKTABLE", "Y5");
            TokenIdentifierList.Add("CLEANTABLE", "Y6");
            TokenIdentifierList.Add("CLOSE", "Y7");
            TokenIdentifierList.Add("CLUSTERED", "Y8");
            TokenIdentifierList.Add("COLLATE", "Y9");
            // Upper-case letters follow the digits, with COMMITTED at "YA" and DISK at "YZ".
            TokenIdentifierList.Add("COMMITTED", "YA");
            TokenIdentifierList.Add("COMPUTE", "YB");
            TokenIdentifierList.Add("CONCAT", "YC");
            TokenIdentifierList.Add("CONCAT_NULL_YIELDS_NULL", "YD");
            TokenIdentifierList.Add("CONNECT", "YE");
            TokenIdentifierList.Add("CONTAINS", "YF");
            TokenIdentifierList.Add("CONTAINSTABLE", "YG");
            TokenIdentifierList.Add("CONTINUE", "YH");
            TokenIdentifierList.Add("CONTROL", "YI");
            TokenIdentifierList.Add("CREDENTIAL", "YJ");
            TokenIdentifierList.Add("CURRENT", "YK");
            TokenIdentifierList.Add("CURRENT_DATE", "YL");
            TokenIdentifierList.Add("CURRENT_TIME", "YM");
            TokenIdentifierList.Add("CURSOR", "YN");
            TokenIdentifierList.Add("CURSOR_CLOSE_ON_COMMIT", "YO");
            TokenIdentifierList.Add("DATA_COMPRESSION", "YP");
            TokenIdentifierList.Add("DATEFIRST", "YQ");
            TokenIdentifierList.Add("DATEFORMAT", "YR");
            TokenIdentifierList.Add("DBREINDEX", "YS");
            TokenIdentifierList.Add("DEADLOCK_PRIORITY", "YT");
            TokenIdentifierList.Add("DEALLOCATE", "YU");
            TokenIdentifierList.Add("DEFINITION", "YV");
            TokenIdentifierList.Add("DELAY", "YW");
            TokenIdentifierList.Add("DESC", "YX");
            TokenIdentifierList.Add("DISABLE_DEF_CNST_CHK", "YY");
            TokenIdentifierList.Add("DISK", "YZ");
            // Second digit pass of the "Y" prefix: DISTINCT returns "Y0", exactly as
            // CHECKCONSTRAINTS does, and ESCAPE ends the pass at "Y9".
            TokenIdentifierList.Add("DISTINCT", "Y0");
            TokenIdentifierList.Add("DISTRIBUTED", "Y1");
            TokenIdentifierList.Add("DLLNAME", "Y2");
            TokenIdentifierList.Add("DROPCLEANBUFFERS", "Y3");
            TokenIdentifierList.Add("DUMP", "Y4");
            TokenIdentifierList.Add("ELSE", "Y5");
            TokenIdentifierList.Add("EMPTY", "Y6");
            TokenIdentifierList.Add("ENDPOINT", "Y7");
            TokenIdentifierList.Add("ERRLVL", "Y8");
            TokenIdentifierList.Add("ESCAPE", "Y9");
            // The sequence continues with a lower-case "y" prefix. These codes differ from the "Y"
            // codes only in letter case; for example, EXCEPT gives "ya" and ABSOLUTE gives "Ya".
            // Since the comparer affects only keys, the two values are different strings.
            TokenIdentifierList.Add("EXCEPT", "ya");
            TokenIdentifierList.Add("EXIT", "yb");
            TokenIdentifierList.Add("EXPAND", "yc");
            TokenIdentifierList.Add("EXTERNAL", "yd");
            TokenIdentifierList.Add("FAST", "ye");
            TokenIdentifierList.Add("FASTFIRSTROW", "yf");
            TokenIdentifierList.Add("FETCH", "yg");
            TokenIdentifierList.Add("FILE", "yh");
            TokenIdentifierList.Add("FILESTREAM", "yi");
            TokenIdentifierList.Add("FILLFACTOR", "yj");
            TokenIdentifierList.Add("FIPS_FLAGGER", "yk");
            TokenIdentifierList.Add("FIRST", "yl");
            TokenIdentifierList.Add("FMTONLY", "ym");
            TokenIdentifierList.Add("FOR", "yn");
            TokenIdentifierList.Add("FORCE", "yo");
            TokenIdentifierList.Add("FORCED", "yp");
            TokenIdentifierList.Add("FORCEPLAN", "yq");
            TokenIdentifierList.Add("FOREIGN", "yr");
            TokenIdentifierList.Add("FREE", "ys");
            TokenIdentifierList.Add("FREEPROCCACHE", "yt");
            TokenIdentifierList.Add("FREESESSIONCACHE", "yu");
            TokenIdentifierList.Add("FREESYSTEMCACHE", "yv");
            TokenIdentifierList.Add("FREETEXT", "yw");
            TokenIdentifierList.Add("FREETEXTTABLE", "yx");
            TokenIdentifierList.Add("GET", "yy");
            TokenIdentifierList.Add("GLOBAL", "yz");
            TokenIdentifierList.Add("GOTO", "y0");
            TokenIdentifierList.Add("HASH", "y1");
            TokenIdentifierList.Add("HELP", "y2");
            TokenIdentifierList.Add("HOLDLOCK", "y3");
            TokenIdentifierList.Add("HOUR", "y4");
            TokenIdentifierList.Add("IDENTITY", "y5");
            TokenIdentifierList.Add("IDENTITY_INSERT", "y6");
            TokenIdentifierList.Add("IDENTITYCOL", "y7");
            TokenIdentifierList.Add("IF", "y8");
            TokenIdentifierList.Add("IGNORE_CONSTRAINTS", "y9");
            TokenIdentifierList.Add("IGNORE_DUP_KEY", "yA");
            TokenIdentifierList.Add("IGNORE_TRIGGERS", "yB");
            TokenIdentifierList.Add("IMMEDIATE", "yC");
            TokenIdentifierList.Add("IMPLICIT_TRANSACTIONS", "yD");
            TokenIdentifierList.Add("INDEXDEFRAG", "yE");
            TokenIdentifierList.Add("INPUTBUFFER", "yF");
            TokenIdentifierList.Add("INSENSITIVE", "yG");
            TokenIdentifierList.Add("INTERSECT", "yH");
            TokenIdentifierList.Add("IO", "yI");
            TokenIdentifierList.Add("KEEP", "yJ");
            TokenIdentifierList.Add("KEEPDEFAULTS", "yK");
            TokenIdentifierList.Add("KEEPFIXED", "yL");
            TokenIdentifierList.Add("KEEPIDENTITY", "yM");
            TokenIdentifierList.Add("KILL", "yN");
            TokenIdentifierList.Add("LANGUAGE", "yO");
            TokenIdentifierList.Add("LAST", "yP");
            TokenIdentifierList.Add("LINENO", "yQ");
            TokenIdentifierList.Add("LOAD", "yR");
            TokenIdentifierList.Add("LOB_COMPACTION", "yS");
            TokenIdentifierList.Add("LOCAL", "yT");
            TokenIdentifierList.Add("LOCK_TIMEOUT", "yU");
            TokenIdentifierList.Add("LOGIN", "yV");
            TokenIdentifierList.Add("LOOP", "yW");
            TokenIdentifierList.Add("MASTER", "yX");
            TokenIdentifierList.Add("MAX_QUEUE_READERS", "yY");
            TokenIdentifierList.Add("MAXDOP", "yZ");
            // MERGE begins the second digit pass of the "y" prefix, so it shares "y0" with GOTO,
            // and NOLOCK shares "y9" with IGNORE_CONSTRAINTS.
            TokenIdentifierList.Add("MERGE", "y0");
            TokenIdentifierList.Add("MINUTE", "y1");
            TokenIdentifierList.Add("NAME", "y2");
            TokenIdentifierList.Add("NATIONAL", "y3");
            TokenIdentifierList.Add("NEXT", "y4");
            TokenIdentifierList.Add("NO", "y5");
            TokenIdentifierList.Add("NOCOUNT", "y6");
            TokenIdentifierList.Add("NOEXEC", "y7");
            TokenIdentifierList.Add("NOEXPAND", "y8");
            TokenIdentifierList.Add("NOLOCK", "y9");
            // The "Z" prefix follows the same a-z, 0-9, A-Z, 0-9 pattern as the earlier prefixes.
            TokenIdentifierList.Add("NONCLUSTERED", "Za");
            TokenIdentifierList.Add("NONE", "Zb");
            TokenIdentifierList.Add("NOWAIT", "Zc");
            TokenIdentifierList.Add("NUMERIC_ROUNDABORT", "Zd");
            TokenIdentifierList.Add("OCTET_LENGTH", "Ze");
            TokenIdentifierList.Add("OFF", "Zf");
            TokenIdentifierList.Add("OFFSETS", "Zg");
            TokenIdentifierList.Add("ONLINE", "Zh");
            TokenIdentifierList.Add("OPEN", "Zi");
            TokenIdentifierList.Add("OPENDATASOURCE", "Zj");
            TokenIdentifierList.Add("OPENQUERY", "Zk");
            TokenIdentifierList.Add("OPENROWSET", "Zl");
            TokenIdentifierList.Add("OPENTRAN", "Zm");
            TokenIdentifierList.Add("OPENXML", "Zn");
            // OUT and OUTPUT both map to "Zo", so the two spellings yield a single code;
            // OUTPUTBUFFER then takes the next slot, "Zp".
            TokenIdentifierList.Add("OUT", "Zo");
            TokenIdentifierList.Add("OUTPUT", "Zo");
            TokenIdentifierList.Add("OUTPUTBUFFER", "Zp");
            TokenIdentifierList.Add("OVER", "Zq");
            TokenIdentifierList.Add("OWNER", "Zr");
            TokenIdentifierList.Add("OWNERSHIP", "Zs");
            TokenIdentifierList.Add("PAD_INDEX", "Zt");
            TokenIdentifierList.Add("PAGE", "Zu");
            TokenIdentifierList.Add("PAGLOCK", "Zv");
            TokenIdentifierList.Add("PARAMETERIZATION", "Zw");
            TokenIdentifierList.Add("PARSEONLY", "Zx");
            TokenIdentifierList.Add("PARTIAL", "Zy");
            TokenIdentifierList.Add("PERSISTED", "Zz");
            TokenIdentifierList.Add("PLAN", "Z0");
            TokenIdentifierList.Add("PRECISION", "Z1");
            TokenIdentifierList.Add("PRIMARY", "Z2");
            TokenIdentifierList.Add("PRINT", "Z3");
            TokenIdentifierList.Add("PRIOR", "Z4");
            TokenIdentifierList.Add("PROCCACHE", "Z5");
            TokenIdentifierList.Add("PROCEDURE_NAME", "Z6");
            TokenIdentifierList.Add("PROFILE", "Z7");
            TokenIdentifierList.Add("PUBLIC", "Z8");
            TokenIdentifierList.Add("QUERY_GOVERNOR_COST_LIMIT", "Z9");
            TokenIdentifierList.Add("QUOTED_IDENTIFIER", "ZA");
            TokenIdentifierList.Add("RAISERROR", "ZB");
            TokenIdentifierList.Add("READ", "ZC");
            TokenIdentifierList.Add("READCOMMITTED", "ZD");
            TokenIdentifierList.Add("READCOMMITTEDLOCK", "ZE");
            TokenIdentifierList.Add("READPAST", "ZF");
            TokenIdentifierList.Add("READTEXT", "ZG");
            // READONLY takes "RO" outside the running sequence. ROLE further down also maps to
            // "RO", so these two words give the same result.
            TokenIdentifierList.Add("READONLY", "RO");
            TokenIdentifierList.Add("READUNCOMMITTED", "ZH");
            TokenIdentifierList.Add("REBUILD", "ZI");
            TokenIdentifierList.Add("RECEIVE", "ZJ");
            TokenIdentifierList.Add("RECOMPILE", "ZK");
            TokenIdentifierList.Add("RECONFIGURE", "ZL");
            TokenIdentifierList.Add("RELATIVE", "ZM");
            TokenIdentifierList.Add("REMOTE_PROC_TRANSACTIONS", "ZN");
            TokenIdentifierList.Add("REORGANIZE", "ZO");
            TokenIdentifierList.Add("REPEATABLE", "ZP");
            TokenIdentifierList.Add("REPEATABLEREAD", "ZQ");
            TokenIdentifierList.Add("REPLICATION", "ZR");
            TokenIdentifierList.Add("RESTORE", "ZS");
            TokenIdentifierList.Add("RESTRICT", "ZT");
            TokenIdentifierList.Add("RETURN", "ZU");
            TokenIdentifierList.Add("RETURNS", "ZV");
            TokenIdentifierList.Add("REVERT", "ZW");
            TokenIdentifierList.Add("ROBUST", "ZX");
            TokenIdentifierList.Add("ROW", "ZY");
            TokenIdentifierList.Add("ROWCOUNT", "ZZ");
            // ROWGUIDCOL begins the second digit pass of the "Z" prefix, matching PLAN's "Z0";
            // SERIALIZABLE ends it at "Z9".
            TokenIdentifierList.Add("ROWGUIDCOL", "Z0");
            TokenIdentifierList.Add("ROWLOCK", "Z1");
            TokenIdentifierList.Add("ROWS", "Z2");
            TokenIdentifierList.Add("SAVE", "Z3");
            TokenIdentifierList.Add("SCHEMABINDING", "Z4");
            TokenIdentifierList.Add("SCROLL", "Z5");
            TokenIdentifierList.Add("SECOND", "Z6");
            TokenIdentifierList.Add("SECURITYAUDIT", "Z7");
            TokenIdentifierList.Add("SELF", "Z8");
            TokenIdentifierList.Add("SERIALIZABLE", "Z9");
            // The lower-case "z" prefix starts here and differs from the "Z" codes only in letter
            // case; SESSION "za" and NONCLUSTERED "Za" are distinct values.
            TokenIdentifierList.Add("SESSION", "za");
            TokenIdentifierList.Add("SETUSER", "zb");
            TokenIdentifierList.Add("SHOW_STATISTICS", "zc");
            TokenIdentifierList.Add("SHOWCONTIG", "zd");
            TokenIdentifierList.Add("SHOWPLAN_ALL", "ze");
            TokenIdentifierList.Add("SHOWPLAN_TEXT", "zf");
            TokenIdentifierList.Add("SHRINKDATABASE", "zg");
            TokenIdentifierList.Add("SHRINKFILE", "zh");
            TokenIdentifierList.Add("SHUTDOWN", "zi");
            TokenIdentifierList.Add("SIMPLE", "zj");
            TokenIdentifierList.Add("SORT_IN_TEMPDB", "zk");
            TokenIdentifierList.Add("SPATIAL", "zl");
            TokenIdentifierList.Add("SQLPERF", "zm");
            TokenIdentifierList.Add("STATISTICS_NORECOMPUTE", "zn");
            TokenIdentifierList.Add("STATUS", "zo");
            TokenIdentifierList.Add("TABLESAMPLE", "zp");
            TokenIdentifierList.Add("TABLOCK", "zq");
            TokenIdentifierList.Add("TABLOCKX", "zr");
            TokenIdentifierList.Add("TAKE", "zs");
            TokenIdentifierList.Add("TAPE", "zt");
            TokenIdentifierList.Add("TEXTSIZE", "zu");
            // THEN takes "@@", the only code in the table with no letter or digit. No entry uses
            // "zv", the slot it sits between.
            TokenIdentifierList.Add("THEN", "@@");
            TokenIdentifierList.Add("TIME", "zw");
            TokenIdentifierList.Add("TO", "zx");
            TokenIdentifierList.Add("TRACEOFF", "zy");
            TokenIdentifierList.Add("TRACEON", "zz");
            // TRACESTATUS starts the digit part of the "z" prefix, followed by upper-case "zA" to
            // "zK".
            TokenIdentifierList.Add("TRACESTATUS", "z0");
            TokenIdentifierList.Add("TRACKING", "z1");
            TokenIdentifierList.Add("TRY", "z2");
            TokenIdentifierList.Add("TSEQUAL", "z3");
            TokenIdentifierList.Add("UNCOMMITTED", "z4");
            TokenIdentifierList.Add("UNION", "z5");
            TokenIdentifierList.Add("UNIQUE", "z6");
            TokenIdentifierList.Add("UPDATETEXT", "z7");
            TokenIdentifierList.Add("UPDATEUSAGE", "z8");
            TokenIdentifierList.Add("UPDLOCK", "z9");
            TokenIdentifierList.Add("USEROPTIONS", "zA");
            TokenIdentifierList.Add("USING", "zB");
            TokenIdentifierList.Add("VALID_XML", "zC");
            TokenIdentifierList.Add("VALUES", "zD");
            TokenIdentifierList.Add("VARYING", "zE");
            TokenIdentifierList.Add("WELL_FORMED_XML", "zF");
            TokenIdentifierList.Add("WHEN", "zG");
            TokenIdentifierList.Add("WHILE", "zH");
            TokenIdentifierList.Add("WRITETEXT", "zI");
            TokenIdentifierList.Add("XACT_ABORT", "zJ");
            TokenIdentifierList.Add("XLOCK", "zK");
            // From here most codes are built from letters of the keyword itself (ADD gives "AD",
            // ALTER gives "AL") rather than from a running sequence. Keys and codes are separate:
            // the keyword ASSEMBLY returns "AS", while the keyword AS returns "Yn".
            TokenIdentifierList.Add("ADD", "AD");
            TokenIdentifierList.Add("AGGREGATE", "AG");
            TokenIdentifierList.Add("ALTER", "AL");
            TokenIdentifierList.Add("APPLICATION", "AT");
            TokenIdentifierList.Add("APPLY", "AP");
            TokenIdentifierList.Add("ASSEMBLY", "AS");
            TokenIdentifierList.Add("ASYMMETRIC", "AY");
            TokenIdentifierList.Add("AUTHORIZATION", "AU");
            TokenIdentifierList.Add("BEGIN", "BG");
            TokenIdentifierList.Add("BINDING", "BI");
            TokenIdentifierList.Add("BROKER", "BR");
            TokenIdentifierList.Add("BY", "BY");
            TokenIdentifierList.Add("CATALOG", "CA");
            TokenIdentifierList.Add("CERTIFICATE", "CE");
            TokenIdentifierList.Add("CHECK", "CK");
            TokenIdentifierList.Add("COLLECTION", "CL");
            TokenIdentifierList.Add("COLUMN", "CO");
            TokenIdentifierList.Add("COMMIT", "CM");
            TokenIdentifierList.Add("CONSTRAINT", "CN");
            TokenIdentifierList.Add("CONTRACT", "CT");
            TokenIdentifierList.Add("CREATE", "CR");
            TokenIdentifierList.Add("CROSS", "CS");
            TokenIdentifierList.Add("DATABASE", "DB");
            TokenIdentifierList.Add("DBCC", "DX");
            TokenIdentifierList.Add("DECLARE", "DC");
            TokenIdentifierList.Add("DEFAULT", "DF");
            TokenIdentifierList.Add("DELETE", "DE");
            TokenIdentifierList.Add("DENY", "DY");
            TokenIdentifierList.Add("DISABLE", "DS");
            TokenIdentifierList.Add("DROP", "DR");
            TokenIdentifierList.Add("ENABLE", "EA");
            TokenIdentifierList.Add("END", "EN");
            TokenIdentifierList.Add("EVENT", "EV");
            // EXEC and EXECUTE share "EX", so both spellings produce the same code.
            TokenIdentifierList.Add("EXEC", "EX");
            TokenIdentifierList.Add("EXECUTE", "EX");
            TokenIdentifierList.Add("FROM", "FR");
            // FULL, LEFT and RIGHT all map to "JX", and INNER and OUTER both map to "JS", so a
            // join qualifier reduces to one of two codes. JOIN itself has its own code, "JO".
            TokenIdentifierList.Add("FULL", "JX");
            TokenIdentifierList.Add("FULLTEXT", "FT");
            TokenIdentifierList.Add("FUNCTION", "FN");
            TokenIdentifierList.Add("GRANT", "GT");
            TokenIdentifierList.Add("GROUP", "GR");
            TokenIdentifierList.Add("HAVING", "HA");
            TokenIdentifierList.Add("INDEX", "IX");
            TokenIdentifierList.Add("INNER", "JS");
            TokenIdentifierList.Add("INSERT", "IN");
            TokenIdentifierList.Add("INTO", "IT");
            TokenIdentifierList.Add("IS", "IS");
            TokenIdentifierList.Add("ISOLATION", "IL");
            TokenIdentifierList.Add("JOIN", "JO");
            TokenIdentifierList.Add("KEY", "KE");
            TokenIdentifierList.Add("LEFT", "JX");
            TokenIdentifierList.Add("LEVEL", "LV");
            TokenIdentifierList.Add("MESSAGE", "MS");
            TokenIdentifierList.Add("NOCHECK", "NK");
            TokenIdentifierList.Add("NOTIFICATION", "NT");
            TokenIdentifierList.Add("OBJECT", "OB");
            TokenIdentifierList.Add("OF", "OF");
            TokenIdentifierList.Add("ON", "ON");
            TokenIdentifierList.Add("OPTION", "OT");
            TokenIdentifierList.Add("ORDER", "OR");
            TokenIdentifierList.Add("OUTER", "JS");
            TokenIdentifierList.Add("PARTITION", "PA");
            TokenIdentifierList.Add("PERCENT", "PC");
            TokenIdentifierList.Add("PRIORITY", "PI");
            // PROC and PROCEDURE share "PR", and TRAN and TRANSACTION below share "TC"; each short
            // form gives the same result as its long form.
            TokenIdentifierList.Add("PROC", "PR");
            TokenIdentifierList.Add("PROCEDURE", "PR");
            TokenIdentifierList.Add("QUEUE", "QU");
            TokenIdentifierList.Add("REFERENCES", "RE");
            TokenIdentifierList.Add("REMOTE", "RM");
            TokenIdentifierList.Add("REVOKE", "RV");
            TokenIdentifierList.Add("RIGHT", "JX");
            TokenIdentifierList.Add("ROLE", "RO");
            TokenIdentifierList.Add("ROLLBACK", "RB");
            TokenIdentifierList.Add("ROUTE", "RT");
            TokenIdentifierList.Add("RULE", "RU");
            TokenIdentifierList.Add("SCHEMA", "SC");
            TokenIdentifierList.Add("SELECT", "SE");
            TokenIdentifierList.Add("SERVICE", "SV");
            TokenIdentifierList.Add("SET", "ST");
            TokenIdentifierList.Add("STATISTICS", "SS");
            TokenIdentifierList.Add("STOPLIST", "SL");
            TokenIdentifierList.Add("SYMMETRIC", "SM");
            TokenIdentifierList.Add("SYNONYM", "SN");
            TokenIdentifierList.Add("TABLE", "TB");
            TokenIdentifierList.Add("TOP", "TP");
            TokenIdentifierList.Add("TRAN", "TC");
            TokenIdentifierList.Add("TRANSACTION", "TC");
            TokenIdentifierList.Add("TRIGGER", "TR");
            TokenIdentifierList.Add("TRUNCATE", "TK");
            TokenIdentifierList.Add("TYPE", "TY");
            TokenIdentifierList.Add("UPDATE", "UP");
            TokenIdentifierList.Add("USE", "US");
            TokenIdentifierList.Add("USER", "UR");
            TokenIdentifierList.Add("VIEW", "VW");
            TokenIdentifierList.Add("WAITFOR", "WF");
            TokenIdentifierList.Add("WHERE", "WH");
            TokenIdentifierList.Add("WITH", "WI");
            TokenIdentifierList.Add("XML", "XM");
            // The remaining entries are longer option and clause words. Some of their codes repeat
            // earlier ones: RESUME shares "RU" with RULE, and APPEND shares "AP" with APPLY.
            TokenIdentifierList.Add("PASSWORD", "PW");
            TokenIdentifierList.Add("DEFAULT_SCHEMA", "D_");
            TokenIdentifierList.Add("CONVERSATION", "CV");
            TokenIdentifierList.Add("CONTRACT_NAME", "C_");
            TokenIdentifierList.Add("LOCAL_SERVICE_NAME", "LN");
            TokenIdentifierList.Add("REMOTE_SERVICE_NAME", "RS");
            TokenIdentifierList.Add("PRIORITY_LEVEL", "PL");
            TokenIdentifierList.Add("SENT", "S_");
            TokenIdentifierList.Add("SECRET", "SR");
            TokenIdentifierList.Add("ENCRYPTION", "EC");
            TokenIdentifierList.Add("ALGORITHM", "AR");
            TokenIdentifierList.Add("VALIDATION", "VD");
            TokenIdentifierList.Add("FAN_IN", "FI");
            TokenIdentifierList.Add("FILEGROUP", "FG");
            // PATH maps to lower-case "p9" and PROPERTY to "P9". As values these are different
            // strings, so the two keywords stay distinguishable.
            TokenIdentifierList.Add("PATH", "p9");
            TokenIdentifierList.Add("ACCENT_SENSITIVITY", "A_");
            TokenIdentifierList.Add("CHANGE_TRACKING", "CH");
            TokenIdentifierList.Add("START", "S5");
            TokenIdentifierList.Add("INCREMENTAL", "IM");
            TokenIdentifierList.Add("POPULATION", "PP");
            TokenIdentifierList.Add("STOP", "SP");
            TokenIdentifierList.Add("PAUSE", "PZ");
            TokenIdentifierList.Add("RESUME", "RU");
            TokenIdentifierList.Add("SYSTEM", "SY");
            TokenIdentifierList.Add("INCLUDE", "IC");
            TokenIdentifierList.Add("FILESTREAM_ON", "FO");
            TokenIdentifierList.Add("DROP_EXISTING", "DT");
            TokenIdentifierList.Add("PARTITIONS", "PS");
            TokenIdentifierList.Add("GEOMETRY_GRID", "G1");
            TokenIdentifierList.Add("BOUNDING_BOX", "BB");
            TokenIdentifierList.Add("GEOGRAPHY_GRID", "G2");
            TokenIdentifierList.Add("RANGE", "RG");
            TokenIdentifierList.Add("SPLIT", "SI");
            TokenIdentifierList.Add("SCHEME", "S1");
            TokenIdentifierList.Add("USED", "UD");
            TokenIdentifierList.Add("INPUT", "IP");
            TokenIdentifierList.Add("RETENTION", "RN");
            TokenIdentifierList.Add("ANONYMOUS", "A2");
            TokenIdentifierList.Add("RESOURCE", "R1");
            TokenIdentifierList.Add("POOL", "P1");
            TokenIdentifierList.Add("SERVICE_NAME", "S3");
            TokenIdentifierList.Add("BROKER_INSTANCE", "BK");
            TokenIdentifierList.Add("LIFETIME", "L4");
            TokenIdentifierList.Add("ADDRESS", "A3");
            TokenIdentifierList.Add("MIRROR_ADDRESS", "M_");
            TokenIdentifierList.Add("TRANSFER", "TX");
            TokenIdentifierList.Add("FULLSCAN", "FX");
            TokenIdentifierList.Add("SAMPLE", "S2");
            TokenIdentifierList.Add("SERVER", "S9");
            TokenIdentifierList.Add("NORECOMPUTE", "NR");
            TokenIdentifierList.Add("TEXTIMAGE_ON", "T_");
            TokenIdentifierList.Add("APPEND", "AP");
            TokenIdentifierList.Add("AFTER", "AF");
            TokenIdentifierList.Add("INSTEAD", "I1");
            TokenIdentifierList.Add("LOGON", "L1");
            TokenIdentifierList.Add("VIEW_METADATA", "VM");
            TokenIdentifierList.Add("WITHOUT", "W6");
            TokenIdentifierList.Add("MANUAL", "ML");
            TokenIdentifierList.Add("AUTO", "A9");
            TokenIdentifierList.Add("VALUE", "V9");
            TokenIdentifierList.Add("PROPERTY", "P9");
            TokenIdentifierList.Add("MATCHED", "MX");
            TokenIdentifierList.Add("SOURCE", "SZ");
            TokenIdentifierList.Add("TARGET", "TZ");
            // Database state and access words from OFFLINE to READ_WRITE all collapse to "RZ".
            // READ_ONLY is a separate key from READONLY because of the underscore, so it gets "RZ"
            // rather than "RO".
            TokenIdentifierList.Add("OFFLINE", "RZ");
            TokenIdentifierList.Add("EMERGENCY", "RZ");
            TokenIdentifierList.Add("SINGLE_USER", "RZ");
            TokenIdentifierList.Add("RESTRICTED_USER", "RZ");
            TokenIdentifierList.Add("MULTI_USER", "RZ");
            TokenIdentifierList.Add("READ_ONLY", "RZ");
            TokenIdentifierList.Add("READ_WRITE", "RZ");
        }

        /// <summary>
        /// Returns the two-character code for one token, and the order of the checks decides ties.
        /// Variable, Value and Punctuation word types win outright, even when the text spells a
        /// keyword. Any other word type is then looked up in the table by its text. An Operator
        /// token whose text is not a key gets "OP", and everything else gets "ID". Example: a token
        /// of a word type other than these three with text "select" gives "SE". The same text on a
        /// Value token gives "VL". Text "MyTable" on a non-operator token falls through to "ID".
        /// </summary>
        public static string GetRegexToken(TokenStorage token)
        {
            // Rejects a null token before WordType or Text is read; the exception names the
            // parameter "token".
            if (token == null)
            {
                throw new ArgumentNullException("token");
            }

            // Only three word types have their own cases. Operator and every other word type go to
            // the default branch, where keyword text takes precedence over the type.
            switch (token.WordType)
            {
                case TokenWordType.Variable:
                    return "VR";
                case TokenWordType.Value:
                    return "VL";
                case TokenWordType.Punctuation:
                    return "PU";
                default:
                    // Receives the code when the lookup succeeds; on a miss TryGetValue leaves it
                    // null and it is not used.
                    string identifier;
                    // Matches token.Text exactly as stored, apart from letter case, so text
                    // carrying surrounding whitespace or brackets, such as "[SELECT]", is not a
                    // key and falls through to the type checks. A null Text makes TryGetValue
                    // throw ArgumentNullException.
                    if (TokenIdentifierList.TryGetValue(token.Text, out identifier))
                    {
                        return identifier;
                    }
                    // This test runs only after the lookup misses, so an Operator token whose text
                    // is a table key returns that keyword code instead of "OP".
                    if (token.WordType == TokenWordType.Operator)
                    {
                        return "OP";
                    }
                    // Fallback for any remaining word type whose text is not in the table, such as
                    // an object or column name; all such tokens share "ID".
                    return "ID";
            }
        }
    }
}
