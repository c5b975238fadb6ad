using System;
using System.Data.SqlClient;

namespace GarbeNix.Common.Sql.Helper
{
	/// <summary>
	/// Methods on SqlConnectionStringBuilder that can be used by extension method syntax.
	/// </summary>
	public static class SqlConnectionStringBuilderExtensions
	{
		/// <summary>
		/// Returns only the Machine Name part of the DataSource.
		/// <para />
		/// For example, if the DataSource is:<para />
		/// localhost\DEV2012 this would return localhost<para />
		/// .\DEV2012 returns .<para />
		/// (local)\DEV2012 returns (local)<para />
		/// DEV2012\DEV2012 returns DEV2012<para />
		/// DEV2012,1433 returns DEV2012<para />
		/// </summary>
		/// <param name="connectionStringBuilder">The connection string builder.</param>
		/// <returns>Returns the Machine Name.</returns>
		/// <exception cref="System.ArgumentNullException">
		/// connectionStringBuilder
		/// </exception>
		public static string MachineName(this SqlConnectionStringBuilder connectionStringBuilder)
		{
			// Extension methods can be invoked on a null reference, so this check gives
			// ArgumentNullException instead of a NullReferenceException from the property access
			// below.
			if (connectionStringBuilder == null)
			{
				throw new ArgumentNullException("connectionStringBuilder");
			}
			return ServerHelper.GetMachineNameFromInstanceName(connectionStringBuilder.DataSource);
		}

		/// <summary>
		/// Returns the DataSource and the InitialCatalog separated by a .
		/// If the InitialCatalog is null or empty only the DataSource is returned.
		/// </summary>
		/// <param name="connectionStringBuilder">The connection string builder.</param>
		/// <returns>Returns a string.</returns>
		/// <exception cref="System.ArgumentNullException">
		/// connectionStringBuilder
		/// </exception>
		public static string RepresentativeName(this SqlConnectionStringBuilder connectionStringBuilder)
		{
			if (connectionStringBuilder == null)
			{
				throw new ArgumentNullException("connectionStringBuilder");
			}
			// An unset or empty catalog returns the DataSource alone, so the name never ends with
			// a dot.
			if (!string.IsNullOrEmpty(connectionStringBuilder.InitialCatalog))
			{
				// For example, DataSource "DEV2012\SQL" and catalog "Sales" give
				// "DEV2012\SQL.Sales". A dot inside either part makes the result ambiguous to
				// split back.
				return connectionStringBuilder.DataSource + "." + connectionStringBuilder.InitialCatalog;
			}
			return connectionStringBuilder.DataSource;
		}

		/// <summary>
		/// Returns true if the InitialCatalog and the DataSource are both the same.
		/// The strings are compared ignoring case.
		/// </summary>
		/// <param name="connectionStringBuilder">The connection string builder.</param>
		/// <param name="other">The other.</param>
		public static bool ServerAndDatabaseIsEqualTo(this SqlConnectionStringBuilder connectionStringBuilder, SqlConnectionStringBuilder other)
		{
			if (connectionStringBuilder == null)
			{
				throw new ArgumentNullException("connectionStringBuilder");
			}
			if (other == null)
			{
				throw new ArgumentNullException("other");
			}
			// The comparison is ordinal and ignores case, but it is plain text: "localhost" and
			// "." or "DEV2012" and "DEV2012,1433" count as different servers. Both checks must
			// pass.
			return string.Equals(connectionStringBuilder.InitialCatalog, other.InitialCatalog, StringComparison.OrdinalIgnoreCase)
				&& string.Equals(connectionStringBuilder.DataSource, other.DataSource, StringComparison.OrdinalIgnoreCase);
		}
	}
}
