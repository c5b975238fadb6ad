using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// Serves as an out-of-the-box spot for Methods on CLR User-Defined Types
    /// </summary>
    public class SysAssemblyTypeMethod : ClrMemberSysEntry, IAssemblyMethod
    {
        /// <summary>
        /// Name of the method
        /// </summary>
        private readonly string _name;

        /// <summary>
        /// Is the method static?
        /// </summary>
        private readonly bool _isStatic;    

        /// <summary>
        /// Return value for the method
        /// </summary>
        private readonly SysAssemblyMethodParameter _returnParameter;

        /// <summary>
        /// This is a registered subclass
        /// </summary>
        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get { return DatabaseObjectSubClass.ClrTypeMethod; }
        }

        /// <summary>
        /// Represent Singular-wise
        /// </summary>
        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get { return Strings.SysAssemblyTypeMethod_CLR_Type_Method; }
        }

        /// <summary>
        /// Represents Plural-wise
        /// </summary>
        [XmlIgnore]
        public override string RepresentativePlural
        {
            get { return Strings.SysAssemblyTypeMethod_CLR_Type_Methods; }
        }

        /// <summary>
        /// Icon representing this type
        /// </summary>
        [XmlIgnore]
        public override Image Icon
        {
            get { return Resources.CLRMethod; }
        }

        /// <summary>
        /// Tells the caller we do not support this type of object on Azure SQL
        /// </summary>
        public override bool IsSupportedOnAzure
        {
            get { return false; }
        }

        /// <summary>
        /// Name of the method
        /// </summary>
        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// Is the method static?
        /// </summary>
        public bool IsStatic
        {
            get { return _isStatic; }
        }

        /// <summary>
        /// List of the parameters for this method
        /// </summary>
        public IList<SysAssemblyMethodParameter> Parameters
        {
            get { return _parameters; }
        }

        public SysAssemblyMethodParameter ReturnParameter
        {
            get { return _returnParameter; }
        }

        public string QualifiedParentName
        {
            // Only the type name is delimited here; no schema name is added in front of it.
            get { return AssemblyType.Name.DelimitSqlIdentifier(); }
        }

        /// <summary>
        /// Created at declaration so Parameters is never null; a method with no arguments yields an
        /// empty list.
        /// </summary>
        private readonly List<SysAssemblyMethodParameter> _parameters = new List<SysAssemblyMethodParameter>();

        /// <summary>
        /// Constructs the type method from method information from reflection
        /// </summary>
        /// <param name="typeMethodInfo"></param>
        /// <param name="type"></param>
        public SysAssemblyTypeMethod(MethodInfo typeMethodInfo, SysAssemblyType type)
            : base(typeMethodInfo.Name, type)
        {
            // Overloads share this name, so it does not identify a single method on its own; the
            // parameter list is needed to tell them apart.
            _name = typeMethodInfo.Name;
            _isStatic = typeMethodInfo.IsStatic;
            // The return value is wrapped like any other parameter, so its TypeName is "Void" for
            // methods returning nothing, and its Name may be null because return parameters carry
            // no name.
            _returnParameter = new SysAssemblyMethodParameter(typeMethodInfo.ReturnParameter);

            // GetParameters returns parameters by position, so the list keeps the declared order
            // that callers rely on to match signatures.
            foreach (ParameterInfo paramToCheck in typeMethodInfo.GetParameters())
            {
                _parameters.Add(new SysAssemblyMethodParameter(paramToCheck));
            }
        }
    }

    #region Method structures

    /// <summary>
    /// Represents a method parameter
    /// </summary>
    public class SysAssemblyMethodParameter
    {
        private readonly string _name;

        private readonly string _typeName;

        /// <summary>
        /// Name of the parameter
        /// </summary>
        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// Name of the type for this parameter
        /// </summary>
        public string TypeName
        {
            get { return _typeName; }
        }

        public SysAssemblyMethodParameter(ParameterInfo methodParameterInfo)
        {
            _name = methodParameterInfo.Name;
            // Keeps only the short type name without namespace, so types from different namespaces
            // look the same; a by-ref parameter of Int32 gives "Int32&" and a List<string> gives
            // "List`1".
            _typeName = methodParameterInfo.ParameterType.Name;
        }
    }

    #endregion
}
