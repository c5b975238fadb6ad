using System;
using System.IO;
using System.Text.RegularExpressions;

namespace GarbeNix.LegiTest.Core.Helper
{
	/// <summary>
	/// Helper class to check files.
	/// </summary>
	public static class FileHelper
	{
		/// <summary>
		/// Counts the lines of a file.
		/// </summary>
		/// <param name="fileName">Name of the file.</param>
		/// <returns>Number of lines.</returns>
		public static int CountLines(string fileName)
		{
			using (var reader = new StreamReader(fileName))
			{
				int lines = 0;
				// A final line without a trailing newline still counts, and an empty file gives 0.
				while (reader.ReadLine() != null)
				{
					lines++;
				}
				return lines;
			}
		}

		/// <summary>
		/// Counts all the matches of a file.
		/// </summary>
		/// <param name="fileName">Name of the file to search.</param>
		/// <param name="regularExpression">The regular expression.</param>
		/// <param name="lineByLine">if set to <c>true</c> each line is an operation. This is performantter.</param>
		/// <returns>The matches count.</returns>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "ByLine", Justification = "Is correct.")]
		public static int CountMatches(string fileName, string regularExpression, bool lineByLine)
		{
			// Multiline only changes ^ and $ to match at line breaks in whole-text mode; per-line
			// mode already treats each line as the whole input.
			var pattern = new Regex(regularExpression, RegexOptions.Compiled | (lineByLine ? RegexOptions.None : RegexOptions.Multiline));

			if (lineByLine)
			{
				using (var reader = new StreamReader(fileName))
				{
					int counts = 0;
					string line;
					while ((line = reader.ReadLine()) != null)
					{
						// Matches cannot span lines in this mode, so a pattern that crosses a line
						// break counts differently from whole-file mode.
						counts += pattern.Matches(line).Count;
					}
					return counts;
				}
			}

			// The whole file is loaded into memory, so large files cost more here than in per-line
			// mode.
			string content = File.ReadAllText(fileName);
			return pattern.Matches(content).Count;
		}

		/// <summary>
		/// Compares the content of two files.
		/// </summary>
		/// <param name="left">The left.</param>
		/// <param name="right">The right.</param>
		/// <param name="ignoreCase">if set to <c>true</c> [ignore case].</param>
		/// <param name="trimSpaces">if set to <c>true</c> [trim spaces].</param>
		/// <param name="ignoreLineEndings">if set to <c>true</c> [ignore line endings].</param>
		/// <returns>
		///   <c>true</c> if [the comparision succeeds] [the specified left]; otherwise, <c>false</c>.
		/// </returns>
		public static bool CompareContent(string left, string right, bool ignoreCase, bool trimSpaces, bool ignoreLineEndings)
		{
			var stringComparer = GarbeNix.LegiTest.DataComparison.Comparison.ValueComparerFactory.CreateStringComparer(
				ignoreCase: ignoreCase, 
				trimSpaces: trimSpaces, 
				ignoreLineEndings: ignoreLineEndings);

            // Only a Pass result counts as equal; any other comparison outcome returns false.
            return stringComparer(left, right) == GarbeNix.LegiTest.DataComparison.Comparison.ValueComparisonResult.Equal;
		}
	}
}
