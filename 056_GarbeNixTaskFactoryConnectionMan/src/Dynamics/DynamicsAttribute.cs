/*
 * Wraps one attribute's metadata and works out from it the SSIS column type and length for that
 * attribute. The constructor fixes the type and length once, based on the attribute type. The Is*
 * properties combine the metadata flags with per-entity overrides that DynamicsConnection looks up
 * by entity and attribute name. FetchName starts as the logical name and callers can reassign it,
 * while Name always reads the logical name from the metadata.
 */
using System;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    using Dynamics = GarbeNix.TaskFactory.Dynamics;

    public class DynamicsAttribute : IDynamicsAttribute
    {
        /// <summary>
        /// Source metadata; every property except the stored type, length, precision and scale
        /// reads it live.
        /// </summary>
        private Dynamics.MetadataService.AttributeMetadata m_attribute;
        private string m_fetchName;
        /// <summary>
        /// Zero means no fixed length: this covers non-string types and text too long for a wide
        /// string column.
        /// </summary>
        private Int32 m_length;           // max length if applicable
        private Int32 m_precision;
        private Int32 m_scale;
        private DataType m_type;

        //====================================================================
        public DynamicsAttribute(Dynamics.MetadataService.AttributeMetadata attr)
        {
            m_attribute = attr;

            // Defaults that the switch below keeps unless it overrides them: a wide string with no
            // length, and precision and scale of 0. Nothing in this class changes precision or
            // scale afterwards.
            m_fetchName = this.Name;
            m_type = DataType.DT_WSTR;
            m_length = 0;
            m_precision = 0;
            m_scale = 0;

            // Maps each attribute type to an SSIS data type. Customer, lookup, owner, primary key
            // and unique identifier attributes hold record ids, so they become GUID columns.
            // Picklists and status become 4-byte integers.
            switch (attr.AttributeType.Value)
            {
                case Dynamics.MetadataService.AttributeType.Boolean:
                    m_type = DataType.DT_BOOL;
                    break;
 
                case Dynamics.MetadataService.AttributeType.Customer:
                case Dynamics.MetadataService.AttributeType.Lookup:
                case Dynamics.MetadataService.AttributeType.Owner:
                case Dynamics.MetadataService.AttributeType.PrimaryKey:
                case Dynamics.MetadataService.AttributeType.UniqueIdentifier:
                    m_type = DataType.DT_GUID;
                    break;
 
                case Dynamics.MetadataService.AttributeType.DateTime:
                    m_type = DataType.DT_DBTIMESTAMP;
                    break;
 
                case Dynamics.MetadataService.AttributeType.Decimal:
                    m_type = DataType.DT_DECIMAL;
                    break;
 
                case Dynamics.MetadataService.AttributeType.Float:
                    m_type = DataType.DT_R8;
                    break;
 
                case Dynamics.MetadataService.AttributeType.Integer:
                case Dynamics.MetadataService.AttributeType.Picklist:
                case Dynamics.MetadataService.AttributeType.Status:
                    m_type = DataType.DT_I4;
                    break;

                case Dynamics.MetadataService.AttributeType.Memo:
                    m_type = DataType.DT_NTEXT;
                    break;

                case Dynamics.MetadataService.AttributeType.Money:
                    m_type = DataType.DT_CY;
                    break;

                // Any other type stays a wide string. Its length comes from MaxLength on string or
                // memo metadata, and 250 is used when the metadata is neither.
                default:
                    if (attr is Dynamics.MetadataService.StringAttributeMetadata)
                    {
                        Dynamics.MetadataService.StringAttributeMetadata sattr = (Dynamics.MetadataService.StringAttributeMetadata)attr;
                        m_length = sattr.MaxLength.Value;
                    }
                    else if (attr is Dynamics.MetadataService.MemoAttributeMetadata)
                    {
                        Dynamics.MetadataService.MemoAttributeMetadata sattr = (Dynamics.MetadataService.MemoAttributeMetadata)attr;
                        m_length = sattr.MaxLength.Value;
                    }
                    else
                    {
                        m_length = 250;
                    }

                    // An SSIS wide string holds at most 4000 characters, so longer fields switch
                    // to DT_NTEXT with length 0. For example, MaxLength 100 stays DT_WSTR with
                    // length 100, while MaxLength 10000 becomes DT_NTEXT with length 0.
                    if (m_length > 4000)
                    {
                        m_type = DataType.DT_NTEXT;
                        m_length = 0;
                    }

                    break;
            }
       }

        //====================================================================
        public Int32 AttributeDataType
        {
            // Returns the SSIS DataType enum value as an integer.
            get { return (Int32)m_type; }
        }

        //--------------------------------------------------------------------
        public Int32 DynamicsAttributeType
        {
            get { return (Int32)m_attribute.AttributeType.Value; }
        }

        //--------------------------------------------------------------------
        public Boolean IsCreatable
        {
            // True when the metadata allows create, or when the connection reports the attribute
            // as creatable for this entity even though the metadata flag is false.
            get { return m_attribute.ValidForCreate.Value || DynamicsConnection.IsAttributeCreateable(m_attribute.EntityLogicalName, Name); }
        }

        //--------------------------------------------------------------------
        public Boolean IsReadable
        {
            get { return m_attribute.ValidForRead.Value; }
        }

        //--------------------------------------------------------------------
        public Boolean IsUpdateable
        {
            // Primary key attributes are always reported updateable, alongside the metadata flag
            // and the connection's per-entity override.
            get { return m_attribute.ValidForUpdate.Value || m_attribute.AttributeType.Value == Dynamics.MetadataService.AttributeType.PrimaryKey 
                || DynamicsConnection.IsAttributeUpdateable(m_attribute.EntityLogicalName, Name); }
        }

        //--------------------------------------------------------------------
        public String FetchName
        {
            get { return m_fetchName; }
            set { m_fetchName = value; }
        }

        //====================================================================
        public Boolean IsPrimaryKey 
        {
            // True for a primary key by metadata type, or for an attribute the connection names as
            // a primary key for this entity.
            get { return m_attribute.AttributeType.Value == Dynamics.MetadataService.AttributeType.PrimaryKey 
                || DynamicsConnection.IsPrimaryKeyAttribute(m_attribute.EntityLogicalName, Name); }
        }

        //--------------------------------------------------------------------
        public String Name
        {
            get { return m_attribute.LogicalName; }
        }

        /// <summary>
        /// Returns the wrapped metadata instance itself, typed as object.
        /// </summary>
        public object AttributeMetadata
        {
            get { return m_attribute; }
        }

        //--------------------------------------------------------------------
        public Int32 Length
        {
            get { return m_length; }
        }

        public Int32 Precision
        {
            get { return m_precision; }
        }

        public Int32 Scale
        {
            get { return m_scale; }
        }

        //--------------------------------------------------------------------
        public String Reference
        {
            // Only lookup metadata carries targets. The first target's entity name is returned;
            // any further targets are ignored. An empty string is returned for non-lookups and for
            // lookups with no targets.
            get
            {
                String reference = String.Empty;

                if (m_attribute is Dynamics.MetadataService.LookupAttributeMetadata)
                {
                    Dynamics.MetadataService.LookupAttributeMetadata lookup = (Dynamics.MetadataService.LookupAttributeMetadata)m_attribute;
                    if (lookup.Targets.Length > 0)
                        reference = lookup.Targets[0];
                }

                return reference;
            }
        }
    }
}
