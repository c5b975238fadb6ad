/*
 * Captures a CLR property of an assembly type as a schema element by reading its name, type name,
 * readability, writability and staticness once, in the constructor, into read-only fields. The
 * overridden members report a fixed subclass, display strings and icon, and mark the element as
 * unsupported on Azure.
 */
using System.Drawing;
using System.Reflection;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using GarbeNix.Common.Sql;
using System.Xml.Serialization;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// A database CLR type property e.g. the LINQ "DefaultContext" that is a property of the System.Data.Linq.DataContext
    /// </summary>
    public class SysAssemblyTypeProperty : ClrMemberSysEntry, IAssemblyProperty
    {
        private readonly string _name;
        /// <summary>
        /// Holds PropertyType.Name, the short type name without its namespace, so a System.String
        /// property stores "String".
        /// </summary>
        private readonly string _typeName;
        private readonly bool _canRead;
        private readonly bool _canWrite;
        private readonly bool _isStatic;

		#region Virtual Properties

        /// <summary>
        /// These values are computed on each get and are kept out of XML serialization.
        /// </summary>
        [XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
        {
            get { return DatabaseObjectSubClass.ClrTypeProperty; }
        }

        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get { return Properties.Strings.SysAssemblyTypeProperty_CLR_Type_Property; }
        }

        [XmlIgnore]
        public override string RepresentativePlural
        {
            get { return Properties.Strings.SysAssemblyTypeProperty_CLR_Type_Properties; }
        }

        [XmlIgnore]
        public override Image Icon
        {
            get { return Garvibex.SchemaEngine.Properties.Resources.CLRProperty; }
        }

        public override bool IsSupportedOnAzure
        {
            get { return false; }
        }

        #endregion

		#region Properties

        public string Name
        {
            get { return _name; }
        }

        public string TypeName
        {
            get { return _typeName; }
        }

        public bool CanRead
        {
            get { return _canRead; }
        }

        public bool CanWrite
        {
            get { return _canWrite; }
        }

        public bool IsStatic
        {
            get { return _isStatic; }
        }

		#endregion

		#region Constructor

        /// <summary>
        /// CanRead and CanWrite come from the getMethod and setMethod arguments, not from
        /// typePropertyInfo, so passing null for an accessor makes the property count as unreadable
        /// or unwritable.
        /// </summary>
        public SysAssemblyTypeProperty(PropertyInfo typePropertyInfo, MethodInfo getMethod, MethodInfo setMethod, SysAssemblyType type) : base(typePropertyInfo.Name, type)
        {
            _name = typePropertyInfo.Name;
            _typeName = typePropertyInfo.PropertyType.Name;
            _canRead = getMethod != null;
            _canWrite = setMethod != null;

            // If we can read or write, check if its static
            if (_canRead)
            {
                // Whenever a getter exists, only the getter decides IsStatic, and the setter is
                // checked only when there is no getter; an instance getter with a static setter
                // therefore leaves IsStatic false.
                if (getMethod != null && getMethod.IsStatic)
                {
                    _isStatic = true;
                    return;
                }
            }
            else if (_canWrite)
            {
                if (setMethod != null && setMethod.IsStatic)
                {
                    _isStatic = true;
                }
            }
        }

		#endregion
    }
}
