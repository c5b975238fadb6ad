#region Using Statements
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
#endregion // Using Statements

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Configuration
{
    /// <summary>
    /// A class to manage the DelimitedUnpacker configuration.
    /// </summary>
    public class DelimitedUnpackerConfiguration : IUnpackerConfiguration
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
        /// A map of column names to packed data column indexes.
        /// </summary>
        private Dictionary<string, int> outputIndexes;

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
        /// The default constructor for DelimitedUnpackerConfiguration.
        /// </summary>
        /// <param name="metadata">The metadata for the component (expected to only have 1 output).</param>
        /// <param name="bufferManager">The buffer manager for the component.</param>
        /// <exception cref="System.ArgumentNullException"><para><paramref name="metadata"/> was null.</para></exception>
        public DelimitedUnpackerConfiguration(IDTSComponentMetaData100 metadata, IDTSBufferManager100 bufferManager)
        {
            if (metadata == null)
            {
                throw new ArgumentNullException("metadata");
            }

            this.metadata = metadata;
            this.bufferManager = bufferManager;

            // The output at index 1 is the unpacked data output; index 0 is left to other outputs.
            // The constructor fails if fewer than two outputs or no input exist.
            thisOutput = this.metadata.OutputCollection[1];
            thisInput = this.metadata.InputCollection[0];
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
            
            // Regex.Unescape turns an escape sequence such as \t into the single character it
            // names. Convert.ToChar then throws if the result is not exactly one character.
            var columnDelimiter = Convert.ToChar(Regex.Unescape(MetadataHelpers.GetCustomPropertyInCollection(thisOutput.CustomPropertyCollection, "Column Delimiter").Value.ToString()), CultureInfo.InvariantCulture);
            var rowDelimiter = Convert.ToChar(Regex.Unescape(MetadataHelpers.GetCustomPropertyInCollection(thisOutput.CustomPropertyCollection, "Row Delimiter").Value.ToString()), CultureInfo.InvariantCulture);
            // When the property has no value, the data is treated as having no header row.
            var containsHeaders = MetadataHelpers.GetCustomPropertyValueInCollection<bool>(thisOutput.CustomPropertyCollection, "Does Data Contain Headers", false);
            var quoteCharacter = Convert.ToChar(Regex.Unescape(MetadataHelpers.GetCustomPropertyInCollection(thisOutput.CustomPropertyCollection, "Quoted Text Character").Value.ToString()), CultureInfo.InvariantCulture);

            return new DelimitedUnpacker(outputIndexes, columnDelimiter, rowDelimiter, containsHeaders, quoteCharacter);
        }

        /// <summary>
        /// Caches the buffer column indexes and the inputs' column indexes.
        /// </summary>
        private void CacheOutputIndexes()
        {
            // The maps are built only once per instance, so metadata changes made after the first
            // call are not seen.
            if (outputIndexes != null)
            {
                return;
            }

            outputIndexes = new Dictionary<string, int>();
            bufferIndexes = new Dictionary<string, int>();

            // A column with a packed data index is an unpacked column. Only a column without one
            // is checked for a pass-through lineage id.
            foreach (IDTSOutputColumn100 col in thisOutput.OutputColumnCollection)
            {
                var outputIndexProperty = MetadataHelpers.GetCustomPropertyInCollection(col.CustomPropertyCollection, "Packed Data Column Index");
                if (MetadataHelpers.DoesPropertyHaveValue(outputIndexProperty))
                {
                    // Dictionary.Add throws when two output columns share a name.
                    outputIndexes.Add(col.Name, Convert.ToInt32(outputIndexProperty.Value));
                    bufferIndexes.Add(col.Name,
                        bufferManager.FindColumnByLineageID(thisOutput.Buffer, col.LineageID));

                    continue;
                }


                var inputLinageIdProperty = MetadataHelpers.GetCustomPropertyInCollection(col.CustomPropertyCollection, "Input Column Lineage Id");
                if (MetadataHelpers.DoesPropertyHaveValue(inputLinageIdProperty))
                {
                    // The stored lineage id may carry a leading '#', for example "#42", which is
                    // stripped before parsing. The key is the output buffer index and the value is
                    // the input buffer index, the reverse of the field's description.
                    lineageIdMap.Add(bufferManager.FindColumnByLineageID(thisOutput.Buffer, col.LineageID), bufferManager.FindColumnByLineageID(thisInput.Buffer, Convert.ToInt32(inputLinageIdProperty.Value.ToString().Replace("#", ""))));
                }
            }
        }

        /// <summary>
        /// Gets a value if the component is configured correctly.
        /// </summary>
        /// <returns>An empty string if the configuration is correct or a string indicating error messages if it is not.</returns>
        public string Validate()
        {
            var builder = string.Empty;

            // Validate reads the collection directly and does not depend on the cached maps, so it
            // can run before any buffer exists.
            var output = metadata.OutputCollection[outputId];
            var delimiterProperty = MetadataHelpers.GetCustomPropertyInCollection(output.CustomPropertyCollection, "Column Delimiter");
            if (!MetadataHelpers.DoesPropertyHaveValue(delimiterProperty))
            {
                builder += "Column delimiter cannot be empty.\n";
            }
            else
            {
                char ignore;
                // The column delimiter is unescaped before the check, as GetUnpacker does, so an
                // escape sequence such as \t passes as one character.
                if (!char.TryParse(Regex.Unescape(delimiterProperty.Value.ToString()), out ignore))
                {
                    builder += "Column delimiter should be a single character (e.g. | or , ) or escape character (e.g. T)";
                }
            }

            var rowDelimiterProperty = MetadataHelpers.GetCustomPropertyInCollection(output.CustomPropertyCollection, "Row Delimiter");
            if (!MetadataHelpers.DoesPropertyHaveValue(rowDelimiterProperty))
            {
                builder += "Row delimiter cannot be empty.\n";
            }
            else
            {
                char ignore;
                // The row delimiter is unescaped before the check, so "\n" passes as one
                // character.
                if(!char.TryParse(Regex.Unescape(rowDelimiterProperty.Value.ToString()), out ignore))
                {
                    builder += "Row delimiter should be a single character (e.g. | or , ) or escape character (e.g. \n or \u0010)";
                }
            }

            var indexIsDefined = false;
            // One output column with an index is enough, so the loop stops at the first one found.
            foreach (IDTSOutputColumn100 column in output.OutputColumnCollection)
            {
                var indexProperty = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Packed Data Column Index");

                if (!MetadataHelpers.DoesPropertyHaveValue(indexProperty))
                {
                    continue;
                }

                indexIsDefined = true;
                break;
            }

            if (!indexIsDefined)
            {
                builder += "You must have one output column with a defined packed data index.\n";
            }

            // Messages are concatenated, and an empty string means the configuration is valid.
            return builder;
        }
    }
}
