/*
 * Plain mutable holder for a row flag column's settings: a column name, a value type, four string
 * values for insert, update, reject and delete, and a key-defined flag, with no validation or
 * logic of its own, each property simply reading and writing its own backing field.
 */
using System;

using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

using GarbeNix.TaskFactory.ConnectionManagers;
using System.Runtime.CompilerServices;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using System.Data.OleDb;

namespace GarbeNix.TaskFactory.Components.Destinations.OracleUpsert
{
    class RowFlagColumnSettings
    {
        public bool IsKeyDefined
        {
            get
            {
                return mIsKeyDefined;
            }
            set
            {
                mIsKeyDefined = value;
            }
        }

        public string RowFlagColumn
        {
            get
            {
                return mRowFlagColumn;
            }
            set
            {
                mRowFlagColumn = value;
            }
        }

        /// <summary>
        /// The setter accepts any Type, including null, and nothing here checks that the four
        /// string values can be parsed as this type.
        /// </summary>
        public Type ValueType
        {
            set
            {
                mValueType = value;
            }
            get
            {
                return mValueType;
            }
        }

        /// <summary>
        /// The four value properties keep text exactly as given; their empty-string default is not
        /// distinguished from a value that was never set.
        /// </summary>
        public string InsertValue
        {
            set
            {
                mInsertValue = value;
            }
            get
            {
                return mInsertValue;
            }
        }

        public string UpdateValue
        {
            set
            {
                mUpdateValue = value;
            }
            get
            {
                return mUpdateValue;
            }
        }

        public string RejectValue
        {
            set
            {
                mRejectValue = value;
            }
            get
            {
                return mRejectValue;
            }
        }

        public string DeleteValue
        {
            set
            {
                mDeleteValue = value;
            }
            get
            {
                return mDeleteValue;
            }
        }

        private string mRowFlagColumn = String.Empty;

        private string mInsertValue = String.Empty;
        private string mUpdateValue = String.Empty;
        private string mRejectValue = String.Empty;
        private string mDeleteValue = String.Empty;
        private Type mValueType = typeof(string);
        /// <summary>
        /// Starts true, so a new instance reports a key as defined until a caller sets it false.
        /// </summary>
        private bool mIsKeyDefined = true;
    }
}
