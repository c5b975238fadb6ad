namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// The result set that assemblies are read from: one row per assembly reference, with the
	/// assembly columns repeated. Column 7 holds the referenced assembly (read by
	/// SysAssemblyReference).
	/// </summary>
	internal static class DataSource_SysAssemblies
	{
		internal enum eFieldOrdinals
		{
			Name = 0,
			PrincipalID = 1,
			AssemblyID = 2,
			ClrName = 3,
			PermissionSet = 4,
			IsVisible = 5,
			Content = 6,
			ReferencedAssemblyID = 7,
			IsUserDefined = 8
		}
	}
}
