/*
 * Wraps an aggregate function so it can appear under another object's identity.
 * SysAggregateFunction.GetResolvedObject builds one, passing itself as the base: the clone
 * constructor copies the base's fields, while schema id, principal id and name come from the
 * resolvable object.
 */
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    public sealed class SysAggregateFunctionSynonym : SysAggregateFunction, IResolvedObject
    {
        private readonly IResolvableObject _resolvableObject;
        private readonly SysEntry _baseObject;

        /// <summary>
        /// base(baseObject) copies the base function's Container and fields, so members not
        /// overridden here keep the base's values; both arguments are stored for the overrides
        /// below.
        /// </summary>
        public SysAggregateFunctionSynonym(IResolvableObject resolvableObject, SysAggregateFunction baseObject)
            : base(baseObject)
        {
            _baseObject = baseObject;
            _resolvableObject = resolvableObject;
        }

        [XmlIgnore()]
        public override Enumerations.DatabaseObjectSubClass ObjectSubClass
        {
            // A separate subclass lets callers tell this wrapper apart from a plain aggregate
            // function.
            get { return DatabaseObjectSubClass.ResolvedAggregateFunction; }
        }

        [XmlIgnore()]
        public override System.Drawing.Image Icon
        {
            get { return Properties.Resources.SysAggregateFunctionSynonym; }
        }

        #region IResolvedObject Members

        /// <summary>
        /// Reports the resolvable object's schema, not the schema copied from the base function.
        /// </summary>
        [XmlIgnore()]
        public override int ObjectSchemaId
        {
            get { return _resolvableObject.ObjectSchemaId; }
        }

        [XmlIgnore()]
        public override int ObjectPrincipalId
        {
            get { return _resolvableObject.ObjectPrincipalId; }
        }

        [XmlIgnore()]
        public override string ObjectName
        {
            get { return _resolvableObject.ObjectName; }
        }

        [XmlIgnore()]
        public IResolvableObject ResolvableObject
        {
            get { return _resolvableObject; }
        }

        [XmlIgnore()]
        public SysEntry BaseObject
        {
            get { return _baseObject; }
        }

        #endregion

        public string BaseObjectName
        {
            get { return _resolvableObject.BaseObjectName; }
        }
    }
}
