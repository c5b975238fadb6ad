using System.Collections.Generic;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.SchemaElements
{
	/// <summary>
	/// Base class for indexes and statistics on a table or view.
	/// </summary>
	public abstract class SysIndexObject : SysEntry, IIndexObject
	{
		/// <summary>
		/// Database name of the index.
		/// </summary>
		public abstract string Name { get; set; }

		/// <summary>
		/// ID of the index, unique within the indexed object.
		/// </summary>
		public abstract int IndexId { get; set; }

		/// <summary>
		/// ID of the data space (file group or partition scheme) that holds the index.
		/// </summary>
		public abstract int DataSpaceId { get; set; }

		/// <summary>
		/// Whether the index is unique.
		/// </summary>
		[XmlIgnore]
		public abstract bool IsUniqueIndex { get; }

		/// <summary>
		/// Whether the index backs a primary key.
		/// </summary>
		[XmlIgnore]
		public abstract bool IsPrimaryKeyIndex { get; }

		/// <summary>
		/// Whether the index backs a unique constraint.
		/// </summary>
		[XmlIgnore]
		public abstract bool IsUniqueConstraintIndex { get; }

		/// <summary>
		/// ID of the indexed object.
		/// </summary>
		[XmlIgnore]
		public int ObjectID
		{
			get { return ObjectMajorId; }
		}

		/// <summary>
		/// Whether the entry is the heap of a table (index id 0).
		/// </summary>
		[XmlIgnore]
		public bool IsHeap
		{
			get { return IndexId == 0; }
		}

		/// <summary>
		/// Whether the index holds the data of its table: the heap (0) or the clustered index (1).
		/// </summary>
		[XmlIgnore]
		public bool IsDataStorageIndex
		{
			get { return IndexId == 0 || IndexId == 1; }
		}

		/// <summary>
		/// The index columns.
		/// </summary>
		[XmlIgnore]
		public abstract IEnumerable<SysIndexColumn> IndexedColumns { get; }

		/// <summary>
		/// The columns of the indexed object that the index covers.
		/// </summary>
		[XmlIgnore]
		public abstract IEnumerable<SysColumn> IndexedObjectColumns { get; }
	

		/// <summary>
		/// The statement that drops the index: DROP INDEX name ON object from SQL Server 2005,
		/// DROP INDEX object.name before.
		/// </summary>
		protected string DropScript(DatabaseServerVersion serverVersion)
		{
			SysEntry parent = ParentObject;
			if (parent is SysColumn) parent = parent.ParentObject;
			string parentName = parent != null ? parent.ObjectQualifiedName : string.Empty;
			return VersionHelper.IsEqualToOrHigherThan(serverVersion, DatabaseServerVersion.SqlServer2005)
				? "DROP INDEX " + Name.DelimitSqlIdentifier() + " ON " + parentName
				: "DROP INDEX " + parentName + "." + Name.DelimitSqlIdentifier();
		}

		/// <summary>
		/// The sp_indexoption calls that set the lock options on a server without index options in
		/// CREATE INDEX (SQL Server 2000). Only options that differ from the default (allowed) are
		/// set.
		/// </summary>
		protected IEnumerable<string> DescribeSupplementaryIndexOptions(bool allowRowLocks, bool allowPageLocks)
		{
			var statements = new List<string>();
			SysEntry parent = ParentObject;
			string indexName = (parent != null ? parent.ObjectQualifiedName + "." : string.Empty) + Name.DelimitSqlIdentifier();
			if (!allowRowLocks)
			{
				statements.Add("EXEC sp_indexoption N'" + indexName.EscapeSqlQuotes() + "', N'disallowrowlocks', TRUE");
			}
			if (!allowPageLocks)
			{
				statements.Add("EXEC sp_indexoption N'" + indexName.EscapeSqlQuotes() + "', N'disallowpagelocks', TRUE");
			}
			return statements;
		}
	}
}
