using System.Xml.Serialization;

namespace Garvibex.SchemaEngine.SchemaElements
{
	/// <summary>
	/// Base class for schema elements held in sys.objects: named, owned by a principal and
	/// scoped to a schema.
	/// </summary>
	public abstract class SysObject : SysEntry
	{
		/// <summary>
		/// Database name of the entry.
		/// </summary>
		public abstract string Name { get; set; }

		/// <summary>
		/// Object ID.
		/// </summary>
		public abstract int ObjectId { get; set; }

		/// <summary>
		/// Principal ID.
		/// </summary>
		public abstract int PrincipalId { get; set; }

		/// <summary>
		/// Schema ID.
		/// </summary>
		public abstract int SchemaId { get; set; }
	}
}
