namespace GarbeNix.TaskFactory.Models
{
    using System.Collections.Generic;
    using System.Linq;

    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

    /// <summary>
    /// Meta Data Wrapper
    /// </summary>
    public class MetaDataWrapper : IMetaDataWrapper
    {
        private IList<CustomProperty> customProperties;

        private IList<Input> inputs;

        private IList<Output> outputs;

        private IList<RuntimeConnection> runtimeConnections;

        /// <summary>
        /// Initializes a new instance of the <see cref="MetaDataWrapper"/> class.
        /// </summary>
        public MetaDataWrapper()
        {
            // The parameterless constructor starts every collection empty rather than null, so
            // callers can add to them directly without a null check.
            this.CustomProperties = new List<CustomProperty>();
            this.Inputs = new List<Input>();
            this.Outputs = new List<Output>();
            this.RuntimeConnections = new List<RuntimeConnection>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MetaDataWrapper"/> class.
        /// </summary>
        /// <param name="metaData">The meta data.</param>
        public MetaDataWrapper(IDTSComponentMetaData100 metaData)
        {
            // Each mapping walks the live component metadata once and copies it into plain lists;
            // later changes to the component are not reflected here. A null metaData throws at
            // this first access.
            this.CustomProperties = this.MapCustomPropertyCollectionToCustomProperties(metaData.CustomPropertyCollection);
            this.Inputs = this.MapInputCollectionToInputs(metaData.InputCollection);
            this.Outputs = this.MapOutputCollectionToOutputs(metaData.OutputCollection);
            this.RuntimeConnections = this.MapRuntimeConnectionCollectionToRuntimeConnections(metaData.RuntimeConnectionCollection);
        }

        /// <summary>
        /// Maps the runtime connection collection to runtime connections.
        /// </summary>
        /// <param name="runtimeConnectionCollection">The runtime connection collection.</param>
        /// <returns>
        /// Runtime Connection Collection
        /// </returns>
        private IList<RuntimeConnection> MapRuntimeConnectionCollectionToRuntimeConnections(
            IDTSRuntimeConnectionCollection100 runtimeConnectionCollection)
        {
            List<RuntimeConnection> answer = new List<RuntimeConnection>();

            // An empty collection yields an empty list, never null.
            foreach (IDTSRuntimeConnection100 connection in runtimeConnectionCollection)
            {
                answer.Add(new RuntimeConnection(connection));
            }

            return answer;
        }

        /// <summary>
        /// Maps the output collection to outputs.
        /// </summary>
        /// <param name="outputCollection">The output collection.</param>
        /// <returns>
        /// Output Collection
        /// </returns>
        private IList<Output> MapOutputCollectionToOutputs(IDTSOutputCollection100 outputCollection)
        {
            List<Output> answer = new List<Output>();

            foreach (IDTSOutput100 output in outputCollection)
            {
                // Output properties are mapped separately because the Output constructor copies
                // only Name and ID and leaves Properties empty.
                Output newOutput = new Output(output) { Properties = this.MapCustomPropertyCollectionToCustomProperties(output.CustomPropertyCollection) };

                foreach (IDTSOutputColumn100 column in output.OutputColumnCollection)
                {
                    // Column-level custom properties are mapped here for the same reason: the
                    // OutputColumn constructor leaves its Properties list empty.
                    OutputColumn newColumn = new OutputColumn(column) { Properties = this.MapCustomPropertyCollectionToCustomProperties(column.CustomPropertyCollection) };

                    // Columns keep the order in which the output's column collection enumerates
                    // them.
                    newOutput.OutputColumns.Add(newColumn);
                }

                answer.Add(newOutput);
            }

            return answer;
        }

        /// <summary>
        /// Maps the input collection to inputs.
        /// </summary>
        /// <param name="inputCollection">The input collection.</param>
        /// <returns>
        /// Input Collection
        /// </returns>
        private IList<Input> MapInputCollectionToInputs(IDTSInputCollection100 inputCollection)
        {
            List<Input> answer = new List<Input>();

            foreach (IDTSInput100 input in inputCollection)
            {
                Input newInput = new Input(input) { Properties = this.MapCustomPropertyCollectionToCustomProperties(input.CustomPropertyCollection) };

                foreach (IDTSInputColumn100 column in input.InputColumnCollection)
                {
                    // Input columns hold only the upstream columns that are selected on this
                    // input; the virtual input below describes every column that is available.
                    InputColumn newColumn = new InputColumn(column) { Properties = this.MapCustomPropertyCollectionToCustomProperties(column.CustomPropertyCollection) };

                    newInput.InputColumns.Add(newColumn);
                }

                // External metadata columns are copied without custom properties, unlike input and
                // output columns.
                foreach (IDTSExternalMetadataColumn100 column in input.ExternalMetadataColumnCollection)
                {
                    ExternalMetadataColumn newColumn = new ExternalMetadataColumn(column);
                    newInput.ExternalMetadataColumns.Add(newColumn);
                }

                // GetVirtualInput is called once for each input, so the snapshot reflects the
                // upstream columns as they are at construction time.
                newInput.VirtualInput = new VirtualInput(input.GetVirtualInput());

                answer.Add(newInput);
            }

            return answer;
        }

        /// <summary>
        /// Maps the custom property collection to custom properties.
        /// </summary>
        /// <param name="customPropertyCollection">The custom property collection.</param>
        /// <returns>
        /// Custom Property Collection
        /// </returns>
        private IList<CustomProperty> MapCustomPropertyCollectionToCustomProperties(IDTSCustomPropertyCollection100 customPropertyCollection)
        {
            // Cast is needed because the collection is a non-generic enumerable; an element of any
            // other type would throw InvalidCastException.
            IEnumerable<IDTSCustomProperty100> list = customPropertyCollection.Cast<IDTSCustomProperty100>();

            // ToList forces the copy now, so the result does not re-read the live collection on
            // later enumeration. Value is copied as the same object reference, not cloned.
            return list.Select(
                x => new CustomProperty
                {
                    ID = x.ID,
                    IdentificationString = x.IdentificationString,
                    Name = x.Name,
                    Value = x.Value
                }).ToList();
        }

        #region Implementation of IMetaDataWrapper

        /// <summary>
        /// Gets or sets the custom properties.
        /// </summary>
        /// <value>
        /// The custom properties.
        /// </value>
        public IList<CustomProperty> CustomProperties
        {
            get
            {
                return this.customProperties;
            }

            set
            {
                // Setters store the given list as is, so null can be assigned and callers share
                // the list they pass in.
                this.customProperties = value;
            }
        }

        /// <summary>
        /// Gets the inputs.
        /// </summary>
        /// <value>
        /// The inputs.
        /// </value>
        public IList<Input> Inputs
        {
            get
            {
                return this.inputs;
            }
            set
            {
                this.inputs = value;
            }
        }

        /// <summary>
        /// Gets the outputs.
        /// </summary>
        /// <value>
        /// The outputs.
        /// </value>
        public IList<Output> Outputs
        {
            get
            {
                return this.outputs;
            }
            set
            {
                this.outputs = value;
            }
        }

        /// <summary>
        /// Gets the runtime connections.
        /// </summary>
        /// <value>
        /// The runtime connections.
        /// </value>
        public IList<RuntimeConnection> RuntimeConnections
        {
            get
            {
                return this.runtimeConnections;
            }

            set
            {
                this.runtimeConnections = value;
            }
        }
        #endregion
    }
}
