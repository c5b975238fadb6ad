/*
 * Describes one pipeline input: its name, ID, error row disposition, custom properties, input
 * columns, external metadata columns and virtual input.
 */
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    public class Input
    {
        public string Name { get; set; }

        public int ID { get; set; }

        public bool IsSorted { get; set; }

        public IList<CustomProperty> Properties { get; set; }

        public IList<InputColumn> InputColumns { get; set; }

        public IList<ExternalMetadataColumn> ExternalMetadataColumns { get; set; }

        public VirtualInput VirtualInput { get; set; }

        public DTSRowDisposition ErrorRowDisposition { get; set; }

        /// <summary>
        /// Starts every collection empty rather than null, so builders such as MetaDataWrapper can
        /// call Add on them directly.
        /// </summary>
        public Input()
        {
            Properties = new List<CustomProperty>();
            InputColumns = new List<InputColumn>();
            ExternalMetadataColumns = new List<ExternalMetadataColumn>();
        }

        /// <summary>
        /// Chains to the parameterless constructor for the empty lists, then copies only the name,
        /// ID and error disposition. IsSorted stays false and VirtualInput stays null until set
        /// elsewhere.
        /// </summary>
        public Input(IDTSInput100 input) :
            this()
        {
            Name = input.Name;
            ID = input.ID;
            ErrorRowDisposition = input.ErrorRowDisposition;
        }
    }
}
