#region Using Statements
using System;
using System.Collections.Generic;

using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
#endregion // Using Statements

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Configuration
{
    /// <summary>
    /// A class to manage the JsonUnpacker configuration.
    /// </summary>
    public class JsonUnpackerConfiguration : IUnpackerConfiguration
    {
        #region Data

        /// <summary>
        /// The dataflow component metadata instance.
        /// </summary>
        private readonly IDTSComponentMetaData100 metadata;

        /// <summary>
        /// The dataflow component's buffer mananger.
        /// </summary>
        private readonly IDTSBufferManager100 bufferManager;

        /// <summary>
        /// The output id.
        /// </summary>
        private const int outputId = 1;

        /// <summary>
        /// A map of column names to JSON query path.
        /// </summary>
        private Dictionary<string, string> queries;

        /// <summary>
        /// A map of column names to buffer indexes.
        /// </summary>
        private Dictionary<string, int> bufferIndexes;

        /// <summary>
        /// The one output for this component.
        /// </summary>
        private readonly IDTSOutput100 thisOutput;

        /// <summary>
        /// The one input for the component.
        /// </summary>
        private readonly IDTSInput100 thisInput;

        /// <summary>
        /// A map of the input column lineage ids to output lineage ids.
        /// </summary>
        private readonly Dictionary<int, int> lineageIdMap = new Dictionary<int, int>();

        #endregion // Data

        /// <summary>
        /// The default constructor for JsonUnpackerConfiguration.
        /// </summary>
        /// <param name="metadata">The metadata for the component (expected to only have 1 output).</param>
        /// <param name="bufferManager">The buffer manager for the component.</param>
        /// <exception cref="System.ArgumentNullException"><para><paramref name="metadata"/> was null.</para></exception>
        public JsonUnpackerConfiguration(IDTSComponentMetaData100 metadata, IDTSBufferManager100 bufferManager)
        {
            if (metadata == null)
            {
                throw new ArgumentNullException("metadata");
            }

            this.metadata = metadata;
            this.bufferManager = bufferManager;

            // As in the delimited configuration, the unpacked output is expected at index 1 and
            // the single input at index 0.
            thisOutput = this.metadata.OutputCollection[1];
            thisInput = this.metadata.InputCollection[0];
        }

        /// <summary>
        /// Caches the buffer column indexes and the inputs' column indexes.
        /// </summary>
        private void CacheOutputIndexes()
        {
            // Queries are cached on first use, and later calls reuse the same dictionaries.
            if (queries != null)
            {
                return;
            }

            queries = new Dictionary<string, string>();
            bufferIndexes = new Dictionary<string, int>();

            foreach (IDTSOutputColumn100 col in thisOutput.OutputColumnCollection)
            {
                // A column with a token path is unpacked from the JSON. Only columns without one
                // are considered for pass-through.
                var outputIndexProperty = MetadataHelpers.GetCustomPropertyInCollection(col.CustomPropertyCollection, "Token Path");
                if (MetadataHelpers.DoesPropertyHaveValue(outputIndexProperty))
                {
                    queries.Add(col.Name, outputIndexProperty.Value.ToString());
                    bufferIndexes.Add(col.Name,
                        bufferManager.FindColumnByLineageID(thisOutput.Buffer, col.LineageID));

                }
                else
                {
                    var inputLinageIdProperty = MetadataHelpers.GetCustomPropertyInCollection(col.CustomPropertyCollection, "Input Column Lineage Id");
                    if (MetadataHelpers.DoesPropertyHaveValue(inputLinageIdProperty))
                    {
                        // A leading '#' on the stored lineage id is removed before parsing. The
                        // map key is the output buffer index and the value is the input buffer
                        // index.
                        lineageIdMap.Add(bufferManager.FindColumnByLineageID(thisOutput.Buffer, col.LineageID), bufferManager.FindColumnByLineageID(thisInput.Buffer, Convert.ToInt32(inputLinageIdProperty.Value.ToString().Replace("#", ""))));
                    }
                }

            }
        }

        /// <summary>
        /// Gets a map of column names to their respective buffer index.
        /// </summary>
        /// <returns>A Dictionary&lt;string, int&gt; where the string is a column name and the int is its buffer index.</returns>
        public Dictionary<string, int> GetBufferIndexes()
        {
            this.CacheOutputIndexes();
            return bufferIndexes;
        }

        /// <summary>
        /// Gets a map of Input Index to Output Index for input columns that should be passed through.
        /// </summary>
        /// <returns>A Dictionary&lt;int, int&gt; of input to output indexes.</returns>
        public Dictionary<int, int> GetIncludedInputIndexes()
        {
            this.CacheOutputIndexes();
            return lineageIdMap;
        }

        /// <summary>
        /// Gets the unpacker derived from the output custom properties.
        /// </summary>
        /// <returns>An IUnpacker instance.</returns>
        public IUnpacker GetUnpacker()
        {
            this.CacheOutputIndexes();

            // A missing root path defaults to an empty string rather than null.
            var rootToken = MetadataHelpers.GetCustomPropertyValueInCollection<string>(thisOutput.CustomPropertyCollection, "Root Token Path", string.Empty);

            return new JsonUnpacker(queries, rootToken);
        }

        /// <summary>
        /// Gets a value if the component is configured correctly.
        /// </summary>
        /// <returns>An empty string if the configuration is correct or a string indicating error messages if it is not.</returns>
        public string Validate()
        {
            string builder = string.Empty;

            // Only the token paths are checked here; the root path and pass-through columns are
            // not validated.
            var output = metadata.OutputCollection[outputId];
            

            var indexIsDefined = false;
            // Finding one column with a token path satisfies the rule, so the loop exits early.
            foreach (IDTSOutputColumn100 column in output.OutputColumnCollection)
            {
                var indexProperty = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Token Path");

                if (!MetadataHelpers.DoesPropertyHaveValue(indexProperty))
                {
                    continue;
                }

                indexIsDefined = true;
                break;
            }

            if (!indexIsDefined)
            {
                builder += "You must have one output column with a defined xpath query on the Unpacked Data Output.\n";
            }

            return builder;
        }
    }
}
