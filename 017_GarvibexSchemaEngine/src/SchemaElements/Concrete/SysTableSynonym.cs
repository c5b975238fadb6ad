/*
 * Presents a SysTable as the target a resolvable object resolves to: the table is handed to
 * SysTable's constructor, while the reported schema, principal and name come from the resolvable
 * object.
 */
namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	using System.Xml.Serialization;
	using Garvibex.SchemaEngine.Enumerations;
	using Garvibex.SchemaEngine.SchemaElements;
	using Garvibex.SchemaEngine.Interfaces;
	using System.Drawing;
	using Garvibex.SchemaEngine.Properties;

	/// <summary>
	/// A SysTableSynonym used to support referenced objects
	/// </summary>
	public sealed class SysTableSynonym : SysTable, IResolvedObject
	{
		private readonly IResolvableObject _resolvableObject;
		private readonly SysEntry _baseObject;

		/// <summary>
		/// baseObject is both passed to the base constructor and kept in _baseObject, so BaseObject
		/// returns the given table instance, not this wrapper.
		/// </summary>
		public SysTableSynonym(IResolvableObject resolvableObject, SysTable baseObject)
			: base(baseObject)
		{
			_baseObject = baseObject;
			_resolvableObject = resolvableObject;
		}

		[XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.ResolvedTable;
			}
		}

		[XmlIgnore]
		public override Image Icon
		{
			get
			{
				return Resources.SysTableSynonym;
			}
		}

		/// <summary>
		/// Schema, principal and name are read from the resolvable object on each call; members not
		/// overridden here keep SysTable behaviour.
		/// </summary>
		[XmlIgnore]
		public override int ObjectSchemaId
		{
			get
			{
				return _resolvableObject.ObjectSchemaId;
			}
		}

		[XmlIgnore]
		public override int ObjectPrincipalId
		{
			get
			{
				return _resolvableObject.ObjectPrincipalId;
			}
		}

		[XmlIgnore]
		public override string ObjectName
		{
			get
			{
				return _resolvableObject.ObjectName;
			}
		}

		[XmlIgnore]
		public IResolvableObject ResolvableObject
		{
			get { return _resolvableObject; }
		}

		[XmlIgnore]
		public SysEntry BaseObject
		{
			get { return _baseObject; }
		}

		[XmlIgnore]
		public string BaseObjectName
		{
			get { return _resolvableObject.BaseObjectName; }
		}
	}
}
