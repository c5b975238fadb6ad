using System.Data;

namespace Garvibex.SchemaEngine.SchemaElements
{
	/// <summary>
	/// Base class for the parts of an entry that are read with it (index columns, trigger events...).
	/// </summary>
	public abstract class SysSubEntry
	{
		/// <summary>
		/// Reads the sub entry from the current row of the reader.
		/// </summary>
		public abstract bool FromDataReader(IDataReader dataReader);
	}
}
