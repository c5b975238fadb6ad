/*
 * Wraps one attribute's metadata from the Dynamics metadata service and turns it into the SSIS
 * pipeline column shape that the rest of the code reads through IDynamicsAttribute. The data type
 * and length are worked out once in the constructor from the attribute type. Name, readability and
 * the raw metadata are read live from the wrapped object. The create, update and primary-key flags
 * trust the metadata when it says yes. When it says no, they defer to static checks on
 * DynamicsConnection, which can only turn a no into a yes.
 */
using System;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Dynamics.MetadataService;
using System.Runtime;
using System.ServiceModel;
using GarbeNix.TaskFactory.Dynamics.Dynamics2011;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    public class DynamicsAttribute : IDynamicsAttribute
    {



        /// <summary>
        /// mDynamicsAttributeMetadata
        /// </summary>
        private AttributeMetadata mDynamicsAttributeMetadata;

        /// <summary>
        /// Starts as the logical name and can be replaced through the FetchName setter; Name keeps
        /// reading the metadata, so the two can differ.
        /// </summary>
        private string mFetchName;
        private int mLength;
        /// <summary>
        /// mPrecision and mScale are set to 0 in the constructor and never changed in this class,
        /// so Precision and Scale always return 0 here.
        /// </summary>
        private int mPrecision;
        private int mScale;
        private DataType mType;

        public DynamicsAttribute(AttributeMetadata attr)
        {
            mDynamicsAttributeMetadata = attr;
            // Name reads LogicalName from mDynamicsAttributeMetadata, so that field must be
            // assigned before this line runs.
            mFetchName = Name;
            // Any type that reaches the default branch keeps DT_WSTR unless its length exceeds
            // 4000.
            mType = DataType.DT_WSTR; // the "something happened fall back" data type
            mLength = 0;
            mPrecision = 0;
            mScale = 0;

            // Every case except default leaves mLength at 0; only string-like attributes get a
            // length.
            switch (attr.AttributeType.Value)
            {
                case AttributeType.Boolean:
                    mType = DataType.DT_BOOL;
                    break;

                // These attribute types identify or reference records by GUID, so they all become
                // DT_GUID columns.
                case AttributeType.Customer:
                case AttributeType.Lookup:
                case AttributeType.Owner:
                case AttributeType.PrimaryKey:
                case AttributeType.UniqueIdentifier:
                    mType = DataType.DT_GUID;
                    break;

                case AttributeType.DateTime:
                    mType = DataType.DT_DBTIMESTAMP;
                    break;

                case AttributeType.Decimal:
                    mType = DataType.DT_DECIMAL;
                    break;

                case AttributeType.Float: // percent is a float in CRM, Numeric (which we had before) is a decimal. DT_R8 is the right type 
                    mType = DataType.DT_R8;
                    break;

                // Picklist values travel as their integer option codes, the same as Integer and
                // Status.
                case AttributeType.Integer:
                case AttributeType.Picklist:
                    mType = DataType.DT_I4;
                    break;

                case AttributeType.Memo:
                    mType = DataType.DT_NTEXT;
                    break;

                case AttributeType.Money:
                    mType = DataType.DT_CY;
                    break;

                case AttributeType.Status:
                    mType = DataType.DT_I4;
                    break;

                // Length is derived only here. A StringAttributeMetadata uses its MaxLength, a
                // MemoAttributeMetadata uses its own MaxLength, and anything else gets 250.
                default:
                {
                    // Determine the length of the string field based on the MetaData
                    if (attr is StringAttributeMetadata)
                    {
                        StringAttributeMetadata stringAttr = (StringAttributeMetadata)attr;
                        mLength = stringAttr.MaxLength.Value;
                    }
                    else if (attr is MemoAttributeMetadata)
                    {
                        MemoAttributeMetadata memoAttr = (MemoAttributeMetadata)attr;
                        mLength = memoAttr.MaxLength.Value;
                    }
                    else 
                    // handling for someone coming in with the DynamicsAttributeMetadata interface
                    // fallback on the samllest string size available in CRM (other then the specifc pick list of 100 that comes next
                        mLength = 250;
                    

                    // An SSIS DT_WSTR column holds at most 4000 characters. MaxLength 100 stays
                    // DT_WSTR with length 100, while MaxLength 10000 becomes DT_NTEXT with length
                    // 0, because a text stream column carries no length.
                    if (mLength > 4000)
                    {
                        mType = DataType.DT_NTEXT;
                        mLength = 0;
                    }
                    break;
                    }
            }
        }

        #region IDynamicsAttribute Members

        //--------------------------------------------------------------
        public int AttributeDataType
        {
            get
            {
                // Returns the SSIS DataType enum as its integer value, as the interface requires.
                return (int)mType;
            }
        }

        //--------------------------------------------------------------
        public int DynamicsAttributeType
        {
            get
            {
                // Returns the metadata's attribute type enum as an integer, not the mapped SSIS
                // type.
                return (int)mDynamicsAttributeMetadata.AttributeType.Value;
            }
        }

        //--------------------------------------------------------------
        public bool IsCreatable
        {
            get
            {
                // When ValidForCreate is true, this returns true without calling
                // DynamicsConnection; otherwise the answer comes from IsAttributeCreateable for
                // this entity and attribute.
                return mDynamicsAttributeMetadata.ValidForCreate.Value == true
                    ? true
                    : DynamicsConnection.IsAttributeCreateable(
                        mDynamicsAttributeMetadata.EntityLogicalName,
                        Name);
            }
        }


        //--------------------------------------------------------------
        public bool IsReadable
        {
            get
            {
                return
                    mDynamicsAttributeMetadata.ValidForRead.Value;
            }
        }

        //--------------------------------------------------------------
        public bool IsUpdateable
        {
            // Returns true without a DynamicsConnection lookup when ValidForUpdate is true or the
            // attribute type is PrimaryKey; only the remaining attributes are checked with
            // IsAttributeUpdateable.
            get
            {
                // Don't advertise the primary key as being updatable as this is what is causing the import to 
                // often times crash as the destination wants to update the primary key
                return (mDynamicsAttributeMetadata.ValidForUpdate.Value == true
                        || mDynamicsAttributeMetadata.AttributeType.Value == AttributeType.PrimaryKey)
                    ? true
                    : DynamicsConnection.IsAttributeUpdateable(
                        mDynamicsAttributeMetadata.EntityLogicalName,
                        Name);
            }
        }

        //--------------------------------------------------------------
        public string FetchName
        {
            get
            {
                // Holds whatever was last set, initially the logical name captured in the
                // constructor.
                return mFetchName;
            }

            set
            {
                mFetchName = value;
            }
        }

        //--------------------------------------------------------------
        public bool IsPrimaryKey
        {
            get
            {
                // A PrimaryKey attribute type answers true directly; any other type asks
                // DynamicsConnection.IsPrimaryKeyAttribute by entity and attribute name.
                return mDynamicsAttributeMetadata.AttributeType.Value == AttributeType.PrimaryKey
                    ? true
                    : DynamicsConnection.IsPrimaryKeyAttribute(
                        mDynamicsAttributeMetadata.EntityLogicalName,
                        Name);
            }
        }

        //--------------------------------------------------------------
        public string Name
        {
            get
            {
                return mDynamicsAttributeMetadata.LogicalName;
            }
        }


        public object AttributeMetadata
        {
            get
            {
                // Hands out the wrapped metadata typed as object, so callers must cast it back to
                // the metadata class.
                return mDynamicsAttributeMetadata;
            }
        }


        public int Length
        {
            get
            {
                return mLength;
            }
        }

        public int Precision
        {
            get
            {
                return mPrecision;
            }
        }

        public int Scale
        {
            get
            {
                return mScale;
            }
        }

        public string Reference
        {
            get
            {
                string reference = string.Empty;

                // Only lookup metadata yields a value: the first entry in Targets. Non-lookups and
                // lookups with an empty Targets array return an empty string.
                if (mDynamicsAttributeMetadata is LookupAttributeMetadata)
                {
                    LookupAttributeMetadata lookup = (LookupAttributeMetadata)mDynamicsAttributeMetadata;
                    if (lookup.Targets.Length > 0)
                    {
                        reference = lookup.Targets[0];
                    }
                }

                return reference;
            }
        }
        //--------------------------------------------------------------

        #endregion
    }
}
