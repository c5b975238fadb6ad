using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// Represents a class in a CLR assembly, this is typically a function, proc, custom type, etc.
    /// </summary>
    public class SysAssemblyClass : ClrClassSysEntry, Interfaces.IAssemblyMethodContainer
    {
        private readonly string _name;

        [System.Xml.Serialization.XmlIgnore]
        public override Enumerations.DatabaseObjectSubClass ObjectSubClass
        {
            get { return Enumerations.DatabaseObjectSubClass.ClrClass; }
        }

        /// <summary>
        /// Returns the representative noun for the object.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public override string RepresentativeNoun
        {
            get { return Properties.Strings.SysAssemblyClass_CLR_Class; }
        }

        /// <summary>
        /// Returns the representative plural for the object.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public override string RepresentativePlural
        {
            get { return Properties.Strings.SysAssemblyClass_CLR_Classes; }
        }

        /// <summary>
        /// Returns the icon for this object.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public override System.Drawing.Image Icon
        {
            get { return Properties.Resources.CLRClass; }
        }

        /// <summary>
        /// Returns whether the entry is supported on Azure Sql
        /// </summary>
        public override bool IsSupportedOnAzure
        {
            get { return false; }
        }

        /// <summary>
        /// Gets the class type name.
        /// </summary>
        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// Gets the class methods.
        /// </summary>
        public List<SysAssemblyClassMethod> Methods
        {
            get { return _methods; }
        }

        /// <summary>
        /// Returns the qualified name of the object with all required components identified.
        /// </summary>
        public override string ObjectQualifiedName
        {
            // Gives the form assembly.class with each part delimited, for example
            // [MyAsm].[MyNs.MyClass] style names built from the full type name.
            get { return Assembly.Name.DelimitSqlIdentifier() + "." + _name.DelimitSqlIdentifier(); }
        }

        private readonly List<SysAssemblyClassMethod> _methods = new List<SysAssemblyClassMethod>();

        /// <summary>
        /// Initializes a new instance of the <see cref="SysAssemblyClass"/> class.
        /// </summary>
        /// <param name="typeInfo">The type information.</param>
        public SysAssemblyClass(Type typeInfo, SysAssembly assembly)
            : base(typeInfo.FullName, assembly)
        {
            _name = typeInfo.FullName;

            // Iterate over the types methods
            foreach (MethodInfo typeMethodInfo in typeInfo.GetMethods().Where(mi => !mi.IsSpecialName))
            {
                _methods.Add(new SysAssemblyClassMethod(typeMethodInfo, this));
            }
        }

        #region Implementation of IAssemblyMethodContainer

        bool Interfaces.IAssemblyMethodContainer.StaticOnly
        {
            // Tells users of the interface to offer only static methods, even though Methods holds
            // instance methods too.
            get { return true; }
        }

        IEnumerable<Interfaces.IAssemblyMethod> Interfaces.IAssemblyMethodContainer.Methods
        {
            // Hands out a new list, so callers of the interface cannot change this class's method
            // list.
            get { return new List<Interfaces.IAssemblyMethod>(Methods); }
        }

        #endregion
    }

    /// <summary>
    /// Represents a method of a class in a CLR assembly.
    /// </summary>
    public class SysAssemblyClassMethod : ClrClassSysEntry, Interfaces.IAssemblyMethod
    {
        private readonly string _name;
        private readonly bool _isStatic;
        private readonly SysAssemblyMethodParameter _returnParameter;
        private SysAssemblyClass _class;

        [System.Xml.Serialization.XmlIgnore]
        public override Enumerations.DatabaseObjectSubClass ObjectSubClass
        {
            get { return Enumerations.DatabaseObjectSubClass.ClrClassMethod; }
        }

        /// <summary>
        /// Returns the representative noun for the object.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public override string RepresentativeNoun
        {
            get { return Properties.Strings.SysAssemblyClassMethod_CLR_Class_Method; }
        }

        /// <summary>
        /// Returns the representative plural for the object.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public override string RepresentativePlural
        {
            get { return Properties.Strings.SysAssemblyClassMethod_CLR_Class_Methods; }
        }

        /// <summary>
        /// Returns the icon for this object.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public override System.Drawing.Image Icon
        {
            get { return Properties.Resources.CLRClassMethod; }
        }

        /// <summary>
        /// Returns whether the entry is supported on Azure Sql
        /// </summary>
        public override bool IsSupportedOnAzure
        {
            get { return false; }
        }

        /// <summary>
        /// Gets the name of the method.
        /// </summary>
        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// Gets a value indicating whether the method is static.
        /// </summary>
        /// <value><c>true</c> if this method is static; otherwise, <c>false</c>.</value>
        public bool IsStatic
        {
            get { return _isStatic; }
        }

        /// <summary>
        /// Gets the parameters for the method, this includes the inherited ReturnParameter details
        /// </summary>
        public IList<SysAssemblyMethodParameter> Parameters
        {
            get { return _parameters; }
        }

        /// <summary>
        /// Gets the return parameter, if any.
        /// </summary>
        public SysAssemblyMethodParameter ReturnParameter
        {
            get { return _returnParameter; }
        }

        /// <summary>
        /// Gets or sets the owning type entry.
        /// </summary>
        /// <value>The type.</value>
        public SysAssemblyClass Class
        {
            get { return _class; }
            set { _class = value; }
        }

        public string QualifiedParentName
        {
            // Uses _class, which the setter can replace or set to null; a null class throws here.
            get { return Assembly.Name.DelimitSqlIdentifier() + "." + _class.Name.DelimitSqlIdentifier(); }
        }

        private readonly List<SysAssemblyMethodParameter> _parameters = new List<SysAssemblyMethodParameter>();

        /// <summary>
        /// Initializes a new instance of the <see cref="SysAssemblyClassMethod"/> class.
        /// </summary>
        /// <param name="typeMethodInfo">The type method info.</param>
        public SysAssemblyClassMethod(MethodInfo typeMethodInfo, SysAssemblyClass assemblyClass)
            : base(typeMethodInfo.Name, assemblyClass.Assembly)
        {
            _class = assemblyClass;
            _name = typeMethodInfo.Name;
            _isStatic = typeMethodInfo.IsStatic;
            // The return value is stored apart from the inputs and is not added to Parameters,
            // which holds only the declared inputs.
            _returnParameter = new SysAssemblyMethodParameter(typeMethodInfo.ReturnParameter);

            foreach (ParameterInfo parameterInfo in typeMethodInfo.GetParameters())
            {
                _parameters.Add(new SysAssemblyMethodParameter(parameterInfo));
            }
        }
    }
}
