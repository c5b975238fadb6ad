/*
 * Adapts an attribute from the Dynamics 2011 organization service to IDynamicsAttribute, mapping
 * its AttributeTypeCode to an SSIS DataType, length and scale once in the constructor. It follows
 * the same rules as the older metadata wrapper, with these differences: Decimal scale comes from
 * the metadata, BigInt maps to DT_I8, and State maps to DT_I4. A Uniqueidentifier attribute is
 * treated as the primary key and as updateable, without asking DynamicsConnection.
 */
using System;

using GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    /// <summary>
    /// Dynamics Attribute MetaData
    /// </summary>
    internal class DynamicsAttribute2011 : IDynamicsAttribute
    {
        #region Instance Variables
        /// <summary>
        /// Set once in the constructor; every property except FetchName, Length, Precision and
        /// Scale reads it on each call.
        /// </summary>
        readonly AttributeMetadata dynamicsAttribute;
        private string attributeName;
        private int attributeLength;
        private int attributePrecision;
        private int attributeScale;
        /// <summary>
        /// Fully qualified because the organization service proxy namespace imported above may also
        /// define a DataType.
        /// </summary>
        private Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType attributeDataType;
        #endregion

        #region Constructors
        public DynamicsAttribute2011(AttributeMetadata attribute)
        {
            dynamicsAttribute = attribute;
            attributeName = Name;
            // DT_WSTR is kept for every type that falls to the default branch with a length of
            // 4000 or less.
            attributeDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR;
            attributeLength = 0;
            attributePrecision = 0;
            attributeScale = 0;

            // Only the Decimal and default branches set anything besides the data type;
            // attributePrecision is never changed from 0.
            switch (attribute.AttributeType.Value)
            {
               
                case AttributeTypeCode.Boolean:
                    attributeDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL;
                    break;
                case AttributeTypeCode.Customer:
                case AttributeTypeCode.Lookup:
                case AttributeTypeCode.Owner:
                // Uniqueidentifier also drives IsPrimaryKey and IsUpdateable below, where it
                // short-circuits to true.
                case AttributeTypeCode.Uniqueidentifier:
                    attributeDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_GUID;
                    break;
                case AttributeTypeCode.DateTime:
                    attributeDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP;
                    break;
                case AttributeTypeCode.Decimal:
                    attributeDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DECIMAL;
                    // The type check guards the cast; a Decimal attribute without
                    // DecimalAttributeMetadata keeps scale 0.
                    if (attribute is DecimalAttributeMetadata)
                    {
                        // The Dynamics decimal precision (digits after the point) becomes the SSIS
                        // scale. For example, Precision 2 gives Scale 2 while Precision stays 0,
                        // and a missing Precision gives 0 through GetValueOrDefault.
                        attributeScale = ((DecimalAttributeMetadata)attribute).Precision.GetValueOrDefault();
                    }
                    break;
                case AttributeTypeCode.Double:
                    attributeDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R8;
                    break;
                case AttributeTypeCode.Integer:
                case AttributeTypeCode.Picklist:
                // State and Status both carry integer option codes, so they map to DT_I4 like
                // Integer and Picklist.
                case AttributeTypeCode.State:
                case AttributeTypeCode.Status:                   
                    attributeDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4;
                    break;
                case AttributeTypeCode.Memo:
                    attributeDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT;                   
                    break;
                case AttributeTypeCode.Money:
                    attributeDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_CY;
                    break;

                // BigInt needs 64 bits, so it maps to DT_I8 rather than DT_I4.
                case AttributeTypeCode.BigInt:
                    attributeDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8;
                    break;
                // String attributes take their MaxLength, memo metadata reaching this branch takes
                // its own MaxLength, and everything else falls back to 250.
                default:

                    if (attribute is StringAttributeMetadata)
                    {
                        var stringAttribute = (StringAttributeMetadata)attribute;
                        attributeLength = stringAttribute.MaxLength.Value;
                    }
                    else if (attribute is MemoAttributeMetadata)
                    {
                        var memoAttribute = (MemoAttributeMetadata)attribute;
                        attributeLength = memoAttribute.MaxLength.Value;
                    }
                    else
                    {
                        attributeLength = 250;
                    }

                    // DT_WSTR tops out at 4000 characters. A MaxLength of 4001 or more switches to
                    // DT_NTEXT, whose length is reported as 0.
                    if (attributeLength > 4000)
                    {
                        attributeDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT;
                        attributeLength = 0;
                    }
                    break;

            }                    
        }
        #endregion

        #region Properties
        public int AttributeDataType
        {
            // Exposes the SSIS enum as an integer for the interface.
            get { return (int)attributeDataType; }
        }
        public bool IsCreatable 
        { 
            get
            {
                // When the metadata says no, DynamicsConnection still gets a say; it can only turn
                // false into true.
                if (!dynamicsAttribute.IsValidForCreate.Value)
                {
                    return DynamicsConnection.IsAttributeCreateable(dynamicsAttribute.EntityLogicalName, Name);
                }

                return true;
            }
        }
        public bool IsReadable 
        { 
            get
            {
                return dynamicsAttribute.IsValidForRead.Value;
            } 
        }
        public bool IsUpdateable 
        { 
            get
            {
                // Metadata saying updateable returns true. Otherwise a Uniqueidentifier also
                // returns true, and any other type is left to
                // DynamicsConnection.IsAttributeUpdateable.
                if (!dynamicsAttribute.IsValidForUpdate.Value)
                {
                    if(dynamicsAttribute.AttributeType.Value != AttributeTypeCode.Uniqueidentifier)
                        return DynamicsConnection.IsAttributeUpdateable(dynamicsAttribute.EntityLogicalName, Name);
                }

                return true;
            } 
        }
        public object AttributeMetadata 
        { 
            get
            {
                return dynamicsAttribute;
            } 
        }
        public int DynamicsAttributeType 
        { 
            get
            {
                // Convert.ToInt32 on the enum gives its underlying numeric code, not the mapped
                // SSIS type.
                return Convert.ToInt32(dynamicsAttribute.AttributeType.Value);
            }
        }
        public string FetchName
        {
            // Initialised to the logical name in the constructor; the setter lets callers use a
            // different name in queries while Name still returns the metadata's LogicalName.
            get { return attributeName; }
            set { attributeName = value; }
        }
        public bool IsPrimaryKey 
        { 
            get
            {
                // Only Uniqueidentifier is taken as the key directly; other types are resolved by
                // DynamicsConnection.IsPrimaryKeyAttribute using the entity and attribute names.
                if (dynamicsAttribute.AttributeType.Value != AttributeTypeCode.Uniqueidentifier)
                {
                    return DynamicsConnection.IsPrimaryKeyAttribute(dynamicsAttribute.EntityLogicalName, Name);
                }

                return true;
            }
        }
        public int Length
        {
            get { return attributeLength; }
        }
        public string Name
        {
            get { return dynamicsAttribute.LogicalName; }
        }
        public int Precision
        {
            get { return attributePrecision; }
        }
        public string Reference
        {
            get
            {
                // Returns the first lookup target entity name, or an empty string for non-lookup
                // attributes and for lookups with no targets.
                string reference = string.Empty;

                if (dynamicsAttribute is LookupAttributeMetadata)
                {
                    var lkpAttribute = (LookupAttributeMetadata)dynamicsAttribute;

                    if (lkpAttribute.Targets.Length > 0)
                    {                        
                        reference = lkpAttribute.Targets[0];
                    }                    
                }

                return reference;
            }
        }
        public int Scale
        {
            get { return attributeScale; }
        }
        #endregion
    }
}
