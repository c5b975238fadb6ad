/*
 * Holds the execution-time view of one attached input: its ID, name, ColumnInfo entries keyed by
 * input column ID, and whether its end-of-rowset buffer has arrived.
 */
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components
{
    internal class InputInfo
    {
        public InputInfo(int id, string name)
        {
            Id = id;
            Name = name;
            ColumnInfos = new Dictionary<int, ColumnInfo>();
            EndOfRowset = false;

        }


        public int Id { get; private set; }
        public string Name { get; private set; }
        public IDictionary<int, ColumnInfo> ColumnInfos { get; private set; }
        public bool EndOfRowset { get; set; }
    }
}
