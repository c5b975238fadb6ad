/*
 * Models a scalar assembly function reached through a resolvable object. The base-class
 * constructor is given the resolved function and supplies the function's own data. Schema id,
 * principal id and name come from the resolvable object instead. Both the resolvable object and
 * the resolved function are kept and exposed, so callers can reach either side.
 */
using System.Drawing;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.Enumerations;


namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{

	public sealed class SysAssemblyScalarFunctionSynonym: SysAssemblyScalarFunction, IResolvedObject
	{
		/// <summary>
		/// Answers the schema id, principal id, object name and base object name that this wrapper
		/// reports in place of the function's own.
		/// </summary>
		private readonly IResolvableObject _resolvableObject;
		private readonly SysEntry _baseObject;

		public SysAssemblyScalarFunctionSynonym(IResolvableObject resolvableObject, SysAssemblyScalarFunction baseObject)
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
				// A distinct subclass value lets callers tell the wrapper apart from the function
				// it resolves to.
				return DatabaseObjectSubClass.ResolvedAssemblyScalarFunction;
			}
		}

		[XmlIgnore]
		public override Image Icon
		{
			get
			{
				return Resources.SysAssemblyScalarFunctionSynonym;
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
