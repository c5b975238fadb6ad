/*
 * Presents a resolved stored procedure as a synonym. The constructor passes the target procedure
 * to the base class. Schema id, principal id, name and base-object name are read from the
 * resolvable object instead, so the entry carries the synonym's identity on top of what the base
 * class takes from the target. Subclass and icon are fixed, and every property shown here is
 * excluded from XML serialization.
 */
using System.Drawing;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    public sealed class SysStoredProcedureSynonym : SysStoredProcedure, IResolvedObject
    {
        #region Private Fields

        private readonly IResolvableObject _resolvableObject;
        private readonly SysEntry _baseObject;

        #endregion

        #region Public Constructors

        /// <summary>
        /// The target is handed to the base constructor and also kept as BaseObject; both arguments
        /// are stored as given.
        /// </summary>
        public SysStoredProcedureSynonym(IResolvableObject resolvableObject, SysStoredProcedure baseObject): base(baseObject)
        {
            _baseObject = baseObject;
            _resolvableObject = resolvableObject;
        }

        #endregion

        #region Public Properties

        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.ResolvedStoredProcedure;
            }
        }

        [XmlIgnore]
        public override Image Icon
        {
            get { return Resources.SysStoredProcedureSynonym; }
        }

        [XmlIgnore]
        public override int ObjectSchemaId
        {
            get
            {
                // The value is read from the resolvable object on each access rather than captured
                // at construction.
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

        [XmlIgnore]
        public string BaseObjectName
        {
            get
            {
                // This comes from the resolvable object, not from the stored BaseObject.
                return _resolvableObject.BaseObjectName;
            }
        }

        #endregion
    }
}
