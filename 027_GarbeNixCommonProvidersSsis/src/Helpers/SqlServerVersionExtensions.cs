using GarbeNix.Common.Enums;

namespace GarbeNix.Common.Providers.Ssis.Helpers
{
	/// <summary>
	///     Maps the major version number that project and solution files carry to a <see cref="SqlServerVersion" />.
	/// </summary>
	public static class SqlServerVersionExtensions
	{
		public static SqlServerVersion ToSqlServerVersion(this int majorVersion)
		{
			switch (majorVersion)
			{
				case 8: return SqlServerVersion.Sql2000;
				case 9: return SqlServerVersion.Sql2005;
				case 10: return SqlServerVersion.Sql2008;
				case 11: return SqlServerVersion.Sql2012;
				case 12: return SqlServerVersion.Sql2014;
				case 13: return SqlServerVersion.Sql2016;
				case 14: return SqlServerVersion.Sql2017;
				default: return SqlServerVersion.Unknown;
			}
		}
	}
}
