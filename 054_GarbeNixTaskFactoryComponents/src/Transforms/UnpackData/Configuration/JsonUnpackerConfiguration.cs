/*
 * Reads the component metadata needed to unpack JSON. The second output holds the unpacked columns
 * and the root token path, and the first input supplies columns that are copied through.
 * BuildColumnIndexes walks the output columns once. Columns with a token path become maps from
 * name to path and from name to output buffer index. Columns that point to an input lineage id
 * become a map from output buffer index to input buffer index. Each getter runs that build first.
 * Validate uses only the metadata.
 */
using System;
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Configuration
{
    ///<summary>
    ///</summary>
    public class JsonUnpackerConfiguration : IUnpackerConfiguration
    {
        private readonly IDTSComponentMetaData100 _metadata;
        private readonly IDTSBufferManager100 _bufferManager;
        /// <summary>
        /// The unpacked columns and the root token path sit on the second output.
        /// </summary>
        private const int UnpackedOutputIndex = 1;
        /// <summary>
        /// Stays null until the first build and serves as its run-once flag; maps column name to
        /// token path.
        /// </summary>
        private Dictionary<string, string> _tokenQueries;
        /// <summary>
        /// Keyed by output buffer index, with the input buffer index as the value.
        /// </summary>
        private readonly Dictionary<int, int> _inputColumnsIncluded = new Dictionary<int, int>();
        private Dictionary<string, int> _bufferIndexes;

        private readonly IDTSOutput100 _output;
        private readonly IDTSInput100 _input;

        public JsonUnpackerConfiguration(IDTSComponentMetaData100 metadata, IDTSBufferManager100 bufferManager)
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

        private void BuildColumnIndexes()
        {
            // Later calls reuse the cached maps, so metadata edits after the first call are not
            // seen.
            if (_tokenQueries != null) return;

            _tokenQueries = new Dictionary<string, string>();
            _bufferIndexes = new Dictionary<string, int>();

            foreach (IDTSOutputColumn100 column in _output.OutputColumnCollection)
            {
                var customProperty = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Token Path");

                // A column with a token path is unpacked. Otherwise it may be a pass-through
                // column, and a column with neither property goes into no map.
                if (MetadataHelpers.DoesPropertyHaveValue(customProperty))
                {
                    _tokenQueries.Add(column.Name, customProperty.Value.ToString());
                    _bufferIndexes.Add(column.Name, _bufferManager.FindColumnByLineageID(_output.Buffer, column.LineageID));
                }
                else
                {
                    var inputColumn = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Input Column Lineage Id");

                    if (MetadataHelpers.DoesPropertyHaveValue(inputColumn))
                    {
                        // A stored value such as "#57" has its '#' removed and becomes 57 before
                        // it is resolved in the input buffer.
                        _inputColumnsIncluded.Add(_bufferManager.FindColumnByLineageID(_output.Buffer, column.LineageID), _bufferManager.FindColumnByLineageID(_input.Buffer, Convert.ToInt32(inputColumn.Value.ToString().Replace("#", string.Empty))));
                    }
                }
            }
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

            // If no root token path is set, an empty string is passed to the JSON unpacker.
            var rootTokenPath = MetadataHelpers.GetCustomPropertyValueInCollection(_output.CustomPropertyCollection,
                                                                                   "Root Token Path", String.Empty);
            return new JsonUnpacker(_tokenQueries, rootTokenPath);
        }

        /// <summary>
        /// Checks only that some output column has a token path; the root token path is not
        /// required here.
        /// </summary>
        public string Validate()
        {
            var errorMessage = String.Empty;

            var outputCollection = _metadata.OutputCollection[UnpackedOutputIndex];

            var hasPath = false;

            foreach (IDTSOutputColumn100 column in outputCollection.OutputColumnCollection)
            {
                var keyPath = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Token Path");

                if (!MetadataHelpers.DoesPropertyHaveValue(keyPath))
                {
                    continue;
                }

                hasPath = true;
                break;
            }

            if (!hasPath)
            {
                // The message refers to an xpath query, but the property this loop checks is
                // "Token Path".
                errorMessage += "You must have one output column with a defined xpath query on the Unpacked Data Output.\n";
            }

            return errorMessage;
        }
    }
}
