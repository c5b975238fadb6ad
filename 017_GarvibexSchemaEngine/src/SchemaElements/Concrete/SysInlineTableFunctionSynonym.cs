/*
 * Presents an inline table function as reached through a resolvable object. Its own fields are
 * copied from the function it resolves to, but its name, schema and principal come from the
 * resolvable object. SysInlineTableFunction.GetResolvedObject creates it, so the synonym exposes
 * the function's definition, columns and parameters under the resolvable object's identity.
 */
using System.Xml.Serialization;
using System.Drawing;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    public sealed class SysInlineTableFunctionSynonym : SysInlineTableFunction, IResolvedObject
    {
        private readonly IResolvableObject _resolvableObject;
        private readonly SysEntry _baseObject;

        /// <summary>
        /// The base copy constructor copies Container and every stored field, so Definition, flags,
        /// ObjectMajorId, Columns and Parameters all follow the function.
        /// </summary>
        public SysInlineTableFunctionSynonym(IResolvableObject resolvableObject, SysInlineTableFunction baseObject)
            : base(baseObject)
        {
            _baseObject = baseObject;
            _resolvableObject = resolvableObject;
        }

        [XmlIgnore()]
        public override Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass ObjectSubClass
        {
            get { return Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass.ResolvedInlineTableFunction; }
        }

        [XmlIgnore()]
        public override Image Icon
        {
            get { return Resources.SysInlineTableFunctionSynonym; }
        }

        /// <summary>
        /// Schema, principal and name are reported from the resolvable object, not from the copied
        /// fields.
        /// </summary>
        [XmlIgnore()]
        public override int ObjectSchemaId
        {
            get { return this._resolvableObject.ObjectSchemaId; }
        }

        [XmlIgnore()]
        public override int ObjectPrincipalId
        {
            get { return this._resolvableObject.ObjectPrincipalId; }
        }

        [XmlIgnore()]
        public override string ObjectName
        {
            get { return this._resolvableObject.ObjectName; }
        }
        
        [XmlIgnore()]
        public IResolvableObject ResolvableObject
        {
            get { return this._resolvableObject; }
        }
        
        [XmlIgnore()]
        public SysEntry BaseObject
        {
            get { return this._baseObject; }
        }

        [XmlIgnore()]
        public string BaseObjectName
        {
            // Read from the resolvable object rather than from _baseObject.
            get { return this._resolvableObject.BaseObjectName; }
        }
    }
}
