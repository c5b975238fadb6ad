/*
 * Models an assembly stored procedure reached through a resolvable object.
 * SysAssemblyStoredProcedure.GetResolvedObject builds it with that procedure as the base. The base
 * copy constructor copies the container, ids, assembly class, method and flags, so scripting and
 * comparison see the procedure's data. Schema id, principal id and name are answered from the
 * resolvable object instead.
 */
using System.Drawing;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.Enumerations;


namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{

	public sealed class SysAssemblyStoredProcedureSynonym: SysAssemblyStoredProcedure, IResolvedObject
	{
		private readonly IResolvableObject _resolvableObject;
		private readonly SysEntry _baseObject;

		/// <summary>
		/// The original procedure is stored as well as the field copy made by the base constructor,
		/// so BaseObject returns that instance rather than this one.
		/// </summary>
		public SysAssemblyStoredProcedureSynonym(IResolvableObject resolvableObject, SysAssemblyStoredProcedure baseObject)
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
				return DatabaseObjectSubClass.ResolvedAssemblyStoredProcedure;
			}
		}

		[XmlIgnore]
		public override Image Icon
		{
			get
			{
				return Resources.SysAssemblyStoredProcedureSynonym;
			}
		}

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
			get
			{
				return _resolvableObject;
			}
		}

		[XmlIgnore]
		public SysEntry BaseObject
		{
			get
			{
				return _baseObject;
			}
		}

		public string BaseObjectName
		{
			get
			{
				return _resolvableObject.BaseObjectName;
			}
		}
	}
}
