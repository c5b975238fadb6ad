/*
 * Reads the component metadata needed to unpack delimited text. The second output holds the
 * unpacked columns and the delimiter settings, and the first input supplies columns that are
 * copied through. BuildColumnIndexes walks the output columns once and sorts them into two groups.
 * Columns with a packed data index become maps from column name to position in the packed row and
 * from column name to output buffer index. Columns that point to an input lineage id become a map
 * from output buffer index to input buffer index. Every getter runs that build first, so callers
 * may use them in any order, and Validate reads only the metadata.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Configuration
{
    ///<summary>
    ///</summary>
    public class DelimitedUnpackerConfiguration : IUnpackerConfiguration
    {
        /// <summary>
        /// Only the metadata argument is null-checked; the buffer manager is first used inside
        /// BuildColumnIndexes.
        /// </summary>
        private readonly IDTSComponentMetaData100 _metadata;
        private readonly IDTSBufferManager100 _bufferManager;
        /// <summary>
        /// The unpacked columns and the delimiter properties sit on the second output in the
        /// collection.
        /// </summary>
        private const int UnpackedOutputIndex = 1;
        /// <summary>
        /// Stays null until the first build, and the build uses that null as its run-once flag.
        /// </summary>
        private Dictionary<string, int> _columnIndexes;
        /// <summary>
        /// Keyed by output buffer index, with the matching input buffer index as the value; the
        /// instance is created here and filled during the build.
        /// </summary>
        private readonly Dictionary<int, int> _inputColumnsIncluded = new Dictionary<int, int>();
        /// <summary>
        /// Maps column name to output buffer index, and holds the same names as _columnIndexes.
        /// </summary>
        private Dictionary<string, int> _bufferIndexes;

        private readonly IDTSOutput100 _output;
        private readonly IDTSInput100 _input;

        public DelimitedUnpackerConfiguration(IDTSComponentMetaData100 metadata, IDTSBufferManager100 bufferManager)
        {
            if (metadata == null)
            {
                throw new ArgumentNullException("metadata");
            }

            _metadata = metadata;
            _bufferManager = bufferManager;

            //unpacked output
            _output = _metadata.OutputCollection[UnpackedOutputIndex];
            _input = _metadata.InputCollection[0];
        }

        ///<summary>
        ///Gets a list of buffer indexes from the elements of the input data that were not used by the unpacker
        ///</summary>
        ///<returns>List</returns>
        public Dictionary<string, int> GetBufferIndexes()
        {
            BuildColumnIndexes();

            return _bufferIndexes;
        }

        public Dictionary<int, int> GetIncludedInputIndexes()
        {
            BuildColumnIndexes();

            return _inputColumnsIncluded;
        }

        ///<summary>
        /// Gets the instance of the unpacker
        ///</summary>
        ///<returns></returns>
        public IUnpacker GetUnpacker()
        {
            BuildColumnIndexes();

            // Regex.Unescape turns escape text into the real character, so a stored "\t" becomes a
            // tab; Convert.ToChar then throws unless exactly one character remains.
            var colDelimiter = Convert.ToChar(System.Text.RegularExpressions.Regex.Unescape(MetadataHelpers.GetCustomPropertyInCollection(_output.CustomPropertyCollection, "Column Delimiter").Value.ToString()), CultureInfo.InvariantCulture);
            var rowDelimiter = Convert.ToChar(System.Text.RegularExpressions.Regex.Unescape(MetadataHelpers.GetCustomPropertyInCollection(_output.CustomPropertyCollection, "Row Delimiter").Value.ToString()), CultureInfo.InvariantCulture);
            var containsHeaders = MetadataHelpers.GetCustomPropertyValueInCollection(_output.CustomPropertyCollection, "Does Data Contain Headers", false);
            var wrapperChar = Convert.ToChar(System.Text.RegularExpressions.Regex.Unescape(MetadataHelpers.GetCustomPropertyInCollection(_output.CustomPropertyCollection, "Quoted Text Character").Value.ToString()), CultureInfo.InvariantCulture);

            // The unpacker receives only the name to packed-index map; buffer positions stay here
            // for the caller to fetch.
            return new DelimitedUnpacker(_columnIndexes, colDelimiter, rowDelimiter, containsHeaders, wrapperChar);
        }

        private void BuildColumnIndexes()
        {
            // Later calls return the cached dictionaries, so metadata changes made after the first
            // call are not picked up.
            if (_columnIndexes != null) return;

            _columnIndexes = new Dictionary<string, int>();
            _bufferIndexes = new Dictionary<string, int>();
            foreach (IDTSOutputColumn100 column in _output.OutputColumnCollection)
            {
                var customProperty = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Packed Data Column Index");

                // A column with a packed index is unpacked. Otherwise it may be a pass-through
                // column, and a column with neither property goes into no map.
                if (MetadataHelpers.DoesPropertyHaveValue(customProperty))
                {
                    // Dictionary.Add throws on a repeated key, so two columns with the same name
                    // stop the build.
                    _columnIndexes.Add(column.Name, Convert.ToInt32(customProperty.Value));
                    _bufferIndexes.Add(column.Name, _bufferManager.FindColumnByLineageID(_output.Buffer, column.LineageID));
                }
                else
                {
                    var inputColumn = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Input Column Lineage Id");

                    if (MetadataHelpers.DoesPropertyHaveValue(inputColumn))
                    {
                        // The lineage id is stored as text and may contain '#'. For example "#57"
                        // becomes 57, which is then resolved against the input buffer.
                        _inputColumnsIncluded.Add(_bufferManager.FindColumnByLineageID(_output.Buffer, column.LineageID), _bufferManager.FindColumnByLineageID(_input.Buffer, Convert.ToInt32(inputColumn.Value.ToString().Replace("#",String.Empty))));
                    }
                }
            }
        }

        /// <summary>
        /// Appends every problem found to one message and returns an empty string when all checks
        /// pass.
        /// </summary>
        public string Validate()
        {
            var errorMessage = String.Empty;
            var outputCollection = _metadata.OutputCollection[UnpackedOutputIndex];
            var colDelimiterProperty = MetadataHelpers.GetCustomPropertyInCollection(outputCollection.CustomPropertyCollection, "Column Delimiter");

            if (!MetadataHelpers.DoesPropertyHaveValue(colDelimiterProperty))
            {
                errorMessage += "Column delimiter cannot be empty.\n";
            }
            else
            {
                char colDelimiter;

                // This check unescapes first, like the row delimiter check below and
                // GetUnpacker, so an escape such as \t counts as a single character here.
                if(!Char.TryParse(System.Text.RegularExpressions.Regex.Unescape(colDelimiterProperty.Value.ToString()), out colDelimiter))
                {
                    errorMessage += "Column delimiter should be a single character (e.g. | or , ) or escape character (e.g. T)";                    
                }
            }

            var rowDelimiter = MetadataHelpers.GetCustomPropertyInCollection(outputCollection.CustomPropertyCollection, "Row Delimiter");
            if (!MetadataHelpers.DoesPropertyHaveValue(rowDelimiter))
            {
                errorMessage += "Row delimiter cannot be empty.\n";
            }
            else
            {
                char rwDelimiter;
                if (!Char.TryParse(System.Text.RegularExpressions.Regex.Unescape(rowDelimiter.Value.ToString()), out rwDelimiter))
                {
                    errorMessage += "Row delimiter should be a single character (e.g. | or , ) or escape character (e.g. \n or \u0010)";
                }
            }

            // One output column with a packed data index is enough, so the loop stops at the first
            // match.
            var hasIndexColumn = false;

            foreach (IDTSOutputColumn100 column in outputCollection.OutputColumnCollection)
            {
                var dataColumnIndex = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Packed Data Column Index");

                if (!MetadataHelpers.DoesPropertyHaveValue(dataColumnIndex))
                {
                    continue;
                }

                hasIndexColumn = true;
                break;
            }

            if (!hasIndexColumn)
            {
                errorMessage += "You must have one output column with a defined packed data index.\n";
            }

            return errorMessage;
        }
    }
}
