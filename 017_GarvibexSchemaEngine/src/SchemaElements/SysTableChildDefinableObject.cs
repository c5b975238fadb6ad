using System.Xml.Serialization;
using Garvibex.SchemaEngine.Interfaces;

namespace Garvibex.SchemaEngine.SchemaElements
{
	/// <summary>
	/// 
	/// </summary>
	public abstract class SysTableChildDefinableObject : SysTableChildObject, IDefinableObject
	{
		/// <summary>
		/// Gets whether the definition needs the ANSI_NULLS and QUOTED_IDENTIFIER settings scripted.
		/// </summary>
		[XmlIgnore]
		public abstract bool RequiresAnsiNullQuotedIdentifierSettings { get; }

		/// <summary>
		/// The SQL definition of the object.
		/// </summary>
		public abstract string Definition { get; set; }

		/// <summary>
		/// Whether the object was created with ANSI_NULLS on.
		/// </summary>
		public abstract bool UsesAnsiNulls { get; set; }

		/// <summary>
		/// Whether the object was created with QUOTED_IDENTIFIER on.
		/// </summary>
		public abstract bool UsesQuotedIdentifier { get; set; }

		/// <summary>
		/// Whether the object is schema bound.
		/// </summary>
		public abstract bool IsSchemaBound { get; set; }

		/// <summary>
		/// The CREATE clause that the definition starts with.
		/// </summary>
		[XmlIgnore]
		public abstract string CreateClause { get; }

		/// <summary>
		/// Whether the definition references a full-text index (set by dependency scanning).
		/// </summary>
		public bool ContainsFullTextIndexReference { get; set; }
	}
}
