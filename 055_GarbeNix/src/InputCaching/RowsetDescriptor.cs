/*
 * Describes one rowset by ID and name, holding column information keyed by integer. Its
 * EndOfRowset flag starts false and is the only property with a public setter.
 */
using System.Collections.Generic;

namespace InputCaching
{
    class RowsetDescriptor
    {
        public RowsetDescriptor(int id, string name)
        {
            Id = id;
            Name = name;
            ColumnInfos = new Dictionary<int, GarbeNix.TaskFactory.Components.ColumnInfo>();
            EndOfRowset = false;
        }

        public int Id { get; private set; }
        public string Name { get; private set; }
        public IDictionary<int, GarbeNix.TaskFactory.Components.ColumnInfo> ColumnInfos { get; private set; }
        public bool EndOfRowset { get; set; }

    }
}
