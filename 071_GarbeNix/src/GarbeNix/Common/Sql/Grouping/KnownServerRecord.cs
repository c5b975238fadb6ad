#region Using

using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Sql.ConnectivityChecking;
using GarbeNix.Common.Sql.Helper;

#endregion

namespace GarbeNix.Common.Sql.Grouping
{
	/// <summary>
	/// A server of the database list, with the credentials that reach it and the names of its
	/// databases. Two records are equal when their server names are equal, ignoring case.
	/// </summary>
	public class KnownServerRecord : IEquatable<KnownServerRecord>, IXElementSerializable
	{
		public KnownServerRecord( string serverName )
		{
			ServerName = serverName;
			Credentials = new List<KnownServerCredential>();
			DatabaseNames = new List<string>();
		}

		public KnownServerRecord( KnownServerRecord objectToClone )
			: this( objectToClone == null ? null : objectToClone.ServerName )
		{
			if( objectToClone == null )
			{
				throw new ArgumentNullException( "objectToClone" );
			}

			Credentials.AddRange( objectToClone.Credentials.Select( x => new KnownServerCredential( x ) ) );
			DatabaseNames.AddRange( objectToClone.DatabaseNames );
			Available = objectToClone.Available;
		}

		internal KnownServerRecord( XElement element )
			: this( string.Empty )
		{
			FromXElement( element );
		}

		public bool Available { get; set; }

		public KnownServerCredential ChosenCredential { get; set; }

		public List<KnownServerCredential> Credentials { get; private set; }

		public List<string> DatabaseNames { get; private set; }

		public string ServerName { get; set; }

		public static bool operator !=( KnownServerRecord left, KnownServerRecord right )
		{
			return !( left == right );
		}

		public static bool operator ==( KnownServerRecord left, KnownServerRecord right )
		{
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

		public bool Equals( KnownServerRecord other )
		{
			return (object)other != null && string.Equals( other.ServerName, ServerName, StringComparison.OrdinalIgnoreCase );
		}

		public override bool Equals( object obj )
		{
			return Equals( obj as KnownServerRecord );
		}

		public override int GetHashCode()
		{
			return StringComparer.OrdinalIgnoreCase.GetHashCode( ServerName ?? string.Empty );
		}

		/// <summary>
		/// Reads the names of the server's databases with its first credential. A server that
		/// cannot be reached is marked unavailable and keeps its names.
		/// </summary>
		public void LoadDatabaseList()
		{
			if( Credentials.Count == 0 )
			{
				return;
			}

			try
			{
				var names = ServerHelper.GetDatabaseNames( ConnectionString( Credentials[0] ) ).ToList();
				DatabaseNames.Clear();
				DatabaseNames.AddRange( names );
				Available = true;
			}
			catch( SqlException )
			{
				Available = false;
			}
		}

		/// <summary>
		/// Connects with each credential in turn until one succeeds, then reports the databases
		/// found on the server that the record lacks and those it holds that are gone. A server
		/// that no credential reaches is marked unavailable and reports nothing.
		/// </summary>
		public ConnectivityCheckResult[] TestDatabases()
		{
			var results = new List<ConnectivityCheckResult>();
			Available = false;
			foreach( var credential in Credentials )
			{
				var testResult = ConnectivityTester.TestConnection( ConnectionString( credential ) );
				if( testResult.Status != ConnectivityTestStatus.ConnectedOk )
				{
					continue;
				}

				Available = true;
				var found = testResult.FoundDatabaseNames.ToList();
				found.Where( x => !DatabaseNames.Contains( x, StringComparer.OrdinalIgnoreCase ) )
					.Each( x => results.Add( new ConnectivityCheckDatabaseAdded( this, x ) ) );
				DatabaseNames.Where( x => !found.Contains( x, StringComparer.OrdinalIgnoreCase ) )
					.Each( x => results.Add( new ConnectivityCheckDatabaseRemoved( this, x ) ) );
				break;
			}

			return results.ToArray();
		}

		public void FromXElement( XElement element )
		{
			if( element == null )
			{
				throw new ArgumentNullException( "element" );
			}

			element.StoreChildAttribute( "serverName", s => ServerName = s );
			var credentials = element.Elements( "Credentials" ).FirstOrDefault();
			if( credentials != null )
			{
				credentials.Elements().Each( x => Credentials.Add( new KnownServerCredential( x ) ) );
			}

			var databases = element.Elements( "Databases" ).FirstOrDefault();
			if( databases != null )
			{
				databases.Elements().Each( x => DatabaseNames.Add( x.Value ) );
			}
		}

		public override string ToString()
		{
			return ServerName;
		}

		public XElement ToXElement()
		{
			var credentials = new XElement( "Credentials" );
			Credentials.Each( x => credentials.Add( x.ToXElement() ) );
			var databases = new XElement( "Databases" );
			DatabaseNames.Each( x => databases.Add( new XElement( "Database", x ) ) );

			return new XElement( "KnownServer",
				ServerName.ToXAttribute( "serverName" ),
				credentials,
				databases );
		}

		private string ConnectionString( KnownServerCredential credential )
		{
			var csb = new SqlConnectionStringBuilder
				{
					DataSource = ServerName ?? string.Empty,
					IntegratedSecurity = credential.UseIntegratedSecurity
				};
			if( !credential.UseIntegratedSecurity )
			{
				csb.UserID = credential.UserName ?? string.Empty;
				csb.Password = credential.Password ?? string.Empty;
			}

			return csb.ConnectionString;
		}
	}
}
