/*
 * Holds the server, database, login and integrated-security parts of a SQL Server connection
 * string and compares two identities by value. Text parts are compared without regard to case, so
 * connection strings that parse to the same values match even when they are written differently.
 */
using GarbeNix.Common.Sql;

namespace BatchRunner
{
  using System;

  internal class SqlConnectionIdentity : IEquatable<SqlConnectionIdentity>
  {
    public SqlConnectionIdentity( string connectionString )
    {
      // SqlConnectionStringBuilder throws on a malformed string, and any key missing from it reads
      // back as an empty string rather than null.
      var connectionStringBuilder = new System.Data.SqlClient.SqlConnectionStringBuilder( connectionString );
      ServerName = connectionStringBuilder.DataSource;
      DatabaseName = connectionStringBuilder.InitialCatalog;
      UserId = connectionStringBuilder.UserID;
      Password = connectionStringBuilder.Password;
      UsingIntegratedSecurity = connectionStringBuilder.IntegratedSecurity;
    }

    public string DatabaseName { get; private set; }

    public string Password { get; private set; }

    public string ServerName { get; private set; }

    public string UserId { get; private set; }

    
    public bool UsingIntegratedSecurity { get; private set; }

    
    #region IEquatable<SqlConnectionIdentity>

    public static bool operator !=( SqlConnectionIdentity left, SqlConnectionIdentity right )
    {
      return !( left == right );
    }

    public static bool operator ==( SqlConnectionIdentity left, SqlConnectionIdentity right )
    {
      if( ReferenceEquals( left, right ) )
        return true;
      if( (object)left == null )
        return false;
      return left.Equals( right );
    }

    public bool Equals( SqlConnectionIdentity other )
    {
      // The null test goes through the overloaded operators. For a non-null argument they call
      // Equals(null) once, and ReferenceEquals then ends the chain.
      return other != null && string.Equals( other.ServerName, ServerName, StringComparison.OrdinalIgnoreCase ) && string.Equals( other.DatabaseName, DatabaseName, StringComparison.OrdinalIgnoreCase ) && string.Equals( other.UserId, UserId, StringComparison.OrdinalIgnoreCase ) && string.Equals( other.Password, Password, StringComparison.OrdinalIgnoreCase ) && other.UsingIntegratedSecurity == UsingIntegratedSecurity;
    }

    public override bool Equals( object obj )
    {
      return Equals( obj as SqlConnectionIdentity );
    }

    public override int GetHashCode()
    {
      // Uppercasing mirrors the case-insensitive Equals. UsingIntegratedSecurity is left out, so
      // identities that differ only in that flag share a hash and are told apart only by Equals.
      return this.ServerName.ToUpperInvariant().GetHashCode() ^ this.DatabaseName.ToUpperInvariant().GetHashCode() ^ this.UserId.ToUpperInvariant().GetHashCode() ^ this.Password.ToUpperInvariant().GetHashCode();
    }

    #endregion
  }
}
