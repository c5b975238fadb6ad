namespace GarbeNix.TaskFactory.Models
{
    using System.Collections.Generic;

    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

    /// <summary>
    /// Output Object
    /// </summary>
    public class Output
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Output"/> class.
        /// </summary>
        public Output()
        {
            // Both lists start empty so mapping code can add items straight away.
            this.Properties = new List<CustomProperty>();
            this.OutputColumns = new List<OutputColumn>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Output"/> class.
        /// </summary>
        /// <param name="output">The output.</param>
        public Output(IDTSOutput100 output)
        {
            // Only Name and ID are copied from the component output; Properties and OutputColumns
            // are filled by the caller afterwards.
            this.Properties = new List<CustomProperty>();
            this.OutputColumns = new List<OutputColumn>();

            this.Name = output.Name;
            // IsSorted is not read from the component output and stays false until set.
            this.ID = output.ID;
        }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        /// <value>
        /// The identifier.
        /// </value>
        public int ID { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is sorted.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is sorted; otherwise, <c>false</c>.
        /// </value>
        public bool IsSorted { get; set; }

        /// <summary>
        /// Gets or sets the properties.
        /// </summary>
        /// <value>
        /// The properties.
        /// </value>
        public IList<CustomProperty> Properties { get; set; }

        /// <summary>
        /// Gets or sets the output columns.
        /// </summary>
        /// <value>
        /// The output columns.
        /// </value>
        public IList<OutputColumn> OutputColumns { get; set; }
    }
}
