using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Text;
using System.Text.RegularExpressions;
using GarbeNix.Common.Sql.Parsing;

namespace GarbeNix.Common.Sql
{
	/// <summary>
	/// Sql string helper class
	/// </summary>
	public static class StringExtensions
	{
		/// <summary>
		/// Removes the '[' and ']' characters that delimit an sql qualified identifier, then converts
		/// any pairs of rectangle brackets (']]') or double quotes ('""') remaining into single characters.
		/// </summary>
		/// <param name="identifier">A qualified sql identifier</param>
		public static string RemoveEnclosingDelimiters(this string identifier)
		{
			// A null identifier passes straight through as null rather than throwing.
			if (identifier == null)
				return null;
			// strlen is the length of the inner text once both end characters are dropped, so
			// "[a]" gives 1 and "a" gives -1.
			int strlen = identifier.Length - 2;
			// Strings of two characters or fewer are returned unchanged, so "[]" and "\"\"" are
			// not stripped to an empty string.
			if (strlen < 1)
				return identifier;

			char firstChar = identifier[0];
			char lastChar = identifier[strlen + 1];

			// Only the pair matching the outer delimiter is collapsed; a doubled quote inside
			// brackets stays doubled.
			if ((firstChar == '[') && (lastChar == ']'))
				return identifier.Substring(1, strlen).Replace("]]", "]");
			if ((firstChar == '"') && (lastChar == '"'))
				return identifier.Substring(1, strlen).Replace("\"\"", "\"");
			return identifier;
		}

		/// <summary>
		/// This function separates the identifier into parts using '.' as a delimiter, then
		/// delimits each part using brackets and reconstitues the identifer
		/// </summary>
		/// <param name="identifier">the identifier</param>
		public static string ReconstituteSqlIdentifier(this string identifier)
		{
			// A null identifier makes the split return null, and the loop then throws.
			string[] parts = identifier.SplitToSqlIdentifierParts();
			var sb = new StringBuilder(64);
			bool first = true;
			foreach (string thispart in parts)
			{
				if (!first)
					sb.Append(".");
				first = false;
				sb.Append(DelimitSqlIdentifier(thispart));
			}
			return sb.ToString();
		}

		/// <summary>
		/// This function separates the identifier into parts using '.' as a delimiter, then
		/// delimits each part using brackets if needed and reconstitues the identifer
		/// </summary>
		/// <param name="identifier">the identifier</param>
		public static string ReconstituteSqlIdentifierWithNoDelimitation(this string identifier)
		{
			string[] parts = identifier.SplitToSqlIdentifierParts();
			var sb = new StringBuilder(64);
			bool first = true;
			foreach (string thispart in parts)
			{
				if (!first)
					sb.Append(".");
				first = false;
				// Parts that are already valid natural identifiers are left bare, and all other
				// parts get bracketed.
				sb.Append(SqlWordIdentifier.IsValidNaturalIdentifier(thispart)
								? thispart
								: DelimitSqlIdentifier(thispart));
			}
			return sb.ToString();
		}

		/// <summary>
		/// Separates an SQL identifier into its parts and removes all delimiters
		/// </summary>
		/// <param name="identifier">identifier to process</param>
		[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Undelimit", Justification = "Spelling is correct. - QRT: Really?")]
		public static string UndelimitSqlIdentifier(this string identifier)
		{
			string[] parts = identifier.SplitToSqlIdentifierParts();
			var sb = new StringBuilder(64);
			bool first = true;
			foreach (string part in parts)
			{
				if (!first)
					sb.Append(".");
				first = false;
				// The parts are already undelimited, so a part containing '.' is rejoined as plain
				// dots and can no longer be told apart from a separator.
				sb.Append(part);
			}

			return sb.ToString();
		}

		/// <summary>
		/// adds in the needed brackets if none are present to keep sql from throwing an error
		/// </summary>
		/// <param name="identifier">the identifier</param>
		public static string DelimitSqlIdentifier(this string identifier)
		{
			if (identifier == null)
				return null;
			// Text already wrapped in brackets, and the "*" wildcard, are returned as they are;
			// other text has any ']' doubled so the closing bracket stays unambiguous.
			if ((identifier.StartsWith("[", StringComparison.Ordinal) && identifier.EndsWith("]", StringComparison.Ordinal)) || identifier == "*")
				return identifier;
			return "[" + identifier.Replace("]", "]]") + "]";
		}

		/// <summary>
		/// changes string literals to delimited identifiers for SQLCommand.Columns() object
		/// </summary>
		/// <param name="identifier">the identifier</param>
		public static string ChangeStringToDelimitedIdentifier(this string identifier)
		{
			if (identifier == null)
				return null;
			if (identifier == "*")
				return identifier;
			// A single-quoted literal loses its quotes before bracketing, so "'a]b'" becomes
			// "[a]]b]". The length check stops a lone "'" from counting as both quotes.
			if (identifier.Length > 1 && identifier.StartsWith("'", StringComparison.Ordinal) && identifier.EndsWith("'", StringComparison.Ordinal))
				return "[" + identifier.Substring(1, identifier.Length-2).Replace("]", "]]") + "]";
			return "[" + identifier.Replace("]", "]]") + "]";
		}

		/// <summary>
		/// Process the given SQL identifier so that it has square bracket delimiters, except where the identifer is qualifyOnlyIfNecessary
		/// and is a valid natural identifier.
		/// </summary>
		/// <param name="identifier">SQL identifier to process</param>
		/// <param name="qualifyOnlyIfNecessary">True if identifier is to be bracketed only if neccessary</param>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Argument is validated.")]
		public static string DelimitSqlIdentifier(this string identifier, bool qualifyOnlyIfNecessary)
		{
			// The non-short-circuit '&' still evaluates both sides; a null or empty identifier
			// yields an empty string only when bracketing on need.
			if (string.IsNullOrEmpty(identifier) & qualifyOnlyIfNecessary) return string.Empty;
			if (identifier != null && ((identifier.StartsWith("[", StringComparison.Ordinal) && identifier.EndsWith("]", StringComparison.Ordinal)) || identifier == "*"))
				return identifier;
			if (qualifyOnlyIfNecessary)
				return SqlWordIdentifier.IsValidNaturalIdentifier(identifier)
								? identifier
								: "[" + identifier.Replace("]", "]]") + "]";

			// Do not check for only if necessary, if we've reached it this far.
			return identifier != null ? "[" + identifier.Replace("]", "]]") + "]" : null;
		}

		/// <summary>
		/// This function removes the brackets that are equalised around an expression, allowing for presence of whitespace characters too.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Equalised", Justification = "Spelling is correct")]
		public static string RemoveEqualisedBrackets(this string expression)
		{
			return RemoveEqualisedBrackets(expression, false);
		}

		/// <summary>
		/// This function removes the brackets that are equalised around an expression, allowing for presence of whitespace characters too.
		/// This function can be adjusted to remove unnecessary brackets (around numbers), to allow for better comparison and
		/// parsing.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Equalised", Justification = "Spelling is correct")]
		public static string RemoveEqualisedBrackets(this string expression, bool forComparison)
		{
			string output = expression;

			// Check for brackets at each end of the expression.
			while (output.StartsWith("(", StringComparison.Ordinal) && output.EndsWith(")", StringComparison.Ordinal) && output.Length > 2)
			{
				output = output.Substring(1, output.Length - 2);
			}

			bool finishedVerbose = false;
			int outputLength = output.Length;

			// First remove brackets around numbers.
			while (!finishedVerbose)
			{
				// This removes brackets around a number only where it sits between ')' or ','
				// delimiters, for example ",(5)," gives ",5,". It repeats until the length stops
				// changing, so nested "((5))" unwraps fully.
				output = Regex.Replace(output,
					@"(?<=[),]\s*)\(((0x)*[0-9]+(\.[0-9]*([DE][0-9]*)?)*)\)(?=\s*[),])",	// Includes hex.
					"$1",
					RegexOptions.Compiled
				);
				finishedVerbose = outputLength == output.Length;
				outputLength = output.Length;
			}

			// Now remove brackets around numbers anywhere if required.
			if (forComparison)
			{
				finishedVerbose = false;
				outputLength = output.Length;

				while (!finishedVerbose)
				{
					// For comparison, numbers lose their brackets in any position, so "(1)+(2)"
					// gives "1+2".
					output = Regex.Replace(output,
						@"\(((0x)*[0-9]+(\.[0-9]*([DE][0-9]*)?)*)\)",		// Includes hex.
						"$1",
						RegexOptions.Compiled
					);
					finishedVerbose = outputLength == output.Length;
					outputLength = output.Length;
				}
			}

			// Then pad out with any missing bracket.
			while (true)
			{
				bool lengthsAreEqual = true;
				int bracketDepth = 0;
				// Check how many brackets are needed to put into place on each side.
				foreach (char c in output)
				{
					if (c == '(') bracketDepth++;
					else if (c == ')') bracketDepth--;
					else if (bracketDepth < 0)
					{
						// The flag starts true, so negating it here always sets it false.
						lengthsAreEqual = !lengthsAreEqual;
						break;
					}
				}

				if (lengthsAreEqual)
					break;

				output = "(" + output + ")";
			}

			return output;
		}

		/// <summary>
		/// Adds an escape character in front of a single quote to prevent SQL injection
		/// </summary>
		/// <param name="input">The input string for escaping quotes</param>
		/// <returns>The input string with added single quote escape characters.</returns>
		public static string EscapeSqlQuotes(this string input)
		{
			if (input == null) return null;
			return input.Replace("'", "''");
		}

		/// <summary>
		/// Create a unique string by appending an ascending integer value to the base value
		/// as many times as necessary.
		/// </summary>
		/// <param name="baseValue">The base value.</param>
		/// <param name="clashPredicate">The clash predicate.</param>
		/// <returns>A string value which does not results in a true return from the clash predicate</returns>
		/// <remarks>
		/// This function increments through all int values so should prove automatically unique in all
		/// cases where the clash predicate does not return <c>true</c> for a value including baseValue
		/// </remarks>
		public static string CreateUniqueName(this string baseValue, Func<string, bool> clashPredicate)
		{
			if (clashPredicate == null) throw new ArgumentNullException("clashPredicate");

			// The base value is returned unchanged when it does not clash; suffixes start at 2, so
			// the second name is "name 2".
			if (!clashPredicate(baseValue))
				return baseValue;

			int index = 2;
			string finalValue = string.Format(System.Globalization.CultureInfo.InvariantCulture,
				"{0} {1}", baseValue, index);
			// The loop stops at int.MaxValue, so if every candidate clashes, the last candidate is
			// returned even though it clashes.
			while (clashPredicate(finalValue) && index < int.MaxValue)
			{
				index++;
				// The first candidate is formatted with the invariant culture and later ones with
				// the current culture.
				finalValue = string.Format(System.Globalization.CultureInfo.CurrentCulture,
					"{0} {1}", baseValue, index);
			}

			return finalValue;
		}

		/// <summary>
		/// Create a unique string by appending an ascending integer value to the base value
		/// as many times as necessary.
		/// </summary>
		/// <param name="baseValue">The base value.</param>
		/// <param name="existingValues">List of existing values to test that the result is not them</param>
		/// <param name="comparer">The comparer to use</param>
		/// <returns>A string value which is not found in the set specified by existingValues</returns>
		/// <remarks>
		/// This function increments through all int values so should prove automatically unique in all
		/// cases.
		/// </remarks>
		public static string CreateUniqueName(this string baseValue, IEnumerable<string> existingValues, StringComparer comparer)
		{
			// A null existingValues makes the HashSet constructor throw; a null comparer uses the
			// default comparer.
			var existingValueSet = new HashSet<string>(existingValues, comparer);
			return baseValue.CreateUniqueName(existingValueSet.Contains);
		}

		/// <summary>
		/// Create a unique string by appending an ascending integer value to the base value
		/// as many times as necessary.
		/// </summary>
		/// <param name="baseValue">The base value.</param>
		/// <param name="set">Set of existing values to test that the result is not them</param>
		/// <returns>A string value which is not found in the set specified by set</returns>
		/// <remarks>
		/// This function increments through all int values so should prove automatically unique in all
		/// cases.
		/// </remarks>
		public static string CreateUniqueName(this string baseValue, ISet<string> set)
		{
			return baseValue.CreateUniqueName(set.Contains);
		}

		private enum StringState { Default, Identifier, QuotedIdentifier }

		/// <summary>
		/// SQL does not create objects starting with '[' or '"'so we are safe using these as our string delimiters
		/// </summary>
		public static string[] SplitToSqlIdentifierParts(this string identifier)
		{
			return identifier.SplitToSqlIdentifierParts(out _);
		}

		/// <summary>
		/// SQL does not create objects starting with '[' or '"'so we are safe using these as our string delimiters
		/// </summary>
		public static string[] SplitToSqlIdentifierParts(this string identifier, out int[] indexes)
		{
			if (identifier == null)
			{
				indexes = new int[0];
				return null;
			}

			var sb = new StringBuilder(64);
			int n = identifier.Length;
			var state = StringState.Default;
			var strings = new List<string>();					// Final collection of strings.
			// indexes holds the start offset of each part, taken from each '.' seen outside
			// delimiters.
			var stringIndexes = new List<int> { 0 };	// First index is always 0.
			// Identifiers shorter than three characters are returned as a single part without
			// parsing, so "a." stays as one part.
			if (n < 3)
			{
				strings.Add(identifier);
				indexes = stringIndexes.ToArray();
				return strings.ToArray();
			}

			for (int i = 0; i < n; i++)
			{
				char ch = identifier[i];
				switch (state)
				{
					case StringState.Default:
						switch (ch)
						{
							case '"':
								state = StringState.QuotedIdentifier;
								break;
							case '.':
								// Splitting on '.' happens only outside brackets and quotes, so
								// "[a.b].c" gives "a.b" and "c".
								strings.Add(sb.ToString());
								stringIndexes.Add(i + 1);
								sb.Length = 0;
								break;
							case '[':
								state = StringState.Identifier;
								break;
							default:
								sb.Append(ch);
								break;
						}
						break;
					case StringState.Identifier:
					{
						// Inside brackets, "]]" stands for a literal ']' and the second character
						// is skipped; a single ']' closes the part.
						char nextc = i < n - 1 ? identifier[i + 1] : '\0';
						if (ch == ']')
						{
							if (nextc == ']')
							{
								sb.Append(ch);
								i++;
							}
							else
								state = StringState.Default;
						}
						else
							sb.Append(ch);
						break;
					}
					case StringState.QuotedIdentifier:
					{
						char nextc = i < n - 1 ? identifier[i + 1] : '\0';
						if (ch == '"')
						{
							if (nextc == '"')
							{
								sb.Append(ch);
								i++;
							}
							else
								state = StringState.Default;
						}
						else
							sb.Append(ch);
						break;
					}
				}
			}

			// A trailing '.' or an empty final part adds no string, so the parts and indexes
			// arrays can differ in length.
			if (sb.Length > 0)
				strings.Add(sb.ToString());

			indexes = stringIndexes.ToArray();
			return strings.ToArray();
		}
	}
}
