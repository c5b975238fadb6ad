/*
 * Describes one pipeline output with its name, ID, sort flag, custom properties and columns.
 */
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    public class Output
    {
        public string Name { get; set; }

        public int ID { get; set; }

        public bool IsSorted { get; set; }

        public IList<CustomProperty> Properties { get; set; }

        public IList<OutputColumn> OutputColumns { get; set; }

        public Output()
        {
            Properties = new List<CustomProperty>();
            OutputColumns = new List<OutputColumn>();
        }

        /// <summary>
        /// Copies only the name and ID. IsSorted stays false and both lists start empty, to be
        /// filled by the caller the way MetaDataWrapper.BuildOutputs does.
        /// </summary>
        public Output(IDTSOutput100 output)
        {
            Properties = new List<CustomProperty>();
            OutputColumns = new List<OutputColumn>();

            Name = output.Name;
            ID = output.ID;
        }
    }
}
