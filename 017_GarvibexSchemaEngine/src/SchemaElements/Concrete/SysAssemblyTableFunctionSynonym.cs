using System.CodeDom.Compiler;
using System.Drawing;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;
using XmlIgnoreSerialization = System.Xml.Serialization.XmlIgnoreAttribute;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// sys.assembly_table_functions (SQL Server 2005)
	/// </summary>
	[GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysAssemblyTableFunctionSynonym: SysAssemblyTableFunction, IResolvedObject
	{
		private readonly IResolvableObject _resolvableObject;
		private readonly SysEntry _baseObject;

		public SysAssemblyTableFunctionSynonym(IResolvableObject resolvableObject,SysAssemblyTableFunction baseObject):base(baseObject)
		{
			_baseObject = baseObject;
			_resolvableObject = resolvableObject;
		}

		[XmlIgnoreSerialization]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.ResolvedAssemblyTableFunction;
			}
		}
		
		/// <summary>
		/// The icon image representative of an object
		/// </summary>
		[XmlIgnoreSerialization]
		public override System.Drawing.Image Icon
		{
			get
			{
				return Properties.Resources.SysAssemblyTableFunctionSynonym;
			}
		}


		[XmlIgnoreSerialization]
		public override int ObjectSchemaId
		{
			get
			{
				return _resolvableObject.ObjectSchemaId;
			}
		}

		[XmlIgnoreSerialization]
		public override int ObjectPrincipalId
		{
			get
			{
				return _resolvableObject.ObjectPrincipalId;
			}
		}

		[XmlIgnoreSerialization]
		public override string ObjectName
		{
			get
			{
				return _resolvableObject.ObjectName;
			}
		}

		[XmlIgnoreSerialization]
		public IResolvableObject ResolvableObject
		{
			get
			{
				return _resolvableObject;
			}
		}

		[XmlIgnoreSerialization]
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
