/*
 * Reads SSIS component metadata to configure the XML unpacker. It collects output columns that
 * have an "Element XPath Query" property and finds their buffer indexes. It also maps pass-through
 * columns, which carry an input lineage ID, from their output buffer index to their input buffer
 * index. The maps are built lazily on the first call to any public getter and reused after that,
 * so the getters can be called in any order. Validate separately checks that a root query and at
 * least one element query are set.
 */
using System;
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Configuration
{
    public class XmlUnpackerConfiguration : IUnpackerConfiguration
    {
        private readonly IDTSComponentMetaData100 _metadata;
        private readonly IDTSBufferManager100 _bufferManager;
        /// <summary>
        /// Used as the index into the metadata's output collection, both in the constructor and in
        /// Validate.
        /// </summary>
        private const int OutputId = 1;
        /// <summary>
        /// Null until LoadDictionaries runs, and used as the flag that the maps are already built.
        /// </summary>
        private Dictionary<string, string> _xPathQueryDict;
        private Dictionary<string, int> _columnIndexDict;
        private readonly IDTSOutput100 _output;
        private readonly IDTSInput100 _input;
        /// <summary>
        /// Maps an output buffer column index to the input buffer column index whose value it
        /// takes.
        /// </summary>
        private readonly Dictionary<int, int> _includeColumns = new Dictionary<int, int>(); 

        public XmlUnpackerConfiguration(IDTSComponentMetaData100 metadata, IDTSBufferManager100 bufferManager)
        {
            if (metadata == null)
            {
                throw new ArgumentNullException("metadata");
            }
            _metadata = metadata;
            _bufferManager = bufferManager;
            _output = _metadata.OutputCollection[OutputId];
            _input = _metadata.InputCollection[0];
        }

        public Dictionary<string, int> GetBufferIndexes()
        {
            LoadDictionaries();            
            return _columnIndexDict;
        }

        public Dictionary<int, int> GetIncludedInputIndexes()
        {
            LoadDictionaries();
            return _includeColumns;
        }

        public IUnpacker GetUnpacker()
        {
            LoadDictionaries();
            // Both properties default to empty strings when they are absent.
            var xmlRootQuery = MetadataHelpers.GetCustomPropertyValueInCollection<string>(_output.CustomPropertyCollection,"Root XPath Query", string.Empty);
            var xmlNamespaces = MetadataHelpers.GetCustomPropertyValueInCollection<string>(_output.CustomPropertyCollection,"Xml Namespaces", string.Empty);           
            if (!String.IsNullOrEmpty(xmlNamespaces))
            {
                // The namespace property holds a serialized list; it is passed only when it is not
                // empty.
                var xmlNamespace = ListToXmlSerializer.DeserializeListObject<XmlNamespace>(xmlNamespaces);
                return new XmlUnpacker(_xPathQueryDict, xmlRootQuery, xmlNamespace);
            }
            return new XmlUnpacker(_xPathQueryDict, xmlRootQuery);
        }

        /// <summary>
        /// Runs once per instance. A column with an XPath query goes into both name-keyed maps;
        /// otherwise, a column with an input lineage ID goes into the include map. A column with
        /// neither is skipped. Two columns with the same name make Add throw.
        /// </summary>
        private void LoadDictionaries()
        {
            if (_xPathQueryDict != null)
            {
                return;
            }
            _xPathQueryDict = new Dictionary<string, string>();
            _columnIndexDict = new Dictionary<string, int>();
            foreach (IDTSOutputColumn100 column in _output.OutputColumnCollection)
            {
                var property = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Element XPath Query");
                if (MetadataHelpers.DoesPropertyHaveValue(property))
                {
                    _xPathQueryDict.Add(column.Name, property.Value.ToString());
                    _columnIndexDict.Add(column.Name,_bufferManager.FindColumnByLineageID(_output.Buffer, column.LineageID));
                }
                else
                {
                    var inputColumnLineageId = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Input Column Lineage Id");
                    if (MetadataHelpers.DoesPropertyHaveValue(inputColumnLineageId))
                    {
                        // The lineage value may carry a "#" prefix, for example "#42" becomes 42;
                        // a non-numeric value makes Convert.ToInt32 throw.
                        _includeColumns.Add(_bufferManager.FindColumnByLineageID(_output.Buffer, column.LineageID), _bufferManager.FindColumnByLineageID(_input.Buffer, Convert.ToInt32(inputColumnLineageId.Value.ToString().Replace("#", ""))));
                    }
                }
            }
        }

        /// <summary>
        /// Returns all problems joined with newline endings; an empty string means the
        /// configuration passed. It reads the metadata fresh rather than using the cached maps.
        /// </summary>
        public string Validate()
        {
            var errorMessage = string.Empty;

            var output = _metadata.OutputCollection[OutputId];

            var xPathRoot = MetadataHelpers.GetCustomPropertyInCollection(output.CustomPropertyCollection, "Root XPath Query");
            if (!MetadataHelpers.DoesPropertyHaveValue(xPathRoot))
            {
                errorMessage += "Root XPath Query cannot be empty.\n";
            }
            var atLeastOnePropertyExists = false;
            foreach (IDTSOutputColumn100 column in output.OutputColumnCollection)
            {
                var property = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection,
                    "Element XPath Query");
                if (MetadataHelpers.DoesPropertyHaveValue(property))
                {
                    atLeastOnePropertyExists = true;
                    // One column with a query is enough, so the scan stops at the first match.
                    break;
                }
            }
            if (!atLeastOnePropertyExists)
            {
                errorMessage += "You must have one output column with a defined xpath query on the Unpacked Data Output.\n";
            }
            return errorMessage;
        }
    }
}
