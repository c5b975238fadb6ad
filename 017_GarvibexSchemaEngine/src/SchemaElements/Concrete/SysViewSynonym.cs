/*
 * Represents a view reached through a resolvable object: it carries a copy of the target view's
 * stored values but reports the resolvable object's name, schema and owner, with its own subclass
 * and icon.
 */
using System;
using System.Drawing;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    public sealed class SysViewSynonym : SysView, IResolvedObject
    {
        private readonly IResolvableObject _resolvableObject;
        private readonly SysEntry _baseObject;

        public SysViewSynonym(IResolvableObject resolvableObject, SysView baseObject)
            : base(baseObject)
        {
            _baseObject = baseObject;
            _resolvableObject = resolvableObject;
        }

        [XmlIgnore]
        public override Enumerations.DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return Enumerations.DatabaseObjectSubClass.ResolvedView;
            }
        }

        [XmlIgnore]
        public override Image Icon
        {
            get
            {
                return Resources.SysViewSynonym;
            }
        }

        /// <summary>
        /// ObjectSchemaId, ObjectPrincipalId and ObjectName come from the resolvable object, while
        /// ObjectMajorId and the compared fields still come from the copied view values.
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
        public override String ObjectName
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
        public String BaseObjectName
        {
            // Read from the resolvable object, not from _baseObject.
            get
            {
                return _resolvableObject.BaseObjectName;
            }
        }
    }
}
