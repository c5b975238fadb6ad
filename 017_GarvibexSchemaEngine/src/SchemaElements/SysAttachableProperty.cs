using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;

namespace Garvibex.SchemaEngine.SchemaElements
{
	/// <summary>
	/// Base class for properties attached to another entry (extended properties, permissions),
	/// which is found through PropertyClass, ObjectMajorId and ObjectMinorId.
	/// </summary>
	public abstract class SysAttachableProperty : SysEntry, IAttachableScopeEntry
	{
		/// <summary>
		/// The name of the property.
		/// </summary>
		public abstract string PropertyName { get; }

		/// <summary>
		/// The name of the principal that the property applies to, where there is one.
		/// </summary>
		public abstract string PropertyUserName { get; }

		/// <summary>
		/// The class of the entry that the property is attached to.
		/// </summary>
		public abstract DatabaseObjectClass PropertyClass { get; }
	}
}
