using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements
{
	/// <summary>
	/// Base class for table constraints.
	/// </summary>
	public abstract class SysConstraint : SysTableChildObject
	{
		/// <summary>
		/// A text that identifies the constraint by what it does rather than by its name, used to
		/// match constraints of two types or tables.
		/// </summary>
		internal abstract string ConstraintSignature { get; }

		/// <summary>
		/// Scripts the constraint, either standalone or for inclusion in a CREATE TABLE statement.
		/// </summary>
		public abstract ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion, bool forInlineTableCreation);

		/// <summary>
		/// The statement that drops the constraint from its table.
		/// </summary>
		protected string DropScript()
		{
			SysEntry parent = ParentObject;
			return "ALTER TABLE " + (parent != null ? parent.ObjectQualifiedName : string.Empty) + " DROP CONSTRAINT " + Name.DelimitSqlIdentifier();
		}
	}
}
