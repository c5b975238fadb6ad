/*
 * Keeps one shared, case-insensitive table that maps SQL keyword text to BuiltInKeyword records.
 * Each record holds a token category, an HTML-style description and an ordered list of parameter
 * labels. The private constructor fills the table once through _initialiseDefaults while the
 * static InstanceStore field is initialised, so callers reach it only through Instance.
 * GetBuiltInKeyword and IsBuiltInKeyword look a word up by its exact text, ignoring letter case,
 * and Keywords exposes the stored key set. The shown code never removes or replaces an entry after
 * construction, so later calls only read the table.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.Categorization
{
	/// <summary>
	/// Case-insensitive lookup of the built in keywords known to the editor.
	/// </summary>
	public sealed class BuiltInKeywordIdentifier
	{
		#region Singleton for internal use

		/// <summary>
		/// Monitor object taken by the Instance getter. It guards only the read of InstanceStore,
		/// not the construction: the runtime builds the instance during type initialisation, before
		/// any getter body can run. No other shown member locks on it.
		/// </summary>
		private static readonly object LockObject = new object();
		/// <summary>
		/// Created by a static field initialiser, so the private constructor and the whole table
		/// load run once, when the type is first initialised. If the load threw, for example
		/// because _keywordList.Add met a repeated key, the runtime would wrap the error in a
		/// TypeInitializationException. Later uses of the type would then fail with that same
		/// exception rather than retry the load.
		/// </summary>
		private static readonly BuiltInKeywordIdentifier InstanceStore = new BuiltInKeywordIdentifier();
		/// <summary>
		/// This is the internal instance of the current object.
		/// </summary>
		public static BuiltInKeywordIdentifier Instance
		{
			// Returns the one instance. Callers never construct this class themselves, because the
			// only constructor is private.
			get
			{
				// The lock is taken and released around a read of a readonly field that type
				// initialisation has already set. Every caller therefore receives the same object,
				// whichever thread asks first.
				lock (LockObject)
				{
					// The reference is returned while the lock is held. Lookups made on it
					// afterwards run outside the lock.
					return InstanceStore;
				}
			}
		}

		#endregion

		#region Variables (1)

		/// <summary>
		/// Maps keyword text to its record. StringComparer.OrdinalIgnoreCase compares character
		/// codes after case folding, with no culture rules, so "getdate", "GetDate" and "GETDATE"
		/// all reach the entry added as "GETDATE", and "CERT_ID" finds "Cert_ID". The same comparer
		/// makes Add reject two names that differ only in case, so adding "cert_id" as well would
		/// throw. Whitespace is compared exactly: "HASH GROUP" with one space matches, "HASH
		/// GROUP" with two spaces does not.
		/// </summary>
		private readonly Dictionary<string, BuiltInKeyword> _keywordList = new Dictionary<string, BuiltInKeyword>(
			StringComparer.OrdinalIgnoreCase);

		#endregion Variables

		#region Constructors (1)

		/// <summary>
		/// Private, so InstanceStore is the only instance there can be. The table is fully loaded
		/// here before any code can reach the object through Instance.
		/// </summary>
		private BuiltInKeywordIdentifier()
		{
			// Loads the whole table synchronously, before the constructor returns. Nothing is
			// added lazily afterwards, so any caller that gets the instance sees every entry.
			_initialiseDefaults();
		}
		#endregion Constructors

		#region Methods (4)

		// Public Methods (3) 

		public BuiltInKeyword GetBuiltInKeyword(string value)
		{
			// Null is rejected up front with the parameter name "value". An empty string passes
			// this check and simply yields null, because no stored name is empty.
			if (value == null)
			{
				// Throws before the lookup, so a null never reaches TryGetValue on the dictionary.
				throw new ArgumentNullException("value");
			}
			// Receives the stored record when TryGetValue finds the key. It stays null when the
			// key is missing.
			BuiltInKeyword bi;
			// Returns the stored record itself, not a copy. Setting PlainDescription or editing
			// Parameters on the result changes what every later caller sees. Unknown text gives
			// null rather than an exception: "getdate" returns the GETDATE record, while
			// "NOTAKEYWORD" returns null.
			return _keywordList.TryGetValue(value, out bi) ? bi : null;
		}

		/// <summary>
		/// Runs the same case-insensitive test as GetBuiltInKeyword without fetching the record.
		/// Because the table never stores a null value, IsBuiltInKeyword(x) is true exactly when
		/// GetBuiltInKeyword(x) is non-null.
		/// </summary>
		public bool IsBuiltInKeyword(string value)
		{
			// Same null rule as GetBuiltInKeyword, so the two methods accept and reject the same
			// inputs.
			if (value == null)
			{
				throw new ArgumentNullException("value");
			}
			// Compares the whole string only. "FAST" is found, but "FAS" or "FASTER" are not,
			// because the lookup never matches on prefixes.
			return _keywordList.ContainsKey(value);
		}
		/// <summary>
		/// Exposes the dictionary's live key collection, typed as IEnumerable&lt;string&gt;. Keys
		/// keep the spelling they were added with ("Cert_ID", "fn_virtualfilestats") and are not
		/// case-normalised. Dictionary promises no order, so callers that need a sorted list must
		/// sort it themselves. The collection is a view, not a snapshot, but the shown code does
		/// not change the table once construction ends.
		/// </summary>
		public IEnumerable<string> Keywords { get { return _keywordList.Keys; } }



		// Private Methods (1) 

		[SuppressMessage("Microsoft.Maintainability", "CA1505:AvoidUnmaintainableCode", 
			Justification = "Static data setup")]
		private void _initialiseDefaults()
		{
			// Loads five categories in six runs: @@ system variables, lock hints, query options,
			// built-in functions, DBCC keywords, then more built-in functions. Each entry follows
			// the same steps: create the record with its name and category, set PlainDescription,
			// add any parameter labels in call order, then Add it keyed by Name. The single local
			// bi is reused, so the new assignment must come first in each entry. If it were left
			// out, the next steps would overwrite the previous record and Add would throw on the
			// repeated name.
			var bi = new BuiltInKeyword("@@CONNECTIONS", TokenWordType.SystemVariable);
			// Descriptions start with the keyword or its call signature, then a literal <br/> tag,
			// then the prose. The tag is stored as plain text in the string; nothing in this class
			// renders it or strips it out.
			bi.PlainDescription = "@@CONNECTIONS<br/>Returns the number of attempted connections, either successful or unsuccessful since SQL Server was last started.";
			// Keys on bi.Name rather than a second copy of the literal, so the key and the
			// record's Name always hold the same string.
			_keywordList.Add(bi.Name, bi);
			// System variables get no Parameters, so their list stays the empty List the
			// BuiltInKeyword constructor creates (Count 0). A caller listing parameters for them
			// finds nothing to show.
			bi = new BuiltInKeyword("@@CPU_BUSY", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@CPU_BUSY<br/>Returns the time that SQL Server has spent working since it was last started. Result is in CPU time increments, or 'ticks', and is cumulative for all CPUs, so it may exceed the actual elapsed time. Multiply by @@TIMETICKS to convert to microseconds.";
			_keywordList.Add(bi.Name, bi);
			// The key includes the @@ prefix. A caller must pass "@@cursor_rows" whole; looking up
			// "CURSOR_ROWS" alone returns null.
			bi = new BuiltInKeyword("@@CURSOR_ROWS", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@CURSOR_ROWS<br/>Returns the number of qualifying rows currently in the last cursor opened on the connection. To improve performance, Microsoft SQL Server can populate large keyset and static cursors asynchronously. @@CURSOR_ROWS can be called to determine that the number of the rows that qualify for a cursor are retrieved at the time @@CURSOR_ROWS is called.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@DATEFIRST", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@DATEFIRST<br/>Returns the current value, for a session, of SET DATEFIRST.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@DBTS", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@DBTS<br/>Returns the value of the current timestamp data type for the current database. This timestamp is guaranteed to be unique in the database.";
			_keywordList.Add(bi.Name, bi);
			// "@@ERROR" and the function names ERROR_NUMBER, ERROR_MESSAGE and the rest are
			// separate keys. A lookup for one never returns another, because keys match only as
			// whole strings.
			bi = new BuiltInKeyword("@@ERROR", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@ERROR<br/>Returns the error number for the last Transact-SQL statement executed.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@FETCH_STATUS", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@FETCH_STATUS<br/>Returns the status of the last cursor FETCH statement issued against any cursor currently opened by the connection.";
			_keywordList.Add(bi.Name, bi);
			// "@@IDENTITY" is a different key from the IDENTITY function added later. The @@
			// prefix keeps them distinct, so both Adds succeed and each lookup returns its own
			// category.
			bi = new BuiltInKeyword("@@IDENTITY", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@IDENTITY<br/>Returns the last-inserted identity value for the current connection.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@IDLE", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@IDLE<br/>Returns the time that SQL Server has been idle since it was last started. The result is in CPU time increments, or 'ticks', and is cumulative for all CPUs, so it may exceed the actual elapsed time. Multiply by @@TIMETICKS to convert to microseconds.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@IO_BUSY", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@IO_BUSY<br/>Returns the time that SQL Server has spent performing input and output operations since SQL Server was last started. The result is in CPU time increments ('ticks'), and is cumulative for all CPUs, so it may exceed the actual elapsed time. Multiply by @@TIMETICKS to convert to microseconds.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@LANGID", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@LANGID<br/>Returns the local language identifier (ID) of the language that is currently being used.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@LANGUAGE", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@LANGUAGE<br/>Returns the name of the language currently being used.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@LOCK_TIMEOUT", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@LOCK_TIMEOUT<br/>Returns the current lock time-out setting in milliseconds for the current session.";
			_keywordList.Add(bi.Name, bi);
			// Names with inner underscores, such as "@@MAX_CONNECTIONS", are matched character for
			// character. "@@MAXCONNECTIONS" without the underscore returns null.
			bi = new BuiltInKeyword("@@MAX_CONNECTIONS", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@MAX_CONNECTIONS<br/>Returns the maximum number of simultaneous user connections allowed on an instance of SQL Server. The number returned is not necessarily the number currently configured.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@MAX_PRECISION", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@MAX_PRECISION<br/>Returns the precision level used by decimal and numeric data types as currently set in the server.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@NESTLEVEL", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@NESTLEVEL<br/>Returns the nesting level of the current stored procedure execution (initially 0) on the local server.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@OPTIONS", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@OPTIONS<br/>Returns information about the current SET options.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@PACK_RECEIVED", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@PACK_RECEIVED<br/>Returns the number of input packets read from the network by SQL Server since it was last started.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@PACK_SENT", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@PACK_SENT<br/>Returns the number of output packets written to the network by SQL Server since it was last started.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@PACKET_ERRORS", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@PACKET_ERRORS<br/>Returns the number of network packet errors that have occurred on SQL Server connections since SQL Server was last started.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@PROCID", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@PROCID<br/>Returns the object identifier (ID) of the current Transact-SQL module. A Transact-SQL module can be a stored procedure, user-defined function, or trigger. @@PROCID cannot be specified in CLR modules or the in-process data access provider.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@REMSERVER", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@REMSERVER<br/>Returns the name of the remote SQL Server database server as it appears in the login record.";
			_keywordList.Add(bi.Name, bi);
			// Descriptions that mention other keywords, such as this one pointing to ROWCOUNT_BIG,
			// are plain text only. No link between records is built, so renaming one entry does
			// not update the text in the others.
			bi = new BuiltInKeyword("@@ROWCOUNT", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@ROWCOUNT<br/>Returns the number of rows affected by the last statement. If the number of rows is more than 2 billion, use ROWCOUNT_BIG .";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@SERVERNAME", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@SERVERNAME<br/>Returns the name of the local server that is running SQL Server.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@SERVICENAME", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@SERVICENAME<br/>Returns the name of the registry key under which SQL Server is running. @@SERVICENAME returns 'MSSQLSERVER' if the current instance is the default instance; this function returns the instance name if the current instance is a named instance.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@SPID", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@SPID<br/>Returns the session ID of the current user process.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@TEXTSIZE", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@TEXTSIZE<br/>Returns the current value of the TEXTSIZE option.";
			_keywordList.Add(bi.Name, bi);
			// Other descriptions in this run refer to @@TIMETICKS only inside their text. The
			// value of this entry has no effect on theirs.
			bi = new BuiltInKeyword("@@TIMETICKS", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@TIMETICKS<br/>Returns the number of microseconds per tick.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@TOTAL_ERRORS", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@TOTAL_ERRORS<br/>Returns the number of disk write errors encountered by SQL Server since SQL Server last started.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@TOTAL_READ", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@TOTAL_READ<br/>Returns the number of disk reads, not cache reads, by SQL Server since SQL Server was last started.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@TOTAL_WRITE", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@TOTAL_WRITE<br/>Returns the number of disk writes by SQL Server since SQL Server was last started.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@TRANCOUNT", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@TRANCOUNT<br/>Returns the number of active transactions for the current connection.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("@@VERSION", TokenWordType.SystemVariable);
			bi.PlainDescription = "@@VERSION<br/>Returns version, processor architecture, build date, and operating system for the current installation of SQL Server.";
			// Last system variable. At this point the table holds 33 entries, all with
			// TokenWordType.SystemVariable and empty Parameters.
			_keywordList.Add(bi.Name, bi);

			// Lock hints start here: 22 one-word entries typed LockHint. None of them adds
			// Parameters, even where the description shows an argument list.
			bi = new BuiltInKeyword("NOEXPAND", TokenWordType.LockHint);
			bi.PlainDescription = "NOEXPAND<br/>Specifies that any indexed views are not expanded to access underlying tables when the query optimizer processes the query. The query optimizer treats the view like a table with clustered index. NOEXPAND applies only to indexed views.";
			_keywordList.Add(bi.Name, bi);
			// INDEX is stored once, as a lock hint. Its description shows "( index_val [ ,... n ]
			// )", but no Parameters are added, so its list is empty. Because names are unique in
			// the table, the same word cannot also be registered under another category; a later
			// Add of "index" with any type would throw.
			bi = new BuiltInKeyword("INDEX", TokenWordType.LockHint);
			bi.PlainDescription = "INDEX ( index_val [ ,... n ] )<br/>Specifies the name or ID of the indexes to be used by the query optimizer when it processes the statement. Only one index hint per table can be specified. If a clustered index exists, INDEX(0) forces a clustered index scan and INDEX(1) forces a clustered index scan or seek. If no clustered index exists, INDEX(0) forces a table scan and INDEX(1) is interpreted as an error.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("KEEPIDENTITY", TokenWordType.LockHint);
			bi.PlainDescription = "KEEPIDENTITY<br/>Is applicable only in an INSERT statement when the BULK option is used with OPENROWSET. Specifies that identity value or values in the imported data file are to be used for the identity column. If KEEPIDENTITY is not specified, the identity values for this column are verified but not imported and the query optimizer automatically assigns unique values based on the seed and increment values specified during table creation.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("KEEPDEFAULTS", TokenWordType.LockHint);
			bi.PlainDescription = "KEEPDEFAULTS<br/>Is applicable only in an INSERT statement when the BULK option is used with OPENROWSET. Specifies to insert a table column's default value, if any, instead of NULL when the data record lacks a value for the column.";
			_keywordList.Add(bi.Name, bi);
			// FASTFIRSTROW and the option FAST are separate keys. A lookup compares the whole
			// string, so each word finds only its own record and category.
			bi = new BuiltInKeyword("FASTFIRSTROW", TokenWordType.LockHint);
			bi.PlainDescription = "FASTFIRSTROW<br/>Is equivalent to OPTION (FAST 1).";
			_keywordList.Add(bi.Name, bi);
			// HOLDLOCK and SERIALIZABLE describe each other in their text, but they are two
			// independent records. Changing one description leaves the other as it is.
			bi = new BuiltInKeyword("HOLDLOCK", TokenWordType.LockHint);
			bi.PlainDescription = "HOLDLOCK<br/>Is equivalent to SERIALIZABLE.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("IGNORE_CONSTRAINTS", TokenWordType.LockHint);
			bi.PlainDescription = "IGNORE_CONSTRAINTS<br/>Is applicable only in an INSERT statement when the BULK option is used with OPENROWSET. Specifies that any constrains on the table are ignored by the bulk-import operation. By default, INSERT checks CHECK constraints, when IGNORE_CONSTRAINTS is specified for a bulk-import operation; INSERT must ignore CHECK constraints on a target table. For information about these constraints, see CHECK Constraints. Note that only CHECK constraints can be disabled; you cannot disable UNIQUE, PRIMARY KEY, FOREIGN KEY, or NOT NULL constraints.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("IGNORE_TRIGGERS", TokenWordType.LockHint);
			bi.PlainDescription = "IGNORE_TRIGGERS<br/>Is applicable only in an INSERT statement when the BULK option is used with OPENROWSET. Specifies that any triggers defined on the table are ignored by the bulk-import operation. By default, INSERT applies triggers.";
			_keywordList.Add(bi.Name, bi);
			// NOLOCK and READUNCOMMITTED are both stored as LockHint. The text equating them is
			// not used by the code, so each must be kept up to date on its own.
			bi = new BuiltInKeyword("NOLOCK", TokenWordType.LockHint);
			bi.PlainDescription = "NOLOCK<br/>Is equivalent to READUNCOMMITTED.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("NOWAIT", TokenWordType.LockHint);
			bi.PlainDescription = "NOWAIT<br/>Instructs the SQL Server 2005 Database Engine to return a message as soon as a lock is encountered on the table. NOWAIT is equivalent to specifying SET LOCK_TIMEOUT 0 for a specific table.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("PAGLOCK", TokenWordType.LockHint);
			bi.PlainDescription = "PAGLOCK<br/>Takes page locks either where individual locks are ordinarily taken on rows or keys, or where a single table lock is ordinarily taken. By default, uses the lock mode appropriate for the operation. When specified in transactions operating at the SNAPSHOT isolation level, page locks are not taken unless PAGLOCK is combined with other table hints that require locks, such as UPDLOCK and HOLDLOCK.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("READCOMMITTED", TokenWordType.LockHint);
			bi.PlainDescription = "READCOMMITTED<br/>Specifies that read operations comply with the rules for the READ COMMITTED isolation level by using either locking or row versioning. If the database option READ_COMITTED_SNAPSHOT is OFF, the Database Engine acquires shared locks as data is read and releases those locks when the read operation is completed. If the database option READ_COMMITTED_SNAPSHOT is ON, the Database Engine does not acquire locks and uses row versioning.";
			_keywordList.Add(bi.Name, bi);
			// READCOMMITTEDLOCK shares the prefix of READCOMMITTED, but whole-string matching
			// keeps them apart: "readcommitted" returns the shorter entry, and "readcommittedlock"
			// returns this one.
			bi = new BuiltInKeyword("READCOMMITTEDLOCK", TokenWordType.LockHint);
			bi.PlainDescription = "READCOMMITTEDLOCK<br/>Specifies that read operations comply with the rules for the READ COMMITTED isolation level by using locking. The Database Engine acquires shared locks as data is read and releases those locks when the read operation is completed, regardless of the setting of the READ_COMMITTED_SNAPSHOT database option.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("READPAST", TokenWordType.LockHint);
			bi.PlainDescription = "READPAST<br/>Specifies that the Database Engine not read rows that are locked by other transactions. Under most circumstances, the same is true for pages. The Database Engine skips past the rows or pages instead of blocking the current transaction until the locks are released. READPAST can only be specified in transactions operating at the READ COMMITTED or REPEATABLE READ isolation levels. When specified in transactions operating at the SNAPSHOT isolation level, READPAST must be combined with other table hints that require locks, such as UPDLOCK and HOLDLOCK. When READPAST is specified both row-level and page-level locks are skipped. READPAST can be specified for any table referenced in an UPDATE or DELETE statement, and any table referenced in a FROM clause. When specified in an UPDATE statement, READPAST is applied only when reading data to identify which records to update, regardless of where in the statement it is specified. READPAST cannot be specified for tables in the INTO clause of an INSERT statement.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("READUNCOMMITTED", TokenWordType.LockHint);
			bi.PlainDescription = "READUNCOMMITTED<br/>Specifies that dirty reads are allowed. No shared locks are issued to prevent other transactions from modifying data read by the current transaction, and exclusive locks set by other transactions do not block the current transaction from reading the locked data. Allowing dirty reads can cause higher concurrency, but at the cost of reading data modifications that then are rolled back by other transactions. This may generate errors for your transaction, or present users with data that was never committed.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("REPEATABLEREAD", TokenWordType.LockHint);
			bi.PlainDescription = "REPEATABLEREAD<br/>Specifies that a scan is performed with the same locking semantics as a transaction running at REPEATABLE READ isolation level.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ROWLOCK", TokenWordType.LockHint);
			bi.PlainDescription = "ROWLOCK<br/>Specifies that row locks are taken when page or table locks are ordinarily taken. When specified in transactions operating at the SNAPSHOT isolation level, row locks are not taken unless ROWLOCK is combined with other table hints that require locks, such as UPDLOCK and HOLDLOCK.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SERIALIZABLE", TokenWordType.LockHint);
			bi.PlainDescription = "SERIALIZABLE<br/>Is equivalent to HOLDLOCK. Makes shared locks more restrictive by holding them until a transaction is completed, instead of releasing the shared lock as soon as the required table or data page is no longer needed, whether the transaction has been completed or not. The scan is performed with the same semantics as a transaction running at the SERIALIZABLE isolation level.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("TABLOCK", TokenWordType.LockHint);
			bi.PlainDescription = "TABLOCK<br/>Specifies that a shared lock is taken on the table held until the end-of-statement. If HOLDLOCK is also specified, the shared table lock is held until the end of the transaction.";
			_keywordList.Add(bi.Name, bi);
			// TABLOCKX is found only by its full name. Text that ends at "TABLOCK" returns the
			// TABLOCK record instead, so a caller's word splitting decides which of the two is
			// reported.
			bi = new BuiltInKeyword("TABLOCKX", TokenWordType.LockHint);
			bi.PlainDescription = "TABLOCKX<br/>Specifies that an exclusive lock is taken on the table. If HOLDOCK is also specified, the lock is held until the transaction completes.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("UPDLOCK", TokenWordType.LockHint);
			bi.PlainDescription = "UPDLOCK<br/>Specifies that update locks are to be taken and held until the transaction completes.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("XLOCK", TokenWordType.LockHint);
			bi.PlainDescription = "XLOCK<br/>Specifies that exclusive locks are to be taken and held until the transaction completes. If specified with ROWLOCK, PAGLOCK, or TABLOCK, the exclusive locks apply to the appropriate level of granularity.";
			// Last lock hint. The table now holds 33 system variables plus 22 lock hints.
			_keywordList.Add(bi.Name, bi);

			// Query options start here: 21 entries typed Option, none with Parameters. Many names
			// hold two words joined by one space, so they match only when the caller passes the
			// words joined the same way. A caller that splits HASH and GROUP apart finds neither,
			// because no entry is named just HASH or GROUP.
			bi = new BuiltInKeyword("HASH GROUP", TokenWordType.Option);
			bi.PlainDescription = "HASH GROUP<br/>Specifies that aggregations described in the GROUP BY, DISTINCT, or COMPUTE clause of the query should use hashing.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ORDER GROUP", TokenWordType.Option);
			bi.PlainDescription = "ORDER GROUP<br/>Specifies that aggregations described in the GROUP BY, DISTINCT, or COMPUTE clause of the query should use ordering.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("MERGE UNION", TokenWordType.Option);
			bi.PlainDescription = "MERGE UNION<br/>Specifies that all UNION operations are performed by merging UNION sets. If more than one UNION hint is specified, the query optimizer selects the least expensive strategy from those hints specified.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("HASH UNION", TokenWordType.Option);
			bi.PlainDescription = "HASH UNION<br/>Specifies that all UNION operations are performed by hashing UNION sets. If more than one UNION hint is specified, the query optimizer selects the least expensive strategy from those hints specified.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("CONCAT UNION", TokenWordType.Option);
			bi.PlainDescription = "CONCAT UNION<br/>Specifies that all UNION operations are performed by concatenating UNION sets. If more than one UNION hint is specified, the query optimizer selects the least expensive strategy from those hints specified.";
			_keywordList.Add(bi.Name, bi);
			// "LOOP JOIN", "MERGE JOIN" and "HASH JOIN" are three keys that share the second word.
			// A caller must pass the full two-word text, since "JOIN" alone is not a key here.
			bi = new BuiltInKeyword("LOOP JOIN", TokenWordType.Option);
			bi.PlainDescription = "LOOP JOIN<br/>Specifies that all join operations are performed by LOOP JOIN in the whole query. If more than one join hint is specified, the optimizer selects the least expensive join strategy from the allowed ones.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("MERGE JOIN", TokenWordType.Option);
			bi.PlainDescription = "MERGE JOIN<br/>Specifies that all join operations are performed by MERGE JOIN in the whole query. If more than one join hint is specified, the optimizer selects the least expensive join strategy from the allowed ones.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("HASH JOIN", TokenWordType.Option);
			bi.PlainDescription = "HASH JOIN<br/>Specifies that all join operations are performed by HASH JOIN in the whole query. If more than one join hint is specified, the optimizer selects the least expensive join strategy from the allowed ones.";
			_keywordList.Add(bi.Name, bi);
			// FAST is a one-word option and also the start of FASTFIRSTROW. A lookup of "FAST"
			// finds this Option and a lookup of "FASTFIRSTROW" finds the lock hint, because there
			// is no prefix matching.
			bi = new BuiltInKeyword("FAST", TokenWordType.Option);
			bi.PlainDescription = "FAST number_rows<br/>Specifies that the query is optimized for fast retrieval of the first number_rows. This is a nonnegative integer. After the first number_rows are returned, the query continues execution and produces its full result set.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("FORCE ORDER", TokenWordType.Option);
			bi.PlainDescription = "FORCE ORDER<br/>Specifies that the join order indicated by the query syntax is preserved during query optimization.";
			_keywordList.Add(bi.Name, bi);
			// The description names an argument ("MAXDOP number"), but no Parameters are added.
			// Like every other option, it reports Count 0.
			bi = new BuiltInKeyword("MAXDOP", TokenWordType.Option);
			bi.PlainDescription = "MAXDOP number<br/>Overrides the max degree of parallelism configuration option of sp_configure only for the query specifying this option. All semantic rules used with the max degree of parallelism configuration option are applicable when you use the MAXDOP query hint.";
			_keywordList.Add(bi.Name, bi);
			// "OPTIMIZE FOR" is only matched as the two words with one space between them.
			// "OPTIMIZE" alone returns null.
			bi = new BuiltInKeyword("OPTIMIZE FOR", TokenWordType.Option);
			bi.PlainDescription = "OPTIMIZE FOR<br/>Instructs the query optimizer to use a particular value for a local variable when the query is compiled and optimized. The value is used only during query optimization, and not during query execution. OPTIMIZE FOR can counteract the parameter detection behavior of the optimizer or can be used when you create plan guides.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("PARAMETERIZATION SIMPLE ", TokenWordType.Option);
			bi.PlainDescription = "PARAMETERIZATION SIMPLE <br/>Specifies the parameterization rules that the SQL Server query optimizer applies to the query when it is compiled.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("PARAMETERIZATION FORCED", TokenWordType.Option);
			bi.PlainDescription = "PARAMETERIZATION FORCED<br/>Specifies the parameterization rules that the SQL Server query optimizer applies to the query when it is compiled.";
			_keywordList.Add(bi.Name, bi);
			// RECOMPILE is a single word, so it matches a plain one-word lookup, unlike the
			// two-word plan options that follow.
			bi = new BuiltInKeyword("RECOMPILE", TokenWordType.Option);
			bi.PlainDescription = "RECOMPILE<br/>Instructs the SQL Server Database Engine to discard the plan generated for the query after it executes, forcing the query optimizer to recompile a query plan the next time the same query is executed. Without specifying RECOMPILE, the Database Engine caches query plans and reuses them. When compiling query plans, the RECOMPILE query hint uses the current values of any local variables in the query and, if the query is inside a stored procedure, the current values passed to any parameters.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ROBUST PLAN", TokenWordType.Option);
			bi.PlainDescription = "ROBUST PLAN<br/>Forces the query optimizer to try a plan that works for the maximum potential row size, possibly at the expense of performance. When the query is processed, intermediate tables and operators may have to store and process rows that are wider than any one of the input rows. The rows may be so wide that, sometimes, the particular operator cannot process the row. If this occurs, the Database Engine produces an error during query execution. By using ROBUST PLAN, you instruct the query optimizer not to consider any query plans that may encounter this problem.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("KEEP PLAN", TokenWordType.Option);
			bi.PlainDescription = "KEEP PLAN<br/>Forces the query optimizer to relax the estimated recompile threshold for a query. The estimated recompile threshold is the point at which a query is automatically recompiled when the estimated number of indexed column changes have been made to a table by running UPDATE, DELETE, or INSERT statements. Specifying KEEP PLAN makes sure that a query will not be recompiled as frequently when there are multiple updates to a table.";
			_keywordList.Add(bi.Name, bi);
			// "KEEPFIXED PLAN" and "KEEP PLAN" differ in the first word, so neither key is a
			// prefix of the other in a way that matters. Both match only exactly, ignoring case.
			bi = new BuiltInKeyword("KEEPFIXED PLAN", TokenWordType.Option);
			bi.PlainDescription = "KEEPFIXED PLAN<br/>Forces the query optimizer not to recompile a query due to changes in statistics. Specifying KEEPFIXED PLAN makes sure that a query will be recompiled only if the schema of the underlying tables is changed or if sp_recompile is executed against those tables.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("EXPAND VIEWS", TokenWordType.Option);
			bi.PlainDescription = "EXPAND VIEWS<br/>Specifies that the indexed views are expanded and the query optimizer will not consider any indexed view as a substitute for any part of the query. A view is expanded when the view name is replaced by the view definition in the query text.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("MAXRECURSION", TokenWordType.Option);
			bi.PlainDescription = "MAXRECURSION number<br/>Specifies the maximum number of recursions allowed for this query. number is a nonnegative integer between 0 and 32767. When 0 is specified, no limit is applied. If this option is not specified, the default limit for the server is 100.";
			_keywordList.Add(bi.Name, bi);
			// Last option. The description gives the argument form "N'xml_plan'" as text only, and
			// no Parameters are added.
			bi = new BuiltInKeyword("USE PLAN", TokenWordType.Option);
			bi.PlainDescription = "USE PLAN N'xml_plan'<br/>Forces the query optimizer to use an existing query plan for a query that is specified by 'xml_plan'.";
			_keywordList.Add(bi.Name, bi);
			// Built-in functions start here. They add one Parameters label per argument, in call
			// order, matching the list in parentheses in the description. DATALENGTH(expression)
			// gets the single label "expression", so Parameters.Count is 1 and Parameters[0] is
			// "expression".
			bi = new BuiltInKeyword("DATALENGTH", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DATALENGTH(expression)<br/>Returns the number of bytes used to represent any expression.";
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			// One label, so Count is 1. The label holds a type word and a name together ("float
			// expression"), and the code treats it as one opaque string.
			bi = new BuiltInKeyword("SQUARE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SQUARE(float expression)<br/>Returns the square of the specified float value.";
			bi.Parameters.Add("float expression");
			_keywordList.Add(bi.Name, bi);
			// Parameters is a List, not a set, so both identical "float expression" labels are
			// kept. Count is 2, and a caller indexing by argument position gets the same text for
			// positions 0 and 1.
			bi = new BuiltInKeyword("ATN2", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ATN2(float expression, float expression)<br/>Returns the angle, in radians, between the positive x-axis and the ray from the origin to the point (y, x), where x and y are the values of the two specified float expressions.";
			bi.Parameters.Add("float expression");
			bi.Parameters.Add("float expression");
			_keywordList.Add(bi.Name, bi);
			// Labels need not follow one style. "float expression" and "y" sit side by side, and
			// position 1 has the short label "y".
			bi = new BuiltInKeyword("POWER", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "POWER(float expression, y)<br/>Returns the value of the specified expression to the specified power.";
			bi.Parameters.Add("float expression");
			bi.Parameters.Add("y");
			_keywordList.Add(bi.Name, bi);
			// Two labels in call order: Parameters[0] is "character expression" and Parameters[1]
			// is "integer expression". Swapping the two Add calls would swap the hints a caller
			// shows.
			bi = new BuiltInKeyword("REPLICATE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "REPLICATE(character expression, integer expression)<br/>Repeats a character expression for a specified number of times.";
			bi.Parameters.Add("character expression");
			bi.Parameters.Add("integer expression");
			_keywordList.Add(bi.Name, bi);
			// DATENAME and DATEPART below carry the same two labels. The records are separate, so
			// their lists are separate List instances, even though the text is equal.
			bi = new BuiltInKeyword("DATENAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DATENAME(datepart, date)<br/>Returns a character string representing the specified datepart of the specified date.";
			bi.Parameters.Add("datepart");
			bi.Parameters.Add("date");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SERVERPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SERVERPROPERTY(propertyname)<br/>Returns property information about the server instance.";
			bi.Parameters.Add("propertyname");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("LOWER", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "LOWER(character expression)<br/>Returns a character expression after converting uppercase character data to lowercase.";
			bi.Parameters.Add("character expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("DATEPART", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DATEPART(datepart, date)<br/>Returns an integer that represents the specified datepart of the specified date.";
			bi.Parameters.Add("datepart");
			bi.Parameters.Add("date");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SUSER_SNAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SUSER_SNAME(server user sid)<br/>Returns the login name associated with a security identification number (SID).";
			bi.Parameters.Add("server user sid");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("GETANSINULL", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "GETANSINULL(database)<br/>Returns the default nullability for the database for this session.";
			bi.Parameters.Add("database");
			_keywordList.Add(bi.Name, bi);
			// Three labels give Count 3. A caller that highlights the current argument would use
			// index 2 for "property".
			bi = new BuiltInKeyword("COLUMNPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "COLUMNPROPERTY(id, column, property)<br/>Returns information about a column or procedure parameter.";
			bi.Parameters.Add("id");
			bi.Parameters.Add("column");
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("COL_NAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "COL_NAME(table id, column id)<br/>Returns the name of a column from a specified corresponding table identification number and column identification number.";
			bi.Parameters.Add("table id");
			bi.Parameters.Add("column id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SESSIONPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SESSIONPROPERTY(option)<br/>Returns the SET options settings of a session.";
			bi.Parameters.Add("option");
			_keywordList.Add(bi.Name, bi);
			// ROUND gets three labels ("numeric expression", "length", "function"), matching the
			// three names in the description's signature.
			bi = new BuiltInKeyword("ROUND", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ROUND(numeric expression, length, function)<br/>Returns a numeric value, rounded to the specified length or precision.";
			bi.Parameters.Add("numeric expression");
			bi.Parameters.Add("length");
			bi.Parameters.Add("function");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SCHEMA_NAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SCHEMA_NAME(schema id)<br/>Returns the schema name associated with a schema ID.";
			bi.Parameters.Add("schema id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("IDENT_CURRENT", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "IDENT_CURRENT(table name)<br/>Returns the last identity value generated for a specified table or view in any session and any scope.";
			bi.Parameters.Add("table name");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("LOG10", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "LOG10(float expression)<br/>Returns the base-10 logarithm of the specified float expression.";
			bi.Parameters.Add("float expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("NTILE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "NTILE(integer expression)<br/>Distributes the rows in an ordered partition into a specified number of groups. The groups are numbered, starting at one. For each row, NTILE returns the number of the group to which the row belongs.";
			bi.Parameters.Add("integer expression");
			_keywordList.Add(bi.Name, bi);
			// RANK has an empty call, so no Parameters are added and Count stays 0, as for the
			// system variables. The "()" in the description is text only.
			bi = new BuiltInKeyword("RANK", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "RANK()<br/>Returns the rank of each row within the partition of a result set. The rank of a row is one plus the number of ranks that come before the row in question.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("DENSE_RANK", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DENSE_RANK()<br/>Returns the rank of rows within the partition of a result set, without any gaps in the ranking. The rank of a row is one plus the number of distinct ranks that come before the row in question.";
			_keywordList.Add(bi.Name, bi);
			// Two labels, "role" then "login". The order of the Add calls is the only record of
			// argument position.
			bi = new BuiltInKeyword("IS_SRVROLEMEMBER", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "IS_SRVROLEMEMBER(role, login)<br/>Indicates whether a SQL Server 2005 login is a member of the specified fixed server role.";
			bi.Parameters.Add("role");
			bi.Parameters.Add("login");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SUSER_ID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SUSER_ID(login)<br/>Returns the login identification number of the user. Note:";
			bi.Parameters.Add("login");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("DATABASEPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DATABASEPROPERTY(database, property)<br/>Returns the named database property value for the specified database and property name.";
			bi.Parameters.Add("database");
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("DAY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DAY(date)<br/>Returns an integer representing the day datepart of the specified date.";
			bi.Parameters.Add("date");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("TEXTPTR", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "TEXTPTR(column)<br/>Returns the text-pointer value that corresponds to a text, ntext, or image column in varbinary format. The retrieved text pointer value can be used in READTEXT, WRITETEXT, and UPDATETEXT statements.";
			bi.Parameters.Add("column");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("STDEVP", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "STDEVP(expression)<br/>Returns the statistical standard deviation for the population for all values in the specified expression. May be followed by the OVER clause.";
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("FILEGROUP_NAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "FILEGROUP_NAME(filegroup id)<br/>Returns the filegroup name for the specified filegroup identification (ID) number.";
			bi.Parameters.Add("filegroup id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("OBJECTPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "OBJECTPROPERTY(id, property)<br/>Returns information about schema-scoped objects in the current database. For a list of schema-scoped objects, see sys.objects. This function cannot be used for objects that are not schema-scoped, such as data definition language (DDL) triggers and event notifications.";
			bi.Parameters.Add("id");
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SQRT", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SQRT(float expression)<br/>Returns the square root of the specified float value.";
			bi.Parameters.Add("float expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("QUOTENAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "QUOTENAME(character string, quote character)<br/>Returns a Unicode string with the delimiters added to make the input string a valid Microsoft SQL Server 2005 delimited identifier.";
			bi.Parameters.Add("character string");
			bi.Parameters.Add("quote character");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("RIGHT", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "RIGHT(character expression, integer expression)<br/>Returns the right part of a character string with the specified number of characters.";
			bi.Parameters.Add("character expression");
			bi.Parameters.Add("integer expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ASCII", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ASCII(character expression)<br/>Returns the ASCII code value of the leftmost character of a character expression.";
			bi.Parameters.Add("character expression");
			_keywordList.Add(bi.Name, bi);
			// NULLIF repeats the label "expression" twice, like ATN2, and both are kept because
			// List allows duplicates.
			bi = new BuiltInKeyword("NULLIF", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "NULLIF(expression, expression)<br/>Returns a null value if the two specified expressions are equal.";
			bi.Parameters.Add("expression");
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("LEFT", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "LEFT(character expression, integer expression)<br/>Returns the left part of a character string with the specified number of characters.";
			bi.Parameters.Add("character expression");
			bi.Parameters.Add("integer expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("RAND", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "RAND(seed)<br/>Returns a random float value from 0 through 1.";
			bi.Parameters.Add("seed");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("AVG", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "AVG(expression)<br/>Returns the average of the values in a group. Null values are ignored. May be followed by the OVER clause.";
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("LTRIM", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "LTRIM(character expression)<br/>Returns a character expression after it removes leading blanks.";
			bi.Parameters.Add("character expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("FLOOR", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "FLOOR(numeric expression)<br/>Returns the largest integer less than or equal to the specified numeric expression.";
			bi.Parameters.Add("numeric expression");
			_keywordList.Add(bi.Name, bi);
			// The label "column name" contains a space. It is stored as one string and is not
			// split into two parameters.
			bi = new BuiltInKeyword("GROUPING", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "GROUPING(column name)<br/>Is an aggregate function that causes an additional column to be output with a value of 1 when the row is added by either the CUBE or ROLLUP operator, or 0 when the row is not the result of CUBE or ROLLUP. Grouping is allowed only in the select list associated with a GROUP BY clause that contains either the CUBE or ROLLUP operator.";
			bi.Parameters.Add("column name");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("INDEX_COL", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "INDEX_COL(table or view name, index id, key id)<br/>Returns the indexed column name. Returns NULL for XML indexes.";
			bi.Parameters.Add("table or view name");
			bi.Parameters.Add("index id");
			bi.Parameters.Add("key id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SQL_VARIANT_PROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SQL_VARIANT_PROPERTY(expression, property)<br/>Returns the base data type and other information about a sql_variant value.";
			bi.Parameters.Add("expression");
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("DEGREES", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DEGREES(numeric expression)<br/>Returns the corresponding angle in degrees for an angle specified in radians.";
			bi.Parameters.Add("numeric expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ACOS", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ACOS(float expression)<br/>A mathematical function that returns the angle, in radians, whose cosine is the specified float expression; also called arccosine.";
			bi.Parameters.Add("float expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("RTRIM", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "RTRIM(character expression)<br/>Returns a character string after truncating all trailing blanks.";
			bi.Parameters.Add("character expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("OPENDATASOURCE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "OPENDATASOURCE(provider name, init string)<br/>Provides ad hoc connection information as part of a four-part object name without using a linked server name.";
			bi.Parameters.Add("provider name");
			bi.Parameters.Add("init string");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("EXP", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "EXP(float expression)<br/>Returns the exponential value of the specified float expression.";
			bi.Parameters.Add("float expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SUSER_SID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SUSER_SID(login)<br/>Returns the security identification number (SID) for the specified login name.";
			bi.Parameters.Add("login");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("MIN", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "MIN(expression)<br/>Returns the minimum value in the expression. May be followed by the OVER clause.";
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("REVERSE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "REVERSE(character expression)<br/>Returns the reverse of a character expression.";
			bi.Parameters.Add("character expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("UPPER", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "UPPER(character expression)<br/>Returns a character expression with lowercase character data converted to uppercase.";
			bi.Parameters.Add("character expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("FILE_NAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "FILE_NAME(file id)<br/>Returns the logical file name for the given file identification (ID) number.";
			bi.Parameters.Add("file id");
			_keywordList.Add(bi.Name, bi);
			// USER_ID is a separate key from USER. Whole-string matching means "user" returns the
			// USER record, not this one.
			bi = new BuiltInKeyword("USER_ID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "USER_ID(user)<br/>Returns the identification number for a database user.";
			bi.Parameters.Add("user");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ASIN", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ASIN(float expression)<br/>Returns the angle, in radians, whose sine is the specified float expression. This is also called arcsine.";
			bi.Parameters.Add("float expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("TYPE_ID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "TYPE_ID(schema name type name)<br/>Returns the ID for a specified data type name.";
			bi.Parameters.Add("schema name type name");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ATAN", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ATAN(float expression)<br/>Returns the angle in radians whose tangent is a specified float expression. This is also called arctangent.";
			bi.Parameters.Add("float expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("FILE_ID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "FILE_ID(file name)<br/>Returns the file identification (ID) number for the given logical file name in the current database.";
			bi.Parameters.Add("file name");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("NCHAR", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "NCHAR(integer expression)<br/>Returns the Unicode character with the specified integer code, as defined by the Unicode standard.";
			bi.Parameters.Add("integer expression");
			_keywordList.Add(bi.Name, bi);
			// Two labels give Count 2: Parameters[0] "check expression", Parameters[1]
			// "replacement value".
			bi = new BuiltInKeyword("ISNULL", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ISNULL(check expression, replacement value)<br/>Replaces NULL with the specified replacement value.";
			bi.Parameters.Add("check expression");
			bi.Parameters.Add("replacement value");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("IS_MEMBER", TokenWordType.BuiltInFunction);
			// Labels are free text and may hold syntax notation. "{ group | role }" is one label
			// for one argument; the code does not split it into two choices.
			bi.PlainDescription = "IS_MEMBER({ group | role })<br/>Indicates whether the current user is a member of the specified Microsoft Windows group or Microsoft SQL Server database role.";
			bi.Parameters.Add("{ group | role }");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ISNUMERIC", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ISNUMERIC(expression)<br/>Determines whether an expression is a valid numeric type.";
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("DB_ID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DB_ID(database name)<br/>Returns the database identification (ID) number.";
			bi.Parameters.Add("database name");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("FILE_IDEX", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "FILE_IDEX(file name)<br/>Returns the file identification (ID) number for the specified logical file name of the data, log, or full-text file in the current database.";
			bi.Parameters.Add("file name");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("VAR", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "VAR(expression)<br/>Returns the statistical variance of all values in the specified expression. May be followed by the OVER clause.";
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("OBJECT_NAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "OBJECT_NAME(object id)<br/>Returns the database object name for schema-scoped objects. For a list of schema-scoped objects, see sys.objects.";
			bi.Parameters.Add("object id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("YEAR", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "YEAR(date)<br/>Returns an integer that represents the year part of a specified date.";
			bi.Parameters.Add("date");
			_keywordList.Add(bi.Name, bi);
			// Three labels, including "start location". The code stores no sign of which arguments
			// may be left out, so all three count equally.
			bi = new BuiltInKeyword("CHARINDEX", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "CHARINDEX(expression1, expression2, start location)<br/>Returns the starting position of the specified expression in a character string.";
			bi.Parameters.Add("expression1");
			bi.Parameters.Add("expression2");
			bi.Parameters.Add("start location");
			_keywordList.Add(bi.Name, bi);
			// Four labels give Count 4, the largest count so far. There is no fixed limit; the
			// list grows with each Add.
			bi = new BuiltInKeyword("INDEXKEY_PROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "INDEXKEY_PROPERTY(object ID, index ID, key ID, property)<br/>Returns information about the index key. Returns NULL for XML indexes.";
			bi.Parameters.Add("object ID");
			bi.Parameters.Add("index ID");
			bi.Parameters.Add("key ID");
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			// DATEADD takes "datepart", "number", "date" in that order. Parameters[1] is "number".
			bi = new BuiltInKeyword("DATEADD", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DATEADD(datepart, number, date)<br/>Returns a new datetime value based on adding an interval to the specified date.";
			bi.Parameters.Add("datepart");
			bi.Parameters.Add("number");
			bi.Parameters.Add("date");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("DATABASEPROPERTYEX", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DATABASEPROPERTYEX(database, property)<br/>Returns the current setting of the specified database option or property for the specified database.";
			bi.Parameters.Add("database");
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("REPLACE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "REPLACE(string expression1, string expression2, string expression3)<br/>Replaces all occurrences of a specified string value with another string value.";
			bi.Parameters.Add("string expression1");
			bi.Parameters.Add("string expression2");
			bi.Parameters.Add("string expression3");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("PERMISSIONS", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "PERMISSIONS(objectid, column)<br/>Returns a value containing a bitmap that indicates the statement, object, or column permissions of the current user. Important\u00A0\u00A0\u00A0This feature will be removed in a future version of Microsoft SQL Server. Avoid using this feature in new development work, and plan to modify applications that currently use this feature. Use sys.fn_my_permissions instead";
			bi.Parameters.Add("objectid");
			bi.Parameters.Add("column");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("FILEGROUP_ID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "FILEGROUP_ID(filegroup name)<br/>Returns the filegroup identification (ID) number for a specified filegroup name.";
			bi.Parameters.Add("filegroup name");
			_keywordList.Add(bi.Name, bi);
			// Stored in lower case but found in any case: "FN_VIRTUALFILESTATS" and
			// "fn_VirtualFileStats" both return this record. Keywords yields it in lower case. Its
			// labels hold braces and "| NULL" as text.
			bi = new BuiltInKeyword("fn_virtualfilestats", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "fn_virtualfilestats({ database id | NULL }, { file id | NULL })<br/>Returns I/O statistics for database files, including log files. In SQL Server 2005, this information is also available from the sys.dm_io_virtual_file_stats dynamic management view.";
			bi.Parameters.Add("{ database id | NULL }");
			bi.Parameters.Add("{ file id | NULL }");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("CHAR", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "CHAR(integer expression)<br/>Converts an int ASCII code to a character.";
			bi.Parameters.Add("integer expression");
			_keywordList.Add(bi.Name, bi);
			// UPDATE is registered only as a function. Any case-insensitive lookup of the word
			// returns this BuiltInFunction record, whether the text around it is an UPDATE
			// statement or an UPDATE(column) call; telling the two apart is left to the caller.
			bi = new BuiltInKeyword("UPDATE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "UPDATE(column)<br/>Returns a Boolean value that indicates whether an INSERT or UPDATE attempt was made on a specified column of a table or view. UPDATE is used anywhere inside the body of a Transact-SQL INSERT or UPDATE trigger to test whether the trigger should execute certain actions.";
			bi.Parameters.Add("column");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ISDATE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ISDATE(expression)<br/>Determines whether an input expression is a valid date.";
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("TEXTVALID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "TEXTVALID(table.column, text  ptr)<br/>A text, ntext, or image function that checks whether a specific text pointer is valid.";
			bi.Parameters.Add("table.column");
			bi.Parameters.Add("text  ptr");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SOUNDEX", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SOUNDEX(character expression)<br/>Returns a four-character (SOUNDEX) code to evaluate the similarity of two strings.";
			bi.Parameters.Add("character expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("INDEXPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "INDEXPROPERTY(object ID, index or statistics name, property)<br/>Returns the named index or statistics property value of a specified table identification number, index or statistics name, and property name. Returns NULL for XML indexes.";
			bi.Parameters.Add("object ID");
			bi.Parameters.Add("index or statistics name");
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			// Three labels in call order: "expression", "start", "length". Parameters[2] is
			// "length".
			bi = new BuiltInKeyword("SUBSTRING", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SUBSTRING(expression, start, length)<br/>Returns part of a character, binary, text, or image expression.";
			bi.Parameters.Add("expression");
			bi.Parameters.Add("start");
			bi.Parameters.Add("length");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("MAX", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "MAX(expression)<br/>Returns the maximum value in the expression. May be followed by the OVER clause.";
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SUM", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SUM(expression)<br/>Returns the sum of all the values, or only the DISTINCT values, in the expression. SUM can be used with numeric columns only. Null values are ignored. May be followed by the OVER clause.";
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("MONTH", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "MONTH(date)<br/>Returns an integer that represents the month part of a specified date.";
			bi.Parameters.Add("date");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("CONVERT", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "CONVERT(data type, expression, style)<br/>";
			bi.Parameters.Add("data type");
			bi.Parameters.Add("expression");
			bi.Parameters.Add("style");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SUSER_NAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SUSER_NAME(server user id)<br/>Returns the login identification name of the user.";
			bi.Parameters.Add("server user id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SPACE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SPACE(integer expression)<br/>Returns a string of repeated spaces.";
			bi.Parameters.Add("integer expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("PARSENAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "PARSENAME(object name, object piece)<br/>Returns the specified part of an object name. Parts of an object that can be retrieved are the object name, owner name, database name, and server name. Note:";
			bi.Parameters.Add("object name");
			bi.Parameters.Add("object piece");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("USER_NAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "USER_NAME(id)<br/>Returns a database user name from a specified identification number.";
			bi.Parameters.Add("id");
			_keywordList.Add(bi.Name, bi);
			// Four labels with "character expression" at positions 0 and 3. Because labels repeat,
			// a caller cannot find an argument's position by searching for its label text.
			bi = new BuiltInKeyword("STUFF", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "STUFF(character expression, start, length, character expression)<br/>Deletes a specified length of characters and inserts another set of characters at a specified starting point.";
			bi.Parameters.Add("character expression");
			bi.Parameters.Add("start");
			bi.Parameters.Add("length");
			bi.Parameters.Add("character expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("FILEGROUPPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "FILEGROUPPROPERTY(filegroup name, property)<br/>Returns the specified filegroup property value when supplied with a filegroup and property name.";
			bi.Parameters.Add("filegroup name");
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SIN", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SIN(float expression)<br/>Returns the trigonometric sine of the specified angle, in radians, and in an approximate numeric, float, expression.";
			bi.Parameters.Add("float expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("OBJECTPROPERTYEX", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "OBJECTPROPERTYEX(id, property)<br/>Returns information about schema-scoped objects in the current database. For a list of these objects, see sys.objects. OBJECTPROPERTYEX cannot be used for objects that are not schema-scoped, such as data definition language (DDL) triggers and event notifications.";
			bi.Parameters.Add("id");
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			// The label "%pattern%" keeps its percent signs as literal characters. Nothing here
			// treats them as a format or wildcard.
			bi = new BuiltInKeyword("PATINDEX", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "PATINDEX(%pattern%, expression)<br/>Returns the starting position of the first occurrence of a pattern in a specified expression, or zeros if the pattern is not found, on all valid text and character data types.";
			bi.Parameters.Add("%pattern%");
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("FILEPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "FILEPROPERTY(file name, property)<br/>Returns the specified file name property value when a file name and property name are specified.";
			bi.Parameters.Add("file name");
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("FULLTEXTSERVICEPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "FULLTEXTSERVICEPROPERTY(property)<br/>Returns information about full-text service-level properties. Full-Text Search services are provided by Microsoft SQL Server (MSSQLSERVER) and the Microsoft Search Service (MSFTESQL) services. These properties may be set and retrieved using sp_fulltext_service.";
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("TYPEPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "TYPEPROPERTY(type, property)<br/>Returns information about a data type.";
			bi.Parameters.Add("type");
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SIGN", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SIGN(numeric expression)<br/>Returns the positive (+1), zero (0), or negative (-1) sign of the specified expression.";
			bi.Parameters.Add("numeric expression");
			_keywordList.Add(bi.Name, bi);
			// Two labels, "linked server" then "query". The long description does not affect
			// lookups, which use only the key.
			bi = new BuiltInKeyword("OPENQUERY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "OPENQUERY(linked server, query)<br/>Executes the specified pass-through query on the specified linked server. This server is an OLE DB data source. OPENQUERY can be referenced in the FROM clause of a query as if it were a table name. OPENQUERY can also be referenced as the target table of an INSERT, UPDATE, or DELETE statement. This is subject to the capabilities of the OLE DB provider. Although the query may return multiple result sets, OPENQUERY returns only the first one.";
			bi.Parameters.Add("linked server");
			bi.Parameters.Add("query");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("COL_LENGTH", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "COL_LENGTH(table, column)<br/>Returns the defined length, in bytes, of a column.";
			bi.Parameters.Add("table");
			bi.Parameters.Add("column");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("VARP", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "VARP(expression)<br/>Returns the statistical variance for the population for all values in the specified expression. May be followed by the OVER clause.";
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("DIFFERENCE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DIFFERENCE(character expression, character expression)<br/>Returns an integer value that indicates the difference between the SOUNDEX values of two character expressions.";
			bi.Parameters.Add("character expression");
			bi.Parameters.Add("character expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SCHEMA_ID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SCHEMA_ID(schema name)<br/>Returns the schema ID associated with a schema name.";
			bi.Parameters.Add("schema name");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("COS", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "COS(float expression)<br/>Is a mathematical function that returns the trigonometric cosine of the specified angle, in radians, in the specified expression.";
			bi.Parameters.Add("float expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("CHECKSUM_AGG", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "CHECKSUM_AGG(expression)<br/>Returns the checksum of the values in a group. Null values are ignored. Can be followed by the OVER clause.";
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("COT", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "COT(float expression)<br/>A mathematical function that returns the trigonometric cotangent of the specified angle, in radians, in the specified float expression.";
			bi.Parameters.Add("float expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("STR", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "STR(float expression, length, decimal)<br/>Returns character data converted from numeric data.";
			bi.Parameters.Add("float expression");
			bi.Parameters.Add("length");
			bi.Parameters.Add("decimal");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("RADIANS", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "RADIANS(numeric expression)<br/>Returns radians when a numeric expression, in degrees, is entered.";
			bi.Parameters.Add("numeric expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("TYPE_NAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "TYPE_NAME(type id)<br/>Returns the unqualified type name of a specified type ID.";
			bi.Parameters.Add("type id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("DB_NAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DB_NAME(database id)<br/>Returns the database name.";
			bi.Parameters.Add("database id");
			_keywordList.Add(bi.Name, bi);
			// "...n" is stored as a second label, so Count is 2 even though the description shows
			// a list that can go on. Counts here reflect labels, not a fixed number of arguments.
			bi = new BuiltInKeyword("CHECKSUM", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "CHECKSUM(* | expression, ...n)<br/>Returns the checksum value computed over a row of a table, or over a list of expressions. CHECKSUM is intended for use in building hash indexes.";
			bi.Parameters.Add("* | expression");
			bi.Parameters.Add("...n");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("DATEDIFF", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DATEDIFF(datepart, startdate, enddate)<br/>Returns the number of date and time boundaries crossed between two specified dates.";
			bi.Parameters.Add("datepart");
			bi.Parameters.Add("startdate");
			bi.Parameters.Add("enddate");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("IDENT_INCR", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "IDENT_INCR(table or view)<br/>Returns the increment value (returned as numeric (@@MAXPRECISION,0)) specified during the creation of an identity column in a table or view that has an identity column.";
			bi.Parameters.Add("table or view");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ABS", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ABS(numeric expression)<br/>A mathematical function that returns the absolute (positive) value of the specified numeric expression.";
			bi.Parameters.Add("numeric expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("CEILING", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "CEILING(numeric expression)<br/>Returns the smallest integer greater than, or equal to, the specified numeric expression.";
			bi.Parameters.Add("numeric expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("IDENT_SEED", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "IDENT_SEED(table or view)<br/>Returns the seed value (returned as numeric(@@MAXPRECISION,0)) that was specified when an identity column in a table or a view that has an identity column was created.";
			bi.Parameters.Add("table or view");
			_keywordList.Add(bi.Name, bi);
			// The function IDENTITY and the system variable @@IDENTITY are different keys, so both
			// Adds succeed. "identity" returns this BuiltInFunction record.
			bi = new BuiltInKeyword("IDENTITY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "IDENTITY(data type, seed, increment)<br/>Is used only in a SELECT statement with an INTO table clause to insert an identity column into a new table. Although similar, the IDENTITY function is not the IDENTITY property that is used with CREATE TABLE and ALTER TABLE.";
			bi.Parameters.Add("data type");
			bi.Parameters.Add("seed");
			bi.Parameters.Add("increment");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("COLLATIONPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "COLLATIONPROPERTY(collation name, property)<br/>Returns the property of a specified collation.";
			bi.Parameters.Add("collation name");
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			// The single label "{ expression } | *" stands for one argument slot written in syntax
			// notation, so Count is 1.
			bi = new BuiltInKeyword("COUNT_BIG", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "COUNT_BIG({ expression } | *)<br/>Returns the number of items in a group. COUNT_BIG works like the COUNT function. The only difference between the two functions is their return values. COUNT_BIG always returns a bigint data type value. COUNT always returns an int data type value. May be followed by the OVER clause.";
			bi.Parameters.Add("{ expression } | *");
			_keywordList.Add(bi.Name, bi);
			// LOG and LOG10 are distinct keys. "log" returns this record and never LOG10, because
			// the lookup does not match on prefixes.
			bi = new BuiltInKeyword("LOG", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "LOG(float expression)<br/>Returns the natural logarithm of the specified float expression.";
			bi.Parameters.Add("float expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("OBJECT_ID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "OBJECT_ID(object name, object type)<br/>Returns the database object identification number of a schema-scoped object.";
			bi.Parameters.Add("object name");
			bi.Parameters.Add("object type");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("LEN", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "LEN(string expression)<br/>Returns the number of characters of the specified string expression, excluding trailing blanks. Note:";
			bi.Parameters.Add("string expression");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("STATS_DATE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "STATS_DATE(table id, index id)<br/>Returns the date that the statistics for the specified index were last updated.";
			bi.Parameters.Add("table id");
			bi.Parameters.Add("index id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("TAN", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "TAN(float expression)<br/>Returns the tangent of the input expression.";
			bi.Parameters.Add("float expression");
			_keywordList.Add(bi.Name, bi);
			// COALESCE gets one label, "expression list", so Count is 1 even though the call
			// accepts several values.
			bi = new BuiltInKeyword("COALESCE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "COALESCE(expression list)<br/>Returns the first nonnull expression among its arguments.";
			bi.Parameters.Add("expression list");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("FULLTEXTCATALOGPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "FULLTEXTCATALOGPROPERTY(catalog name, property)<br/>Returns information about full-text catalog properties.";
			bi.Parameters.Add("catalog name");
			bi.Parameters.Add("property");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("STDEV", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "STDEV(expression)<br/>Returns the statistical standard deviation of all values in the specified expression. May be followed by the OVER clause.";
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			// From APP_NAME on, several descriptions give only the name before <br/>, with no
			// argument list. APP_NAME itself adds no Parameters, so its Count is 0.
			bi = new BuiltInKeyword("APP_NAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "APP_NAME<br/>Returns the application name for the current session if one has been set by the application.";
			_keywordList.Add(bi.Name, bi);
			// The description shows no argument list, yet one label is added: "expression AS
			// data_type". A caller building a signature should read Parameters rather than parse
			// the description.
			bi = new BuiltInKeyword("CAST", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "CAST<br/>Explicitly converts an expression of one data type to another. CAST and CONVERT provide similar functionality.";
			bi.Parameters.Add("expression AS data_type");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("COUNT", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "COUNT<br/>Returns the number of items in a group.";
			bi.Parameters.Add("expression/*");
			_keywordList.Add(bi.Name, bi);
			// No Parameters are added, so a caller sees Count 0, matching an entry used without
			// parentheses.
			bi = new BuiltInKeyword("CURRENT_TIMESTAMP", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "CURRENT_TIMESTAMP<br/>Returns the current date and time. This function is equivalent to GETDATE().";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("CURRENT_USER", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "CURRENT_USER<br/>Returns the current user. This function is equivalent to USER_NAME().";
			_keywordList.Add(bi.Name, bi);
			// The label "'local'/'global'/'variable'" keeps its single quotes as part of the text.
			// The second label, "cursor_name", gives Count 2.
			bi = new BuiltInKeyword("CURSOR_STATUS", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "CURSOR_STATUS<br/>A scalar function that allows the caller of a stored procedure to determine whether or not the procedure has returned a cursor and result set for a given parameter.";
			bi.Parameters.Add("'local'/'global'/'variable'");
			bi.Parameters.Add("cursor_name");
			_keywordList.Add(bi.Name, bi);
			// Two labels, "msg_number" and "param_value". The description text has no signature,
			// so these labels are the only argument information for this entry.
			bi = new BuiltInKeyword("FORMATMESSAGE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "FORMATMESSAGE<br/>Constructs a message from an existing message in sysmessages. The functionality of FORMATMESSAGE resembles that of the RAISERROR statement; however, RAISERROR prints the message immediately, and FORMATMESSAGE returns the edited message for further processing.";
			bi.Parameters.Add("msg_number");
			bi.Parameters.Add("param_value");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("GETDATE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "GETDATE<br/>Returns the current system date and time in the standard internal format for datetime values.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("HOST_ID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "HOST_ID<br/>Returns the workstation identification number.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("HOST_NAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "HOST_NAME<br/>Returns the workstation name.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("NEWID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "NEWID<br/>Creates a unique value of type uniqueidentifier.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("PI", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "PI<br/>Returns the constant value of PI.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SCOPE_IDENTITY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SCOPE_IDENTITY<br/>Returns the last identity value inserted into an identity column in the same scope. A scope is a module: a stored procedure, trigger, function, or batch.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SESSION_USER", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SESSION_USER<br/>Is a niladic function that allows a system-supplied value for the current session’s username to be inserted into a table when no default value is specified. Also allows the username to be used in queries, error messages, and so on.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SYSTEM_USER", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SYSTEM_USER<br/>Allows a system-supplied value for the current system username to be inserted into a table when no default value is specified.";
			_keywordList.Add(bi.Name, bi);
			// The description has no parentheses, but one label, "expression", is added, giving
			// Count 1.
			bi = new BuiltInKeyword("UNICODE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "UNICODE<br/>Returns the integer value, as defined by the Unicode standard, for the first character of the input expression.";
			bi.Parameters.Add("expression");
			_keywordList.Add(bi.Name, bi);
			// USER is a short, common word, and it matches as a whole key in any case. "user"
			// returns this record, while "USER_NAME" and "USER_ID" return their own.
			bi = new BuiltInKeyword("USER", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "USER<br/>Allows a system-supplied value for the current user’s database username to be inserted into a table when no default value is specified.";
			_keywordList.Add(bi.Name, bi);
			// DBCC keywords are stored without a DBCC prefix, so lookups use "FREEPROCCACHE" or
			// "freeproccache"; "DBCC FREEPROCCACHE" as one string returns null. Their labels list
			// alternatives with |, one label per argument position.
			bi = new BuiltInKeyword("FREEPROCCACHE", TokenWordType.DbccKeyword);
			bi.PlainDescription = "FREEPROCCACHE<br/>Removes all elements from the plan cache, removes a specific plan from the plan cache by specifying a plan handle or SQL handle, or removes all cache entries associated with a specified resource pool.";
			bi.Parameters.Add("plan_handle | sql_handle | pool_name");
			_keywordList.Add(bi.Name, bi);
			// Two labels: "table_name | view_name" is one position and "index_id" is the next.
			// Count is 2, not 3.
			bi = new BuiltInKeyword("CHECKTABLE", TokenWordType.DbccKeyword);
			bi.PlainDescription = "CHECKTABLE<br/>Checks the integrity of all the pages and structures that make up the table or indexed view.";
			bi.Parameters.Add("table_name | view_name");
			bi.Parameters.Add("index_id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SHOW_STATISTICS", TokenWordType.DbccKeyword);
			bi.PlainDescription = "SHOW_STATISTICS<br/>Displays current query optimization statistics for a table or indexed view.";
			bi.Parameters.Add("table_name | view_name");
			bi.Parameters.Add("target");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("TRACEON", TokenWordType.DbccKeyword);
			bi.PlainDescription = "TRACEON<br/>Enables the specified trace flags.";
			bi.Parameters.Add("trace#");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("TRACEOFF", TokenWordType.DbccKeyword);
			bi.PlainDescription = "TRACEOFF<br/>Disables the specified trace flags.";
			bi.Parameters.Add("trace#");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("CLEANTABLE", TokenWordType.DbccKeyword);
			bi.PlainDescription = "CLEANTABLE<br/>Reclaims space from dropped variable-length columns in tables or indexed views.";
			bi.Parameters.Add("database_name | database_id");
			bi.Parameters.Add("table_name | table_id | view_name | view_id");
			bi.Parameters.Add("batch_size");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SHOWCONTIG", TokenWordType.DbccKeyword);
			bi.PlainDescription = "SHOWCONTIG<br/>Displays fragmentation information for the data and indexes of the specified table or view.";
			bi.Parameters.Add("table_name | table_id | view_name | view_id");
			bi.Parameters.Add("index_name | index_id");
			_keywordList.Add(bi.Name, bi);
			// HELP is a common word registered as a DBCC keyword. Any text "help" in any case
			// returns this record with category DbccKeyword.
			bi = new BuiltInKeyword("HELP", TokenWordType.DbccKeyword);
			bi.PlainDescription = "HELP<br/>Returns syntax information for the specified DBCC command.";
			bi.Parameters.Add("dbcc_statement");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("CHECKIDENT", TokenWordType.DbccKeyword);
			bi.PlainDescription = "CHECKIDENT<br/>Checks the current identity value for the specified table and, if it is needed, changes the identity value. You can also use DBCC CHECKIDENT to manually set a new current identity value for the identity column.";
			bi.Parameters.Add("table_name");
			bi.Parameters.Add("NORESEED | RESEED");
			bi.Parameters.Add("new_reseed_value");
			_keywordList.Add(bi.Name, bi);
			// This description holds several <br/> tags, not just the one after the name. Code
			// that splits on the first tag gets the heading, and the rest of the text still
			// contains tags.
			bi = new BuiltInKeyword("CHECKDB", TokenWordType.DbccKeyword);
			bi.PlainDescription = "CHECKDB<br/>Checks the logical and physical integrity of all the objects in the specified database by performing the following operations:<br/>Runs DBCC CHECKALLOC on the database.<br/>Runs DBCC CHECKTABLE on every table and view in the database.<br/>Runs DBCC CHECKCATALOG on the database.<br/>Validates the contents of every indexed view in the database.<br/>Validates link-level consistency between table metadata and file system directories and files when storing varbinary(max) data in the file system using FILESTREAM.<br/>Validates the Service Broker data in the database.";
			bi.Parameters.Add("database_name | database_id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("INDEXDEFRAG", TokenWordType.DbccKeyword);
			bi.PlainDescription = "INDEXDEFRAG<br/>Defragments indexes of the specified table or view.";
			bi.Parameters.Add("database_name | database_id");
			bi.Parameters.Add("table_name | table_id | view_name | view_id");
			bi.Parameters.Add("index_name | index_id");
			bi.Parameters.Add("partition_number");
			_keywordList.Add(bi.Name, bi);
			// The label "'ALL'" keeps its single quotes as part of the stored text, so a caller
			// showing it prints the quotes too.
			bi = new BuiltInKeyword("FREESYSTEMCACHE", TokenWordType.DbccKeyword);
			bi.PlainDescription = "FREESYSTEMCACHE<br/>Releases all unused cache entries from all caches.";
			bi.Parameters.Add("'ALL'");
			bi.Parameters.Add("pool_name");
			_keywordList.Add(bi.Name, bi);
			// No Parameters are added, so Count is 0 for this DBCC keyword.
			bi = new BuiltInKeyword("USEROPTIONS", TokenWordType.DbccKeyword);
			bi.PlainDescription = "USEROPTIONS<br/>Returns the SET options active (set) for the current connection.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("DBREINDEX", TokenWordType.DbccKeyword);
			bi.PlainDescription = "DBREINDEX<br/>Rebuilds one or more indexes for a table in the specified database.";
			bi.Parameters.Add("table_name");
			bi.Parameters.Add("index_name");
			bi.Parameters.Add("fillfactor");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("OPENTRAN", TokenWordType.DbccKeyword);
			bi.PlainDescription = "OPENTRAN<br/>Displays information about the oldest active transaction and the oldest distributed and nondistributed replicated transactions, if any, within the specified database.";
			bi.Parameters.Add("database_name | database_id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("PROCCACHE", TokenWordType.DbccKeyword);
			bi.PlainDescription = "PROCCACHE<br/>Displays information in a table format about the procedure cache.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("CHECKCATALOG", TokenWordType.DbccKeyword);
			bi.PlainDescription = "CHECKCATALOG<br/>Checks for catalog consistency within the specified database. The database must be online.";
			bi.Parameters.Add("database_name | database_id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("CHECKFILEGROUP", TokenWordType.DbccKeyword);
			bi.PlainDescription = "CHECKFILEGROUP<br/>Checks the allocation and structural integrity of all tables and indexed views in the specified filegroup of the current database.";
			bi.Parameters.Add("filegroup_name | filegroup_id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("INPUTBUFFER", TokenWordType.DbccKeyword);
			bi.PlainDescription = "INPUTBUFFER<br/>Displays the last statement sent from a client to an instance of Microsoft SQL Server.";
			bi.Parameters.Add("session_id");
			bi.Parameters.Add("request_id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("DROPCLEANBUFFERS", TokenWordType.DbccKeyword);
			bi.PlainDescription = "DROPCLEANBUFFERS<br/>Removes all clean buffers from the buffer pool.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("FREESESSIONCACHE", TokenWordType.DbccKeyword);
			bi.PlainDescription = "FREESESSIONCACHE<br/>Flushes the distributed query connection cache used by distributed queries against an instance of Microsoft SQL Server.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("TRACESTATUS", TokenWordType.DbccKeyword);
			bi.PlainDescription = "TRACESTATUS<br/>Displays the status of trace flags.";
			bi.Parameters.Add("trace#");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("UPDATEUSAGE", TokenWordType.DbccKeyword);
			bi.PlainDescription = "UPDATEUSAGE<br/>Reports and corrects pages and row count inaccuracies in the catalog views. These inaccuracies may cause incorrect space usage reports returned by the sp_spaceused system stored procedure.";
			bi.Parameters.Add("database_name | database_id");
			bi.Parameters.Add("table_name | table_id | view_name | view_id");
			bi.Parameters.Add("index_name | index_id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("CHECKALLOC", TokenWordType.DbccKeyword);
			bi.PlainDescription = "CHECKALLOC<br/>Checks the consistency of disk space allocation structures for a specified database.";
			bi.Parameters.Add("database_name | database_id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SHRINKFILE", TokenWordType.DbccKeyword);
			bi.PlainDescription = "SHRINKFILE<br/>Shrinks the size of the specified data or log file for the current database or empties a file by moving the data from the specified file to other files in the same filegroup, allowing the file to be removed from the database.";
			bi.Parameters.Add("file_name | file_id");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("CHECKCONSTRAINTS", TokenWordType.DbccKeyword);
			bi.PlainDescription = "CHECKCONSTRAINTS<br/>Checks the integrity of a specified constraint or all constraints on a specified table in the current database.";
			bi.Parameters.Add("table_name | table_id | constraint_name | constraint_id");
			_keywordList.Add(bi.Name, bi);
			// The escaped \" sequences put real double-quote characters into the first label. It
			// stays one string, giving Count 2 together with "CLEAR".
			bi = new BuiltInKeyword("SQLPERF", TokenWordType.DbccKeyword);
			bi.PlainDescription = "SQLPERF<br/>Provides transaction log space usage statistics for all databases. It can also be used to reset wait and latch statistics.";
			bi.Parameters.Add("LOGSPACE | \"sys.dm_os_latch_stats\" | \"sys.dm_os_wait_stats\"");
			bi.Parameters.Add("CLEAR");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("OUTPUTBUFFER", TokenWordType.DbccKeyword);
			bi.PlainDescription = "OUTPUTBUFFER<br/>Returns the current output buffer in hexadecimal and ASCII format for the specified session_id.";
			bi.Parameters.Add("session_id");
			bi.Parameters.Add("request_id");
			_keywordList.Add(bi.Name, bi);
			// Three labels, with alternatives inside the first and third, so Count is 3.
			bi = new BuiltInKeyword("SHRINKDATABASE", TokenWordType.DbccKeyword);
			bi.PlainDescription = "SHRINKDATABASE<br/>Shrinks the size of the data and log files in the specified database.";
			bi.Parameters.Add("database_name | database_id");
			bi.Parameters.Add("target_percent");
			bi.Parameters.Add("NOTRUNCATE | TRUNCATEONLY");
			// Last DBCC keyword. The category then switches back to BuiltInFunction.
			_keywordList.Add(bi.Name, bi);
			// The category is set on each record, not on a block, so entries can be moved anywhere
			// inside this method without changing lookups, as long as names stay unique.
			bi = new BuiltInKeyword("ROW_NUMBER", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ROW_NUMBER<br/>Returns the sequential number of a row within a partition of a result set, starting at 1 for the first row in each partition.";
			_keywordList.Add(bi.Name, bi);
			// Two labels, "expression" and "time_zone". Underscore names here and the spaced names
			// earlier are both just strings to the code.
			bi = new BuiltInKeyword("TODATETIMEOFFSET", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "TODATETIMEOFFSET(expression, time_zone)<br/>Returns a datetimeoffset value that is translated from a datetime2 expression.";
			bi.Parameters.Add("expression");
			bi.Parameters.Add("time_zone");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SWITCHOFFSET", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SWITCHOFFSET(DATETIMEOFFSET, time_zone)<br/>Returns a datetimeoffset value that is changed from the stored time zone offset to a specified new time zone offset.";
			bi.Parameters.Add("DATETIMEOFFSET");
			bi.Parameters.Add("time_zone");
			_keywordList.Add(bi.Name, bi);
			// No Parameters, so Count is 0. The description text does not affect lookups.
			bi = new BuiltInKeyword("GETUTCDATE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "GETUTCDATE<br/>Returns the current database system timestamp as a datetime value. The database time zone offset is not included. This value represents the current UTC time (Coordinated Universal Time). This value is derived from the operating system of the computer on which the instance of SQL Server is running.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SYSUTCDATETIME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SYSUTCDATETIME<br/>Returns a datetime2 value that contains the date and time of the computer on which the instance of SQL Server is running. The date and time is returned as UTC time (Coordinated Universal Time). The fractional second precision specification has a range from 1 to 7 digits. The default precision is 7 digits.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SYSDATETIMEOFFSET", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SYSDATETIMEOFFSET<br/>Returns a datetimeoffset(7) value that contains the date and time of the computer on which the instance of SQL Server is running. The time zone offset is included.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SYSDATETIME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SYSDATETIME<br/>Returns a datetime2(7) value that contains the date and time of the computer on which the instance of SQL Server is running.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ASYMKEY_ID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ASYMKEY_ID(Asym_Key_Name)<br/>Returns the ID of an asymmetric key.";
			bi.Parameters.Add("Asym_Key_Name");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("PWDENCRYPT", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "PWDENCRYPT(password)<br/>Returns the SQL Server password hash of the input value that uses the current version of the password hashing algorithm.";
			bi.Parameters.Add("password");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("OBJECT_SCHEMA_NAME", TokenWordType.BuiltInFunction);
			// Optional arguments are marked only by square brackets inside the label text, and the
			// record has no separate flag. Count 2 therefore includes "[database_id]".
			bi.PlainDescription = "OBJECT_SCHEMA_NAME(object_id , [database_id])<br/>Returns the database schema name for schema-scoped objects.";
			bi.Parameters.Add("object_id ");
			bi.Parameters.Add("[database_id]");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ASYMKEYPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ASYMKEYPROPERTY(Key_ID, Property)<br/>Returns the properties of an asymmetric key.";
			bi.Parameters.Add("Key_ID");
			bi.Parameters.Add("Property");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("SYMKEYPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "SYMKEYPROPERTY(Key_ID, Property)<br/>Returns the properties of a symmetric key.";
			bi.Parameters.Add("Key_ID");
			bi.Parameters.Add("Property");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("KEY_NAME ", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "KEY_NAME (ciphertext | key_guid)<br/>Returns the name of the symmetric key from either a symmetric key GUID or cipher text.";
			bi.Parameters.Add("ciphertext | key_guid");
			_keywordList.Add(bi.Name, bi);
			// Three labels, with "[version]" marked optional only by its brackets. Count is 3.
			bi = new BuiltInKeyword("PWDCOMPARE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "PWDCOMPARE(clear_text_password, password_hash, [version])<br/>Hashes a password and compares the hash to the hash of an existing password. PWDCOMPARE can be used to search for blank SQL Server login passwords or common weak passwords.";
			bi.Parameters.Add("clear_text_password");
			bi.Parameters.Add("password_hash");
			bi.Parameters.Add("[version]");
			_keywordList.Add(bi.Name, bi);
			// The ERROR_* functions each take no Parameters. They are six separate keys that share
			// the prefix ERROR_, and none is found by a prefix lookup.
			bi = new BuiltInKeyword("ERROR_NUMBER", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ERROR_NUMBER<br/>Returns the error number of the error that caused the CATCH block of a TRY...CATCH construct to be run.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ERROR_MESSAGE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ERROR_MESSAGE<br/>Returns the message text of the error that caused the CATCH block of a TRY…CATCH construct to be run.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ERROR_LINE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ERROR_LINE<br/>Returns the line number at which an error occurred that caused the CATCH block of a TRY…CATCH construct to be run.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ERROR_PROCEDURE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ERROR_PROCEDURE<br/>Returns the name of the stored procedure or trigger where an error occurred that caused the CATCH block of a TRY…CATCH construct to be run.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ERROR_SEVERITY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ERROR_SEVERITY<br/>Returns the severity of the error that caused the CATCH block of a TRY…CATCH construct to be run.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ERROR_STATE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ERROR_STATE<br/>Returns the state number of the error that caused the CATCH block of a TRY…CATCH construct to be run.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("OBJECT_DEFINITION", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "OBJECT_DEFINITION(object_id)<br/>Returns the Transact-SQL source text of the definition of a specified object.";
			bi.Parameters.Add("object_id");
			_keywordList.Add(bi.Name, bi);
			// Stored in mixed case, but found by "CERT_ID", "cert_id" or any other casing.
			// Keywords returns "Cert_ID" as written.
			bi = new BuiltInKeyword("Cert_ID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "Cert_ID(cert_name)<br/>Returns the ID of a certificate.";
			bi.Parameters.Add("cert_name");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ROWCOUNT_BIG", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ROWCOUNT_BIG<br/>Returns the number of rows affected by the last statement executed. This function operates like @@ROWCOUNT, except the return type of ROWCOUNT_BIG is bigint.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("COLUMNS_UPDATED", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "COLUMNS_UPDATED<br/>Returns a varbinary bit pattern that indicates the columns in a table or view that were inserted or updated. COLUMNS_UPDATED is used anywhere inside the body of a Transact-SQL INSERT or UPDATE trigger to test whether the trigger should execute certain actions.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("DATABASE_PRINCIPAL_ID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "DATABASE_PRINCIPAL_ID(principal_name)<br/>Returns the ID number of a principal in the current database.";
			bi.Parameters.Add("principal_name");
			_keywordList.Add(bi.Name, bi);
			// Key_GUID and Key_ID are distinct keys despite the shared prefix. Each gets one
			// label, "Key_Name".
			bi = new BuiltInKeyword("Key_GUID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "Key_GUID(Key_Name)<br/>Returns the GUID of a symmetric key in the database.";
			bi.Parameters.Add("Key_Name");
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("ASSEMBLYPROPERTY", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ASSEMBLYPROPERTY(assembly_name, property_name)<br/>";
			bi.Parameters.Add("assembly_name");
			bi.Parameters.Add("property_name");
			_keywordList.Add(bi.Name, bi);
			// "Key_ID" here and the "Key_ID" label of ASYMKEYPROPERTY are unrelated strings,
			// because labels are never looked up as keys. Because the comparer ignores case,
			// adding another entry named "KEY_ID" would collide with this one and throw.
			bi = new BuiltInKeyword("Key_ID", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "Key_ID(Key_Name)<br/>Returns the ID of a symmetric key in the current database.";
			bi.Parameters.Add("Key_Name");
			_keywordList.Add(bi.Name, bi);
			// No Parameters, so Count is 0. The key has an underscore and must be matched exactly
			// apart from case.
			bi = new BuiltInKeyword("ORIGINAL_LOGIN", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "ORIGINAL_LOGIN<br/>Returns the name of the login that connected to the instance of SQL Server. You can use this function to return the identity of the original login in sessions in which there are many explicit or implicit context switches.";
			_keywordList.Add(bi.Name, bi);
			bi = new BuiltInKeyword("XACT_STATE", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "XACT_STATE<br/>Is a scalar function that reports the user transaction state of a current running request. XACT_STATE indicates whether the request has an active user transaction, and whether the transaction is capable of being committed.";
			_keywordList.Add(bi.Name, bi);
			// Five labels, the last two marked optional only by brackets, so Count is 5.
			bi = new BuiltInKeyword("HAS_PERMS_BY_NAME", TokenWordType.BuiltInFunction);
			bi.PlainDescription = "HAS_PERMS_BY_NAME(securable, securable_class, permission, [sub-securable], [sub-securable_class])<br/>Evaluates the effective permission of the current user on a securable.";
			bi.Parameters.Add("securable");
			bi.Parameters.Add("securable_class");
			bi.Parameters.Add("permission");
			bi.Parameters.Add("[sub-securable]");
			bi.Parameters.Add("[sub-securable_class]");
			// Last entry. When it returns, construction finishes and Instance can hand out the
			// filled table. A new keyword can go anywhere in this method, following the steps
			// create, describe, add labels, then Add, with a name unique regardless of case.
			_keywordList.Add(bi.Name, bi);
		}

		#endregion Methods
	}
}
