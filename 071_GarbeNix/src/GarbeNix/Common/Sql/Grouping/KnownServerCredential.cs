/*
 * Holds a user name, a password and an integrated-security flag, plus a Used flag, and round-trips
 * them through a "Credential" XML element. Equality compares the password and user name ignoring
 * case, and the integrated-security flag must match. Used plays no part in equality or hashing.
 * ToString picks a resource text depending on the integrated-security flag.
 */
#region Using

using System;
using System.Globalization;
using System.Xml.Linq;
using BatchRunner;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

#endregion

namespace GarbeNix.Common.Sql.Grouping
{
	public class KnownServerCredential : IEquatable<KnownServerCredential>, IXElementSerializable
	{
		public KnownServerCredential()
		{
			UserName = string.Empty;
			Password = string.Empty;
		}

		/// <summary>
		/// Copies the three credential values but sets Used to false, so a clone always starts
		/// unmarked.
		/// </summary>
		public KnownServerCredential( KnownServerCredential objectToClone )
		{
			if( objectToClone == null )
			{
				throw new ArgumentNullException( "objectToClone" );
			}

			Password = objectToClone.Password;
			UserName = objectToClone.UserName;
			UseIntegratedSecurity = objectToClone.UseIntegratedSecurity;
			Used = false;
		}

		public KnownServerCredential( string userName, string password, bool useIntegratedSecurity )
		{
			Password = password;
			UserName = userName;
			UseIntegratedSecurity = useIntegratedSecurity;
		}

		internal KnownServerCredential( XElement element )
		{
			FromXElement( element );
		}

		public string Password { get; set; }
		public bool Used { get; set; }
		public bool UseIntegratedSecurity { get; set; }
		public string UserName { get; set; }

		public static bool operator !=( KnownServerCredential left, KnownServerCredential right )
		{
			return !( left == right );
		}

		public static bool operator ==( KnownServerCredential left, KnownServerCredential right )
		{
			// One reference check covers both "same instance" and "both null"; after it, a null
			// left means the right is not null, so the result is false.
			if( (object)left == (object)right )
			{
				return true;
			}

			if( (object)left == null )
			{
				return false;
			}

			return left.Equals( right );
		}

		public bool Equals( KnownServerCredential other )
		{
			// Used is not compared, so two credentials that differ only in Used are equal.
			return (object)other != null &&
				string.Equals( other.Password, Password, StringComparison.OrdinalIgnoreCase ) &&
				string.Equals( other.UserName, UserName, StringComparison.OrdinalIgnoreCase ) &&
				other.UseIntegratedSecurity == UseIntegratedSecurity;
		}

		public override bool Equals( object obj )
		{
			return Equals( obj as KnownServerCredential );
		}

		public void FromXElement( XElement element )
		{
			element.StoreChildAttribute( "username", s => UserName = s );
			element.StoreChildAttribute( "password", s => Password = s );
			element.ParseChildAttribute( "integratedSecurity", XAttributeParsers.Boolean( x => UseIntegratedSecurity = x ) );
		}

		public override int GetHashCode()
		{
			// Nulls hash as empty strings so hashing never throws. The ignore-case comparer keeps
			// equal objects on equal hashes, and the flag adds 1 or 2 to the XOR.
			return StringComparer.OrdinalIgnoreCase.GetHashCode( Password ?? string.Empty ) ^
				StringComparer.OrdinalIgnoreCase.GetHashCode( UserName ?? string.Empty ) ^
				( UseIntegratedSecurity ? 1 : 2 );
		}

		public override string ToString()
		{
			// Only the user name is formatted into the text; the password is never shown.
			if( UseIntegratedSecurity == false )
			{
				return string.Format( CultureInfo.CurrentCulture, GridResources.KnownServerCredential_Using_SQL_User___0__, UserName );
			}

			return GridResources.KnownServerCredential_Using_Integrated_Security;
		}

		public XElement ToXElement()
		{
			return new XElement( "Credential",
				UserName.ToXAttribute( "username" ),
				Password.ToXAttribute( "password" ),
				UseIntegratedSecurity.ToXAttribute( "integratedSecurity" ) );
		}
	}
}
