/*
 * Holds the editor's abbreviation table. Each AutoReplaceEntry is stored under its Find text in a
 * dictionary that ignores case, and Find looks up a typed word to get the entry whose Replacement
 * should be inserted. The parameterless constructor seeds a set of SQL shortcuts, while the other
 * constructor accepts any sequence. Enumeration yields the stored entries in dictionary order, not
 * input order.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace GarbeNix.SqlEditor.EditorServices
{
	public class AutoReplaceEntries : IEnumerable<AutoReplaceEntry>
	{
		#region Fields (1) 

		/// <summary>
		/// Keyed by Find with OrdinalIgnoreCase, so "SSF" and "ssf" resolve to the same entry.
		/// </summary>
		private readonly Dictionary<string, AutoReplaceEntry> _entries = new Dictionary<string, AutoReplaceEntry>(StringComparer.OrdinalIgnoreCase);

		#endregion Fields 

		#region Constructors (2) 

		public AutoReplaceEntries(IEnumerable<AutoReplaceEntry> entries)
		{
			if (entries == null)
				throw new ArgumentNullException("entries");

			foreach (AutoReplaceEntry e in entries)
			{
				// This uses indexer assignment, not Add, so when two entries share a Find text
				// (ignoring case) the later one replaces the earlier one instead of throwing.
				_entries[e.Find] = e;
			}
		}

		/// <summary>
		/// The last three defaults are marked tab-expansion-only. In their multi-line replacements,
		/// \n breaks lines and \t indents the body line.
		/// </summary>
		public AutoReplaceEntries()
			: this(new[]
				{
					new AutoReplaceEntry("ssf", "SELECT * FROM"),
					new AutoReplaceEntry("cj", "CROSS JOIN"),
					new AutoReplaceEntry("ii", "INSERT INTO"),
					new AutoReplaceEntry("df", "DELETE FROM"),
					new AutoReplaceEntry("fj", "FULL JOIN"),
					new AutoReplaceEntry("foj", "FULL OUTER JOIN"),
					new AutoReplaceEntry("ij", "INNER JOIN"),
					new AutoReplaceEntry("lj", "LEFT JOIN"),
					new AutoReplaceEntry("loj", "LEFT OUTER JOIN"),
					new AutoReplaceEntry("rj", "RIGHT JOIN"),
					new AutoReplaceEntry("roj", "RIGHT OUTER JOIN"),
					new AutoReplaceEntry("scf", "SELECT COUNT(*) FROM"),
					new AutoReplaceEntry("st100", "SELECT TOP 100 * FROM"),
					new AutoReplaceEntry("gb", "GROUP BY"),
					new AutoReplaceEntry("ob", "ORDER BY"),
					new AutoReplaceEntry("ctr", "COMMIT TRANSACTION"),
					new AutoReplaceEntry("btr", "BEGIN TRANSACTION"),
					new AutoReplaceEntry("rtr", "ROLLBACK TRANSACTION"),
					new AutoReplaceEntry("pkc", "PRIMARY KEY CLUSTERED"),
					new AutoReplaceEntry("pkn", "PRIMARY KEY NONCLUSTERED"),
					new AutoReplaceEntry("ii11", "[int] IDENTITY (1, 1)"),
					new AutoReplaceEntry("bi11", "[bigint] IDENTITY (1, 1)"),
					new AutoReplaceEntry("ca", "CROSS APPLY"),
					new AutoReplaceEntry("begin", "BEGIN\n\t\nEND", true),
					new AutoReplaceEntry("while", "WHILE\nBEGIN\n\t\nEND", true),
					new AutoReplaceEntry("case", "CASE WHEN \nTHEN \nELSE \nEND", true),
				})
		{
		}

		#endregion Constructors 

		#region Methods (3) 

		// Public Methods (2) 

		public AutoReplaceEntry Find(string text)
		{
			// Null or empty text returns null before the lookup, so callers get null both for a
			// blank word and for an unknown abbreviation.
			if (string.IsNullOrEmpty(text))
				return null;

			AutoReplaceEntry e;
			if (!_entries.TryGetValue(text, out e))
				return null;

			return e;
		}

		public IEnumerator<AutoReplaceEntry> GetEnumerator()
		{
			return _entries.Values.GetEnumerator();
		}

		// Private Methods (1) 

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}

		#endregion Methods 
	}
}
