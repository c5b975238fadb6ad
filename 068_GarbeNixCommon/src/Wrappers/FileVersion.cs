using System;
using System.Collections.Generic;
using System.Globalization;

namespace GarbeNix.Common.Wrappers
{
	public class FileVersion : IComparable<FileVersion>
	{
		#region Constructors
		public FileVersion()
		{
			_parts = new int[4];
		}

		public FileVersion( string version )
		{
			if ( string.IsNullOrEmpty( version ) )
			{
				throw new ArgumentNullException( "version" );
			}

			_parts = ParseVersion( version );
		}

		public FileVersion( FileVersion version )
		{
			if ( null == version )
			{
				throw new ArgumentNullException( "version" );
			}

			// Copies into the four-element array made by the field initializer, so the copy shares
			// no storage with the source.
			version._parts.CopyTo( _parts, 0 );
		}
		#endregion

		#region Public Properties
		public static FileVersion MaxValue
		{
			get
			{
				return new FileVersion( "65535.4294967295.18446744073709551615.18446744073709551615" );
			}
		}

		public string PaddedString
		{
			get
			{
				return ToPaddedString();
			}

			set
			{
				_parts = ParseVersion( value );
			}
		}

		/// <summary>
		/// Four entries, major first; trailing parts that were not given stay 0.
		/// </summary>
		private int[] _parts = new int[4];

		/// <summary>
		/// Returns the backing array itself, so writing an element through the list changes this
		/// version, and Add or Remove throws because the array has a fixed size.
		/// </summary>
		public IList<int> Parts
		{
			get
			{
				return _parts;
			}
		}
		#endregion

		#region Operators
		public static bool operator !=( FileVersion leftHandSide, FileVersion rightHandSide )
		{
			// Casting to object compares references and avoids recursing into these overloads.
			// Exactly one null means unequal; both null means equal.
			if ( ( null == (object)leftHandSide ) != ( null == (object)rightHandSide ) )
			{
				return true;
			}

			if ( null == (object)leftHandSide )
			{
				return false;
			}

			return !leftHandSide.Equals( rightHandSide );
		}

		public static bool operator <( FileVersion leftHandSide, FileVersion rightHandSide )
		{
			// Uses the overloaded ==, which handles null through object casts.
			if ( leftHandSide == null )
			{
				throw new ArgumentNullException( "leftHandSide" );
			}

			if ( rightHandSide == null )
			{
				throw new ArgumentNullException( "rightHandSide" );
			}

			// Each part has a fixed width, so ordinal order matches numeric order: 1.10 pads its
			// second part to 0000000010 and sorts after 1.9.
			return string.CompareOrdinal( leftHandSide.ToPaddedString(), rightHandSide.ToPaddedString() ) < 0;
		}

		public static bool operator <=( FileVersion leftHandSide, FileVersion rightHandSide )
		{
			if ( leftHandSide == null )
			{
				throw new ArgumentNullException( "leftHandSide" );
			}

			if ( rightHandSide == null )
			{
				throw new ArgumentNullException( "rightHandSide" );
			}

			return leftHandSide < rightHandSide || leftHandSide.Equals( rightHandSide );
		}

		public static bool operator ==( FileVersion leftHandSide, FileVersion rightHandSide )
		{
			if ( ( null == (object)leftHandSide ) != ( null == (object)rightHandSide ) )
			{
				return false;
			}

			return ( null == (object)leftHandSide ) || leftHandSide.Equals( rightHandSide );
		}

		public static bool operator >( FileVersion leftHandSide, FileVersion rightHandSide )
		{
			if ( leftHandSide == null )
			{
				throw new ArgumentNullException( "leftHandSide" );
			}

			if ( rightHandSide == null )
			{
				throw new ArgumentNullException( "rightHandSide" );
			}

			return string.CompareOrdinal( leftHandSide.ToPaddedString(), rightHandSide.ToPaddedString() ) > 0;
		}

		public static bool operator >=( FileVersion leftHandSide, FileVersion rightHandSide )
		{
			if ( leftHandSide == null )
			{
				throw new ArgumentNullException( "leftHandSide" );
			}

			if ( rightHandSide == null )
			{
				throw new ArgumentNullException( "rightHandSide" );
			}

			return leftHandSide > rightHandSide || leftHandSide.Equals( rightHandSide );
		}
		#endregion

		#region Public Methods
		public int CompareTo( FileVersion other )
		{
			if ( null == other )
			{
				// Any version sorts after null.
				return 1;
			}

			return string.CompareOrdinal( ToPaddedString(), other.ToPaddedString() );
		}

		public override bool Equals( object obj )
		{
			var version = obj as FileVersion;
			// Comparing padded strings makes 1.2 equal to 1.2.0.0.
			return null != version && ToPaddedString().Equals( version.ToPaddedString() );
		}

		public override int GetHashCode()
		{
			return ToString().GetHashCode();
		}

		public string ToPaddedString()
		{
			// Widths are 5, 10, 20 and 20 digits. For example, 1.2 becomes
			// 00001|0000000002|00000000000000000000|00000000000000000000.
			return string.Format( CultureInfo.InvariantCulture, "{0:D5}|{1:D10}|{2:D20}|{3:D20}", _parts[0], _parts[1], _parts[2], _parts[3] );
		}

		public override string ToString()
		{
			return string.Format( CultureInfo.CurrentCulture, "{0}.{1}.{2}.{3}", _parts[0], _parts[1], _parts[2], _parts[3] );
		}
		#endregion

		#region Private Methods
		private static int[] ParseVersion( string version )
		{
			var parts = new int[4];
			// Surrounding whitespace is trimmed. Empty segments, as in 1..2 or 1., fail below.
			string[] stringParts = version.Trim().Split( '.' );
			if ( stringParts.Length > 4 )
			{
				throw new FormatException();
			}

			int partCount = 0;
			foreach ( string part in stringParts )
			{
				if ( string.IsNullOrEmpty( part ) )
				{
					throw new FormatException();
				}

				int partAsInt;
				if ( !int.TryParse( part, out partAsInt ) )
				{
					throw new FormatException();
				}

				// Each part must be between 0 and 65535, so 1.70000 throws. Fewer than four parts
				// leave the rest zero, so 3.1 gives [3, 1, 0, 0].
				if ( partAsInt < 0 || partAsInt > 65535 )
				{
					throw new FormatException();
				}

				parts[partCount++] = partAsInt;
			}

			return parts;
		}
		#endregion
	}
}
