using Garvibex.SchemaEngine.Interfaces;

namespace Garvibex.SchemaEngine.SchemaElements
{
	/// <summary>
	/// Base class for the binding of a standalone default or rule to a column or a type.
	/// </summary>
	public abstract class SysBinding : SysEntry, IAttachableScopeEntry
	{
	}
}
