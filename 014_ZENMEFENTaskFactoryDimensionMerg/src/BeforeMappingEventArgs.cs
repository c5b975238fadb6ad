/*
 * Three EventArgs types carry ColumnInformation values for column mapping and checking
 * notifications. BeforeMappingEventArgs pairs a source and a destination column with a cancel flag
 * that starts false. AfterMappingEventArgs carries the same pair without a flag, and
 * AfterCheckEventArgs carries one source column with its checked state. Every value is fixed at
 * construction except the cancel flag.
 */
using System;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    public class BeforeMappingEventArgs : EventArgs
    {
        private bool _cancel;
        private ColumnInformation _sourceColumn;
        private ColumnInformation _destColumn;
        public BeforeMappingEventArgs(ColumnInformation sourceColumn, ColumnInformation destColumn)
        {
            _cancel = false;
            _sourceColumn = sourceColumn;
            _destColumn = destColumn;
        }

        /// <summary>
        /// This property is write-only: a handler sets the flag and only Cancelled reads it back.
        /// The last assignment wins, so setting true and then false leaves it false.
        /// </summary>
        public bool Cancel
        {
            set { _cancel = value; }
        }

        /// <summary>
        /// Returns the flag written through Cancel, which is false unless something set it.
        /// </summary>
        public bool Cancelled
        {
            get
            {
                return _cancel;
            }
        }

        public ColumnInformation SourceColumn
        {
            get
            {
                return _sourceColumn;
            }
        }

        public ColumnInformation DestColumn
        {
            get
            {
                return _destColumn;
            }
        }
    }

    public class AfterMappingEventArgs : EventArgs
    {
        private ColumnInformation _sourceColumn;
        private ColumnInformation _destColumn;

         public AfterMappingEventArgs(ColumnInformation sourceColumn, ColumnInformation destColumn)
        {
            _sourceColumn = sourceColumn;
            _destColumn = destColumn;
        }

        public ColumnInformation SourceColumn
        {
            get
            {
                return _sourceColumn;
            }
        }

        public ColumnInformation DestColumn
        {
            get
            {
                return _destColumn;
            }
        }
    }

    public class AfterCheckEventArgs : EventArgs
    {
        private ColumnInformation _sourceColumn;
        private bool _isChecked;

        /// <summary>
        /// isChecked is stored as given and cannot change after construction.
        /// </summary>
        public AfterCheckEventArgs(ColumnInformation sourceColumn, bool isChecked)
        {
            _sourceColumn = sourceColumn;
            _isChecked = isChecked;
        }

        public ColumnInformation SourceColumn
        {
            get { return _sourceColumn; }
        }

        public bool IsChecked
        {
            get { return _isChecked; }
        }
    }
}
