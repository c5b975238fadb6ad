/*
 * String helpers that split text into lines or fields, strip unwanted characters and build CSV
 * fields. The qualifier-aware Split walks the text once and tracks nesting depth, so delimiters
 * inside qualifiers stay part of the field.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace GarbeNix.Common.Helper {
	public static partial class StringExtensions {
		#region Constants and Fields

		public const String CommaSeparator = ",";
		public const Char DefaultCsvDelimiter = ',';
		public const String DefaultCsvDelimiterString = ",";
		/// <summary>
		/// Splitting on this array breaks only on the full CR LF pair, so a lone LF stays inside a
		/// line.
		/// </summary>
		private static readonly String[] DoubleLineSeparators = new String[] { "\r\n" };

		#endregion

		#region Public Methods

		/// <summary>
		/// Empty entries are removed, so "a\r\n\r\nb" yields "a" and "b".
		/// </summary>
		public static IEnumerable< String > FromCsv( this String csvContents ) {
			if( csvContents == null ) {
				throw new ArgumentNullException( "csvContents" );
			}
			return csvContents.Split( DoubleLineSeparators, StringSplitOptions.RemoveEmptyEntries );
		}

		public static IEnumerable< String > FromCsv( this String csvContents, String separator ) {
			if( csvContents == null ) {
				throw new ArgumentNullException( "csvContents" );
			}
			if( String.IsNullOrEmpty( separator ) ) {
				throw new ArgumentException( ApplicationResources.StringCannotBeNullOrEmpty, "separator" );
			}
			return csvContents.Split( new[] { separator }, StringSplitOptions.RemoveEmptyEntries );
		}

		/// <summary>
		/// Calls Replace once for each character reported by Path.GetInvalidFileNameChars.
		/// </summary>
		public static String GetSafeFileName( this String fileName, Char replacementCharacter ) {
			return Path.GetInvalidFileNameChars().Aggregate( fileName, ( current, fileNameChar ) => current.Replace( fileNameChar, replacementCharacter ) );
		}

		/// <summary>
		/// Splits on CR and LF separately and removes empty entries, so CR LF counts as one break
		/// and blank lines disappear. Null or empty input gives an empty sequence.
		/// </summary>
		public static IEnumerable< String > Lines( this String input ) {
			if( !String.IsNullOrEmpty( input ) ) {
				return input.Split( new Char[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries );
			}
			return Enumerable.Empty< String >();
		}

		public static String RemoveNullCharacters( this String contents ) {
			return RemoveNullCharacters( contents, String.Empty );
		}

		/// <summary>
		/// A null contents returns null, but a null replacement throws, and this check runs even
		/// when contents is null.
		/// </summary>
		public static String RemoveNullCharacters( this String contents, String replacementValue ) {
			if( replacementValue == null ) {
				throw new ArgumentNullException( "replacementValue" );
			}
			return contents != null ? contents.Replace( '\0'.ToString( CultureInfo.InvariantCulture ), replacementValue ) : null;
		}

		/// <summary>
		/// Because this is an iterator, nothing runs until enumeration starts, including the
		/// qualifier-length check. qualifiers[0] opens a group and qualifiers[1] closes it; the
		/// closer is tested first, so a single character used for both toggles the depth. With
		/// delimiter ',' and qualifiers "()", "a,(b,c),,d" yields "a", "(b,c)", "d", or "a",
		/// "(b,c)", "", "d" when includeEmpty is set.
		/// </summary>
		public static IEnumerable< String > Split( this String valueToSplit, Char delimiter, String qualifiers, Boolean includeEmpty = false ) {
			if( qualifiers.Length != 2 ) {
				throw new ArgumentException( ApplicationResources.StringMustBeTwoCharactersLong, qualifiers );
			}
			Int32 startPoint = 0, depth = 0;
			for( var i = 0; i < valueToSplit.Length; i++ ) {
				if( depth > 0 && valueToSplit[ i ] == qualifiers[ 1 ] ) {
					depth--;
				} else if( valueToSplit[ i ] == qualifiers[ 0 ] ) {
					depth++;
				}
				if( depth == 0 && valueToSplit[ i ] == delimiter ) {
					var substring = valueToSplit.Substring( startPoint, i - startPoint );
					if( includeEmpty || !String.IsNullOrEmpty( substring ) ) {
						yield return substring;
					}
					startPoint = i + 1;
				}
			}
			// The text after the last top-level delimiter is emitted here and is also subject to
			// includeEmpty.
			var lastString = valueToSplit.Substring( startPoint, valueToSplit.Length - startPoint );
			if( includeEmpty || !String.IsNullOrEmpty( lastString ) ) {
				yield return lastString;
			}
		}

		public static String ToCsvField( this String value ) {
			return value.ToDelimitedField( DefaultCsvDelimiter );
		}
		#endregion
	}
}
