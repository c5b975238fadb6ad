/*
 * Snapshot of an SSIS virtual input: its name, its ID and a VirtualInputColumn copy of each of its
 * columns, in collection order.
 */
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    public class VirtualInput
    {
        public string Name { get; set; }
        public int ID { get; set; }
        public IList<VirtualInputColumn> VirtualInputColumns { get; set; }
        /// <summary>
        /// The parameterless constructor gives an empty column list, not null.
        /// </summary>
        public VirtualInput()
        {
            VirtualInputColumns = new List<VirtualInputColumn>();
        }

        public VirtualInput(IDTSVirtualInput100 input)
        {
            Name = input.Name;
            ID = input.ID;
            VirtualInputColumns = new List<VirtualInputColumn>();
            foreach(IDTSVirtualInputColumn100 column in input.VirtualInputColumnCollection)
            {
                VirtualInputColumns.Add(new VirtualInputColumn(column));
            }
        }

    }


}
