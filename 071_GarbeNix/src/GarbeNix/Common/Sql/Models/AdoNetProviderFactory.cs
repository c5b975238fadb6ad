/*
 * Holds four strings describing an ADO.NET provider factory, fixed by the constructor and
 * read-only afterwards because every setter is private.
 */
namespace GarbeNix.Common.Sql.Models
{
	public sealed class AdoNetProviderFactory
	{
		public AdoNetProviderFactory(string name, string description, string invariantName, string assemblyQualifiedName)
		{
			Name = name;
			Description = description;
			InvariantName = invariantName;
			AssemblyQualifiedName = assemblyQualifiedName;
		}

		public string AssemblyQualifiedName { get; private set; }

		public string Description { get; private set; }

		public string InvariantName { get; private set; }

		public string Name { get; private set; }
	}
}
