/*
 * Adds a column index to a column definition and raises a property-change notification named
 * "Index" whenever it is set.
 */
using System;

namespace GarbeNix.TaskFactory.FileGateway.ColumnDefinitions
{
    public class CsvColumnDefinition : ColumnDefinition
    {
        private int _index;

        public int Index
        {
            get { return _index; }
            set
            {
                _index = value;
                OnPropertyChanged("Index");
            }
        }
    }
}
