using System.Xml.Serialization;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.SchemaElements
{
	/// <summary>
	/// Base class for objects in sys.objects that belong to a table (triggers, constraints).
	/// </summary>
	public abstract class SysTableChildObject : SysObject
	{
		/// <summary>
		/// The table the object belongs to, or null when its parent is not a table.
		/// </summary>
		[XmlIgnore]
		protected SysTable ParentTable
		{
			get { return ParentObject as SysTable; }
		}
	}
}
