/*
 * Holds one column mapping: an input column, known both by name and by ID, paired with a
 * destination column. Two flags mark the pair as a key and the destination as an identity column.
 * A new mapping starts with empty strings and false flags rather than null.
 */
using System;

namespace GarbeNix.TaskFactory
{
    public class ColumnMapping
    {
        string mInputColumn = String.Empty;
        string mDestinationColumn = String.Empty;
        string mInputColumnID = String.Empty;
        bool mIsKey = false;
        bool mIsDestinationIdentify = false;

        public string InputColumn
        {
            get { return mInputColumn; }
            set { mInputColumn = value; }
        }

        public string DestinationColumn
        {
            get { return mDestinationColumn; }
            set { mDestinationColumn = value; }
        }

        public string InputColumnID
        {
            get { return mInputColumnID; }
            set { mInputColumnID = value; }
        }

        public bool IsKey
        {
            get { return mIsKey; }
            set { mIsKey = value; }
        }

        public bool IsDestinationIdentity
        {
            get { return mIsDestinationIdentify; }
            set { mIsDestinationIdentify = value; }
        }
    }
}
