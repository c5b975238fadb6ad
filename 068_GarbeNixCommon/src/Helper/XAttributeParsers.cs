/*
 * Builds parser callbacks for attribute text. Each factory takes a store action and returns a
 * function that parses a string, passes the value to store only on success and returns whether
 * parsing succeeded, so a caller can choose a parser for each attribute type and test the result.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Helper {
	[Localizable(false)]
	public static class XAttributeParsers {

		/// <summary>
		/// Null or empty text fails. Otherwise RelativeOrAbsolute is tried first, and the Absolute
		/// and Relative attempts run only if it fails.
		/// </summary>
		public static Func< String, Boolean > Uri( Action< Uri > store ) {
			return uriValue => {
				if( String.IsNullOrEmpty( uriValue ) ) {
					return false;
				}
				Uri candidateUri;
				if( System.Uri.TryCreate( uriValue, UriKind.RelativeOrAbsolute, out candidateUri ) ) {
					store( candidateUri );
					return true;
				}
				if( System.Uri.TryCreate( uriValue, UriKind.Absolute, out candidateUri ) ) {
					store( candidateUri );
					return true;
				}
				if( System.Uri.TryCreate( uriValue, UriKind.Relative, out candidateUri ) ) {
					store( candidateUri );
					return true;
				}
				return false;
			};
		}

		public static Func< String, Boolean > Guid( Action< System.Guid > store ) {
			return guidValue => {
				System.Guid candidateGuid;
				try {
					// Null input raises ArgumentNullException and malformed text raises
					// FormatException; both become false.
					candidateGuid = new System.Guid( guidValue );
				}
				catch( FormatException ) {
					return false;
				}
				catch( ArgumentNullException ) {
					return false;
				}
				catch( OverflowException ) {
					return false;
				}
				store( candidateGuid );
				return true;
			};
		}

		public static Func< String, Boolean > ByteArray( Action< Byte[] > store ) {
			return byteArrayValue => { // this only works for hex-encoded strings
				// Each pair of hex digits becomes one byte, so "0aFF" gives {0x0A, 0xFF}. An odd
				// length drops the last character, so "abc" gives {0xAB}.
				var retVal = new Byte[ byteArrayValue.Length / 2 ];
				try {
					for( var i = 0; i < byteArrayValue.Length / 2; i++ ) {
						retVal[ i ] = Byte.Parse( byteArrayValue.Substring( i * 2, 2 ), NumberStyles.HexNumber, CultureInfo.InvariantCulture );
					}
				}
				catch( FormatException ) {
					return false;
				}
				catch( OverflowException ) {
					return false;
				}
				catch( ArgumentException ) {
					return false;
				}
				store( retVal );
				return true;
			};
		}

		public static Func< String, Boolean > FileVersion( Action< FileVersion > store ) {
			return fileVersionValue => {
				FileVersion candidateFileVersion;
				try {
					// Only a FormatException from the FileVersion constructor counts as failure
					// here.
					candidateFileVersion = new FileVersion( fileVersionValue );
				}
				catch( FormatException ) {
					return false;
				}
				store( candidateFileVersion );
				return true;
			};
		}

		public static Func< String, Boolean > DateTime( Action< System.DateTime > store ) {
			return dtValue => {
				System.DateTime candidateDateTime;
				// The text must match the pattern with six fraction digits exactly; it is read as
				// UTC, and the stored value has Utc kind.
				if( System.DateTime.TryParseExact( dtValue, "yyyy-MM-dd HH:mm:ss.ffffff", CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal | DateTimeStyles.AdjustToUniversal, out candidateDateTime ) ) {
					store( candidateDateTime );
					return true;
				}
				return false;
			};
		}

		public static Func< String, Boolean > Int32( Action< Int32 > store ) {
			return int32Value => {
				Int32 candidateNumber;
				// NumberStyles.Integer allows surrounding whitespace and a leading sign, but no
				// group separators or decimals; out-of-range values return false instead of
				// throwing.
				if( System.Int32.TryParse( int32Value, NumberStyles.Integer, CultureInfo.InvariantCulture, out candidateNumber ) ) {
					store( candidateNumber );
					return true;
				}
				return false;
			};
		}

		public static Func< String, Boolean > Int64( Action< Int64 > store ) {
			return int64Value => {
				Int64 candidateNumber;
				// Same rules as Int32, with the 64-bit range.
				if( System.Int64.TryParse( int64Value, NumberStyles.Integer, CultureInfo.InvariantCulture, out candidateNumber ) ) {
					store( candidateNumber );
					return true;
				}
				return false;
			};
		}

		public static Func< String, Boolean > Single( Action< Single > store ) {
			return singleValue => {
				Single candidateNumber;
				// NumberStyles.Float accepts a sign, a decimal point and an exponent in invariant
				// form, such as "-1.5e3", but no thousands separators.
				if( System.Single.TryParse( singleValue, NumberStyles.Float, CultureInfo.InvariantCulture, out candidateNumber ) ) {
					store( candidateNumber );
					return true;
				}
				return false;
			};
		}

		public static Func< String, Boolean > Double( Action< Double > store ) {
			return doubleValue => {
				Double candidateNumber;
				if( System.Double.TryParse( doubleValue, NumberStyles.Float, CultureInfo.InvariantCulture, out candidateNumber ) ) {
					store( candidateNumber );
					return true;
				}
				return false;
			};
		}

		public static Func< String, Boolean > Boolean( Action< Boolean > store ) {
			return boolValue => {
				Boolean candidateBool;
				// Boolean.TryParse accepts "True" or "False" in any letter case, with surrounding
				// whitespace.
				if( System.Boolean.TryParse( boolValue, out candidateBool ) ) {
					store( candidateBool );
					return true;
				}
				return false;
			};
		}

		public static Func< String, Boolean > Enumeration< T >( Action< T > store ) where T : struct {
			return enumValue => {
				T candidateValue;
				try {
					// Enum.Parse is case-sensitive and also accepts numeric text. Null input
					// throws ArgumentNullException, which derives from ArgumentException, so it
					// also yields false.
					candidateValue = ( T )Enum.Parse( typeof( T ), enumValue );
				}
				catch( ArgumentException ) {
					return false;
				}
				store( candidateValue );
				return true;
			};
		}
	}
}
