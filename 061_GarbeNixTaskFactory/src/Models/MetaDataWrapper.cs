/*
 * Converts an SSIS component's metadata into a tree of plain model objects. The tree holds
 * component custom properties, inputs with their columns, external metadata columns and virtual
 * input, outputs with their columns, and runtime connections. The metadata constructor walks each
 * collection once through the private Build methods and stores no reference to the metadata object
 * itself. BuildCustomProperties is the shared helper at every level, so component, input, input
 * column, output and output column properties are all copied the same way.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    public class MetaDataWrapper : IMetaDataWrapper
    {
        public IList<CustomProperty> CustomProperties { get; set; }

        public IList<Input> Inputs { get; set; }

        public IList<Output> Outputs { get; set; }

        public IList<RuntimeConnection> RuntimeConnections { get; set; }


        /// <summary>
        /// Yields an empty wrapper with all four lists allocated, ready to be filled by hand.
        /// </summary>
        public MetaDataWrapper()
        {
            CustomProperties = new List<CustomProperty>();
            Inputs = new List<Input>();
            Outputs = new List<Output>();
            RuntimeConnections = new List<RuntimeConnection>();
        }


        /// <summary>
        /// Each Build call reads one collection. An exception from any of them escapes the
        /// constructor, so no partially built wrapper is returned.
        /// </summary>
        public MetaDataWrapper(IDTSComponentMetaData100 metaData)
        {
            CustomProperties = BuildCustomProperties(metaData.CustomPropertyCollection);
            Inputs = BuildInputs(metaData.InputCollection);
            Outputs = BuildOutputs(metaData.OutputCollection);
            RuntimeConnections = BuildRuntimeConnections(metaData.RuntimeConnectionCollection);
        }

        /// <summary>
        /// Wraps each runtime connection in a RuntimeConnection, in collection order. An empty
        /// collection gives an empty list.
        /// </summary>
        private IList<RuntimeConnection> BuildRuntimeConnections(IDTSRuntimeConnectionCollection100 runtimeConnectionCollection)
        {
            List<RuntimeConnection> inputs = new List<RuntimeConnection>();

            foreach (IDTSRuntimeConnection100 connection in runtimeConnectionCollection)
            {
                inputs.Add(new RuntimeConnection(connection));
            }

            return inputs;
        }

        /// <summary>
        /// For each output, the Output constructor sets the name and ID, and its property list is
        /// replaced with a full copy. Each output column is then built the same way and appended.
        /// Output and column order follow the pipeline collections.
        /// </summary>
        private IList<Output> BuildOutputs(IDTSOutputCollection100 outputCollection)
        {
            List<Output> outputs = new List<Output>();

            foreach (IDTSOutput100 dtsOutput in outputCollection)
            {
                Output output = new Output(dtsOutput);
                output.Properties = BuildCustomProperties(dtsOutput.CustomPropertyCollection);

                foreach (IDTSOutputColumn100 dtsOutputColumn in dtsOutput.OutputColumnCollection)
                {
                    OutputColumn column = new OutputColumn(dtsOutputColumn);
                    column.Properties = BuildCustomProperties(dtsOutputColumn.CustomPropertyCollection);
                    output.OutputColumns.Add(column);
                }

                outputs.Add(output);
            }

            return outputs;
        }

        /// <summary>
        /// Builds inputs like outputs, but also copies the external metadata columns. It calls
        /// GetVirtualInput on every input, so each Input gets a VirtualInput even when it has no
        /// columns.
        /// </summary>
        private IList<Input> BuildInputs(IDTSInputCollection100 inputCollection)
        {
            List<Input> inputs = new List<Input>();

            foreach (IDTSInput100 dtsInput in inputCollection)
            {
                Input input = new Input(dtsInput);
                input.Properties = BuildCustomProperties(dtsInput.CustomPropertyCollection);

                foreach (IDTSInputColumn100 dtsInputColumn in dtsInput.InputColumnCollection)
                {
                    InputColumn column = new InputColumn(dtsInputColumn);
                    column.Properties = BuildCustomProperties(dtsInputColumn.CustomPropertyCollection);
                    input.InputColumns.Add(column);
                }

                foreach (IDTSExternalMetadataColumn100 column in dtsInput.ExternalMetadataColumnCollection)
                {
                    ExternalMetadataColumn dtsColumn = new ExternalMetadataColumn(column);
                    input.ExternalMetadataColumns.Add(dtsColumn);
                }

                input.VirtualInput = new VirtualInput(dtsInput.GetVirtualInput());

                inputs.Add(input);
            }

            return inputs;
        }

        /// <summary>
        /// Projects each pipeline property into a CustomProperty carrying its ID, identification
        /// string, name and value. ContainsID is left false. Cast throws if an item in the
        /// collection is not an IDTSCustomProperty100.
        /// </summary>
        private IList<CustomProperty> BuildCustomProperties(IDTSCustomPropertyCollection100 propertyCollection)
        {
            return propertyCollection.Cast<IDTSCustomProperty100>()
                .Select(property => new CustomProperty
                                        {
                                            ID = property.ID,
                                            IdentificationString = property.IdentificationString,
                                            Name = property.Name,
                                            Value = property.Value
                                        }).ToList();
        }
    }
}
