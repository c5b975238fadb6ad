/*
 * Builds one XML document from the rows of any number of pipeline inputs and emits it as a single
 * row in the output's only text column. At execute setup each input becomes a DataTable in a
 * shared DataSet. Input columns whose ParentColumn property names another column become
 * DataRelations between those tables. ProcessBuffer then copies every incoming row into its
 * input's table. Once every input has reached end of rowset, FinalizeInput hands the DataSet, a
 * lineage-ID-to-name map and the XSD template to MappingXmlWriter, writes to memory or a temporary
 * file, and streams the bytes into the output blob; PostExecute then empties the shared state for
 * the next run.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Microsoft.SqlServer.Dts.Pipeline;
using GarbeNix.TaskFactory.Components.Destinations.Xml;
using InputCaching;

namespace GarbeNix.TaskFactory.Components.Transforms.Xml
{
    /// <summary>
    /// Registers the class as a transform; CurrentVersion is the number UpgradeComponent reads and
    /// stamps on older stored metadata once it has been brought up to date.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsPipelineComponent(
        DisplayName = "TF XML Generator Transform",
        Description = "The XML Generator Transform maps tabular input data into an XML document based on an XML Schema.",
        ComponentType = ComponentType.Transform,
        IconResource = "GarbeNix.TaskFactory.Components.Resources.XmlGenerator.ico",
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.Xml.XmlGeneratorUI,GarbeNix.TaskFactory.Components140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
        CurrentVersion = 6
        )]
    public sealed class XmlTransform : MultipleInSingleOutBase, IDisposable
    {
        #region Private Members

        /// <summary>
        /// The buffer where the output is append to. 
        /// </summary>
        private PipelineBuffer _mainOutputBuffer;

        /// <summary>
        /// The child parent relationship mapping of the Xml output.
        /// </summary>
        private readonly DataSet _relationMapping = new DataSet();

        /// <summary>
        /// Used to store line age to verbose name.
        /// </summary>
        private readonly Dictionary<int, string> _lineageIdToNameMapping = new Dictionary<int, string>();

        /// <summary>
        /// Gets a boolean based on whether or not to check characters
        /// </summary>
        private bool CheckCharacters => Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Check Characters"].Value, CultureInfo.InvariantCulture);

        /// <summary>
        /// Gets a boolean based whether or not to omit xml declaration.
        /// </summary>
        private bool OmitXmlDeclaration => Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Omit Xml Declaration"].Value, CultureInfo.InvariantCulture);

        /// <summary>
        /// Gets a boolean indicating whether or not to use pretty formatting
        /// </summary>
        private bool UsePretty => Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Use Pretty Formatting"].Value, CultureInfo.InvariantCulture);

        /// <summary>
        /// Gets a boolean indicating whether or not to put each attribute on a new line
        /// </summary>
        private bool NewLineOnAttributes => Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["New Line On Attributes"].Value, CultureInfo.InvariantCulture);

        /// <summary>
        /// Gets the new line handling
        /// </summary>
        private NewLineHandling CharHandling => (NewLineHandling)ComponentMetaData.CustomPropertyCollection["New Line Handling"].Value;

        #endregion

        /// <summary>
        /// Read from the 'Output Encoding' property in SetupForExecute; UTF8 is used until that
        /// runs.
        /// </summary>
        private OutputEncoding _outputEncoding = OutputEncoding.UTF8;

        /// <summary>
        /// UTF8 gives UTF-8, and any other value gives UTF-16 through Encoding.Unicode.
        /// </summary>
        private Encoding GetEncoding()
        {
            if (_outputEncoding == OutputEncoding.UTF8)
                return UTF8Encoding.UTF8;

            return UnicodeEncoding.Unicode;
        }

        /// <summary>
        /// Stored as the 'Output Encoding' custom property, so the numbers 1 and 2 are what a saved
        /// package holds for each choice.
        /// </summary>
        public enum OutputEncoding
        {
            UTF8 = 1,
            Unicode = 2
        }

        #region Component Setup

        /// <summary>
        /// When an input loses its upstream path, mappings that refer to it are stripped from the
        /// XSD first, so the stored template no longer names that input once the input itself is
        /// deleted.
        /// </summary>
        public override void OnInputPathDetached(int inputId)
        {
            var xsd = ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "XSD").Value.ToString();
            if (!string.IsNullOrEmpty(xsd))
            {
                var input = ComponentMetaData.InputCollection.FindObjectByID(inputId);
                // validate xsd with the input and remove any mapping that is not compliant.
                CleanOutNonCompliantMappings(xsd, input);
            }
            
            base.OnInputPathDetached(inputId);
            this.DeleteInput(inputId);
        }

        /// <summary>
        /// Parses the stored XSD, removes the input's mappings from the whole tree starting at the
        /// root, and writes the edited text back to the XSD property.
        /// </summary>
        private void CleanOutNonCompliantMappings(string xsd, IDTSInput100 dtsInput)
        {
            var xdoc = XDocument.Parse(xsd);
            CleanOutMappings(xdoc.Root, dtsInput.Name);
            ComponentMetaData.CustomPropertyCollection["XSD"].Value = xdoc.ToString();
        }

        /// <summary>
        /// Walks the tree depth first. Where an element has a direct TFMappingGroup child whose
        /// text equals the input name, the values below that element are emptied and the marker is
        /// removed. Only the first matching marker per element is handled, and the walk still
        /// continues into every child.
        /// </summary>
        private void CleanOutMappings(XElement element, string inputName)
        {
            var foundElement = element.Elements().Where(x => string.Equals(x.Name.LocalName, "TFMappingGroup") && string.Equals(x.Value, inputName)).FirstOrDefault();
            if (foundElement != null)
            {
                SetEmptyValueForAllElements(element);
                foundElement.Remove();
            }

            foreach (var node in element.Elements())
            {
                CleanOutMappings(node, inputName);
            }
        }

        /// <summary>
        /// Removes the first "TFMappingAttribute" child at each level and sets the value of every
        /// remaining child without elements to an empty string, recursing into the others.
        /// </summary>
        private void SetEmptyValueForAllElements(XElement element)
        {
            var foundElement = element.Elements().Where(x => string.Equals(x.Name.LocalName, "TFMappingAttribute")).FirstOrDefault();
            if (foundElement != null)
            {
                foundElement.Remove();
            }
            foreach (var node in element.Elements())
            {
                // Setting Value replaces any child elements, so only a node without child
                // elements is emptied; the others are walked instead.
                if(node.HasElements)
                    SetEmptyValueForAllElements(node);
                else
                    node.Value = string.Empty;
            }
        }

        /// <summary>
        /// Keeps the buffer for the main output; rows are only added to it later in FinalizeInput,
        /// after every input has been read.
        /// </summary>
        public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers)
        {
            for (int i = 0; i < outputs; i++)
            {
                if (outputIDs[i] == MainOutput.ID)
                    _mainOutputBuffer = buffers[i];
            }
        }

        /// <summary>
        /// Turns one buffer cell into a DataTable value. Null cells become DBNull, text blobs are
        /// read as strings, and image blobs become Base64, so 3 bytes give 4 characters. Any other
        /// blob type throws.
        /// </summary>
        private object GetColumnValue(PipelineBuffer buffer, int index)
        {
            object value = null;
            if (buffer.IsNull(index) || buffer[index].Equals(DBNull.Value) || buffer[index] == null)
                return DBNull.Value;

            value = buffer[index];

            BlobColumn blobValue = value as BlobColumn;
            if (blobValue != null)
            {
                BufferColumn bufferColumn = blobValue.ColumnInfo;

                switch (bufferColumn.DataType)
                {
                    case DataType.DT_NTEXT: // DT_NTEXT
                    case DataType.DT_TEXT: //DT_TEXT
                        return buffer.GetString(index);

                    case DataType.DT_IMAGE: //DT_IMAGE
                        {
                            // The whole blob is read in one call, so its length has to fit in an
                            // int.
                            return Convert.ToBase64String(blobValue.GetBlobData(0, (int)blobValue.Length));
                        }
                    default:
                        throw new Exception("Unhandled long data found in buffer.");
                }
            }

            return value;
        }

        #endregion

        #region Buffer Processing

        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            // match column names to the inputs created for the multi input transform.
            while (buffer.NextRow())
            {                
                // Each input's rows go to the DataTable of the same name built in SetupForExecute,
                // and the row is filled column by column from the buffer positions recorded for
                // that input.
                var row = _relationMapping.Tables[_relationMapping.Tables.IndexOf(InputInfos[inputId].Name)].NewRow();

                foreach (var colInfo in InputInfos[inputId].ColumnInfos.Values)
                {
			            row[colInfo.Name] = GetColumnValue(buffer, colInfo.BufferIndex);
                }

                _relationMapping.Tables[_relationMapping.Tables.IndexOf(InputInfos[inputId].Name)].Rows.Add(row);
            }
        }

        /// <summary>
        /// Runs once per finished input, but does its work only on the call where the last input
        /// reaches end of rowset. The writer walks relations between tables, so every table must be
        /// filled first.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
            if (InputInfos.Values.All(x => x.EndOfRowset))
            {
                //Create the child wrapper xml transform with relationship setting.
                var serializer = new RelationNavigator(_relationMapping);
                var xsdTemplate = ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "XSD").Value.ToString();
                var xmlSerializer = new MappingXmlWriter(serializer, _lineageIdToNameMapping, xsdTemplate, VariableDispenser);
                
                // The three temporary-file settings are read once here; the path only matters when
                // 'Use Temporary File' is true.
                var useTemporaryFile = Convert.ToBoolean(ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Use Temporary File").Value);
                var useVariableFilePath = Convert.ToBoolean(ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Use Variable For Temporary File Location").Value);
                var temporaryBufferPathName = ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Temporary File Location").Value.ToString();
                var bufferPath = string.Empty;

                // The location comes either from the variable named by the property or from the
                // property text itself.
                if (useVariableFilePath)
                    bufferPath = GetVariableValue(temporaryBufferPathName).ToString();
                else
                    bufferPath = temporaryBufferPathName;

                // An empty or missing directory falls back to the system temp folder, so execution
                // carries on here even where Validate would report a missing path.
                if (string.IsNullOrEmpty(bufferPath) || !Directory.Exists(bufferPath))
                    bufferPath = Path.GetTempPath();
                
                // A random file name together with FileMode.CreateNew makes the open fail rather
                // than overwrite an existing file.
                bufferPath = Path.Combine(bufferPath, Path.GetRandomFileName());
                
                try
                {
                    // With 'Use Temporary File' off, the whole document is held in a MemoryStream,
                    // which is the case the OutOfMemoryException handler below speaks to.
                    using (var stream = useTemporaryFile ? (Stream) new FileStream(bufferPath, FileMode.CreateNew) : new MemoryStream())
                    {
                        // Every writer setting comes from the custom properties. CloseOutput means
                        // disposing the writer also closes the stream.
                        var settings = new XmlWriterSettings() {
                                                                 Encoding = GetEncoding(),
                                                                 CheckCharacters = CheckCharacters,
                                                                 OmitXmlDeclaration = OmitXmlDeclaration,
                                                                 Indent = UsePretty,
                                                                 NewLineHandling = CharHandling,
                                                                 NewLineOnAttributes = NewLineOnAttributes,
                                                                 CloseOutput = true
                                                             };

                        
                        using (var writer = XmlWriter.Create(stream, settings))
                        {
                            xmlSerializer.Write(writer);
                            // The stream is rewound so the document is read back from its start
                            // and copied into the output.
                            stream.Position = 0;
                            // Exactly one output row is added, and it holds the whole document in
                            // column 0.
                            _mainOutputBuffer.AddRow();
					                  var bytes = new byte[8192];
					                  int length;
					                  // Copied in 8192-byte chunks; for example, 20000 bytes are
					                  // appended as 8192, 8192 and 3616.
					                  while ((length = stream.Read(bytes, 0, 8192)) > 0)
					                  {
						                    _mainOutputBuffer.AddBlobData(0, bytes, length);
					                  }
                        }
                    }
                }
                catch (OutOfMemoryException)
                {
                    // Rethrown with a message that points to the temporary file option.
                    throw new OutOfMemoryException("The process ran out of available memory while processing the XML Writer. To prevent this error from happening, set the 'Use Temporary File' option to true");
                }
                try
                {
                    // The temporary file is deleted after use, and any failure while deleting it
                    // is ignored.
                    if(useTemporaryFile)
                    File.Delete(bufferPath);
                }
                catch {}

                // Ending the rowset here marks the single XML row as the whole output.
                _mainOutputBuffer.SetEndOfRowset();
            }
        }

        #endregion

        #region Execute Setup

        /// <summary>
        /// Builds the state that ProcessBuffer and FinalizeInput rely on. It expects PostExecute to
        /// have cleared the previous run, because Dictionary.Add and Tables.Add throw on a key or
        /// name that is already present.
        /// </summary>
        protected override void SetupForExecute()
        {
            // The stored property value is cast straight to the enum, so it must hold one of its
            // defined numbers for GetEncoding to pick it.
            _outputEncoding = (OutputEncoding)ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Output Encoding").Value;

            var columnNameLookup = new Dictionary<string, List<Tuple<string, string>>>();

            // Every input's columns are mapped before any table is built, so a ParentColumn value
            // can refer to a column of any input.
            foreach (var virtualInput in InputInfos.Values)
            {
                foreach (var colInfo in virtualInput.ColumnInfos.Values)
                {
                    // Names take the form 'Input.Column'; for example, lineage 42 in Input0 with
                    // column Id maps to 'Input0.Id'.
                    _lineageIdToNameMapping.Add(colInfo.LineageId, $"{virtualInput.Name}.{colInfo.Name}");
                }
            }

            // Build out the datatable and add to the dataset.
            foreach (var virtualInput in InputInfos.Values)
            {
                var table = new DataTable(virtualInput.Name);
                columnNameLookup.Add(virtualInput.Name, new List<Tuple<string, string>>());

                foreach (var cols in virtualInput.ColumnInfos.Values)
                {
                    var isBinary = false;

                    // The DataColumn type follows the buffer type after conversion to its managed
                    // equivalent, and every column accepts DBNull, matching GetColumnValue.
                    var col = table.Columns.Add(cols.Name, PipelineComponent.BufferTypeToDataRecordType(PipelineComponent.ConvertBufferDataTypeToFitManaged(cols.DataType, ref isBinary)));
                    col.AllowDBNull = true;
                    
                    // if a column has a 'ParentColum' custom property then track the mapping.
                    object colParent;
                    // A non-empty ParentColumn records a (parent, child) pair of 'Input.Column'
                    // names under this input.
                    if (cols.CustomProperties.TryGetValue("ParentColumn", out colParent))
                    {
                        if (!string.IsNullOrEmpty(colParent.ToString()))
                        {
                            string value = colParent.ToString();
                            // A value containing '#' holds a lineage ID after the first dot. For
                            // example, 'Input0.#42' yields 42, which is then replaced by its
                            // mapped name such as 'Input0.Id'.
                            if(colParent.ToString().Contains("#"))
                            {
                                var split = value.Split('.');
                                value = _lineageIdToNameMapping[Convert.ToInt32(split[1].Replace("#", string.Empty))];
                            }

                            columnNameLookup[virtualInput.Name].Add(new Tuple<string, string>(value, $"{virtualInput.Name}.{cols.Name}"));
                        }
                    }
                }
                _relationMapping.Tables.Add(table);
            }

            // adding relationships to the dataset.
            _relationMapping.EnforceConstraints = false;

            // EnforceConstraints is off so child rows load with or without matching parents. Each
            // input with pairs gets one DataRelation from the parent columns to its own columns,
            // named after the first parent's table, for example 'Input0_Input1'. All of an input's
            // parent columns must sit in one table, or the DataRelation constructor throws.
            foreach (var kvp in columnNameLookup)
            {
                if (kvp.Value.Count > 0)
                {
                    var pColList = new List<DataColumn>();
                    var cColList = new List<DataColumn>();
                    foreach (var rel in kvp.Value)
                    {
                        pColList.Add(ReturnLinkedDataRowValue(rel.Item1));
                        cColList.Add(ReturnLinkedDataRowValue(rel.Item2));
                    }

                    var pTable = (pColList[0]).Table.TableName;
                    var relationship =
                        new DataRelation($"{pTable}_{kvp.Key}", pColList.ToArray(), cColList.ToArray());
                    _relationMapping.Relations.Add(relationship);
                }
            }
        }

        /// <summary>
        /// Resolves 'Input.Column' text to a DataColumn in the shared DataSet. After the '#' is
        /// dropped, a numeric column part is taken as a lineage ID and looked up among that input's
        /// columns to find the real column name.
        /// </summary>
        private DataColumn ReturnLinkedDataRowValue(string virtualInputColumn)
        {
            string tableName;
            string columnName;
            RelationNavigator.SplitSourceMapping(virtualInputColumn, out tableName, out columnName);

            columnName = columnName.Replace("#", string.Empty);
            
            if (IsNumeric(columnName))
            {
                var matchingInput = InputInfos.Cast<KeyValuePair<int, RowsetDescriptor>>().Where(x => x.Value.Name == tableName).FirstOrDefault();
                var matchingColumn = matchingInput.Value.ColumnInfos.Cast<KeyValuePair<int, ColumnInfo>>().Where(x => x.Value.LineageId == Convert.ToInt32(columnName)).FirstOrDefault();
                var match = matchingColumn.Value;
                return _relationMapping.Tables[tableName].Columns[match.Name];
            }
            return _relationMapping.Tables[tableName].Columns[columnName];
        }

        #endregion

        /// <summary>
        /// Validates the current usage type for the column.
        /// </summary>
        /// <param name="virtualInputColumn">The current virtual input.</param>
        /// <param name="usageType">The usage type for the column.</param>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
            // Only read-only and ignored columns are allowed; a read-write column is reported and
            // then stopped with an HRESULT exception.
            switch (usageType)
            {
                case DTSUsageType.UT_READONLY:
                    return;
                case DTSUsageType.UT_READWRITE:
                    FireError(51, "XmlTransform", string.Format("The usage type of column {0} is read-write. Xml Transform only supports read-only usage type columns", virtualInputColumn.Name));
                    throw new PipelineComponentHResultException(-1071628253);
                case DTSUsageType.UT_IGNORED:
                    return;
                default:
                    throw new ArgumentOutOfRangeException(nameof(usageType));
            }
        }

        /// <summary>
        /// Post processes additional fields for the column.
        /// </summary>
        /// <param name="currentInputColumn">The curent input column.</param>
        /// <param name="usageType">The usage type for the input.</param>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
            // Each read-only column gets an empty ParentColumn property, which the user can fill
            // and SetupForExecute reads to build relations.
            if (usageType == DTSUsageType.UT_READONLY)
            {
                ComponentBase.CreateCustomPropertyInCollection<String>(currentInputColumn.CustomPropertyCollection, "ParentColumn", "The related parent column for this column.", string.Empty, string.Empty, false);
            }
        }

         #region Post Execute

        /// <summary>
        /// Cleans out all the state variables.
        /// </summary>
        public override void PostExecute()
        {
            // Clearing the lineage map lets the next SetupForExecute add the same IDs again.
            // Relations and the constraints they created are removed table by table, iterating
            // backwards so removal does not shift the indexes still to visit. Any exception is
            // swallowed, which also skips base.PostExecute.
            try
            {
                _lineageIdToNameMapping.Clear();
                _relationMapping.Relations.Clear();

                for (int i = 0; i < _relationMapping.Tables.Count; i++)
                {
                    for (int k = _relationMapping.Tables[i].ChildRelations.Count  - 1 ; k > -1 ; k--)
                    {
                        var relationship = _relationMapping.Tables[i].ChildRelations[k];

                        _relationMapping.Tables[relationship.ChildTable.TableName].Constraints.Remove(relationship.RelationName);
                        _relationMapping.Relations.Remove(relationship);
                    }

                    for (int k = _relationMapping.Tables[i].ParentRelations.Count  - 1 ; k > -1 ; k--)
                    {
                        _relationMapping.Relations.Remove(_relationMapping.Tables[i].ParentRelations[k]);
                    }

                    _relationMapping.Tables[i].Constraints.Clear();
                }
                    
                _relationMapping.Tables.Clear();
                _relationMapping.Clear();

                base.PostExecute();
            }
            catch
            {

            }
        }
        #endregion

        [CLSCompliant(false)]
        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name, string description)
        {
            // The output keeps only the single column made in SetupComponent, so inserting more is
            // refused and nothing is returned.
            PreventInsertOutputColumnAt();
            return null;
        }

        #region IDisposable Support
        


        public void Dispose()
        {
          // Disposes the shared DataSet.
          _relationMapping?.Dispose();
        }
        #endregion
        protected override string InitialName => "TF XML Generator Transform";

        protected override string InitialDescription => "The XML Generator Transform maps tabular input data into an XML document based on an XML Schema.";

        /// <summary>
        /// Sets up one input named Input0 and one DT_NTEXT output column named XML. It then creates
        /// each custom property that the rest of the class reads by name.
        /// </summary>
        protected override void SetupComponent()
        {
            base.SetupComponent();
            MainInput.Name = "Input0";
            MainInput.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;

            var output = MainOutput.OutputColumnCollection.New();
            output.SetDataTypeProperties(DataType.DT_NTEXT, 0, 0, 0, 0);
            output.Name = "XML";

            CreateCustomProperty("RootElementName", "The name for the root element in the XML document.", string.Empty, string.Empty, true);
            var xsd = CreateCustomProperty("XSD", "The XSD to use as a template for the XML document.", string.Empty, string.Empty, true);
            xsd.ContainsID = true;
            CreateCustomProperty("Output Encoding", "Output encoding format", OutputEncoding.UTF8, typeof(OutputEncoding).AssemblyQualifiedName, true);
            CreateCustomProperty("Use Temporary File", "Setting this option to true will buffer the xml data to disk rather than into memory before sending the data to the output. This is useful for large dataset.", false, string.Empty, true);
            CreateCustomProperty("Temporary File Location", "Where should the temporary buffer file be placed? If this location is left empty, the temp directory will be used.", string.Empty, string.Empty, true);
            CreateCustomProperty("Use Variable For Temporary File Location", "Use a variable to define the path for the temporary file buffer.", false, string.Empty, true);
            CreateCustomProperty<Boolean>("Use Pretty Formatting", "Use this option to output the xml with linebreaks and indentation", true, string.Empty, true);
            CreateCustomProperty<Boolean>("Check Characters", @"Gets or sets a value that indicates whether the XML writer should check to ensure that all characters in the document conform to the ""2.2 Characters"" section of the W3C XML 1.0 Recommendation.", true, string.Empty, true);
            CreateCustomProperty<Boolean>("Omit Xml Declaration", "Indicates whether to omit an XML declaration.", false, String.Empty, true);
            var charHandling = CreateCustomProperty<XmlNewLineHandling>("New Line Handling", "Set the New Line Handling for the xml writer: https://msdn.microsoft.com/en-us/library/system.xml.xmlwritersettings.newlinehandling(v=vs.110).aspx", XmlNewLineHandling.Replace, string.Empty, true);
            charHandling.TypeConverter = typeof(XmlNewLineHandling).AssemblyQualifiedName;
            CreateCustomProperty<Boolean>("New Line On Attributes", "Indicates whether to add newline to each attribute.", false, String.Empty, true);
        }

        /// <summary>
        /// Upgrades run cumulatively. Each block adds what later versions introduced, so a version
        /// 3 component runs the blocks for versions 3, 4 and 5 and is then stamped with
        /// CurrentVersion 6.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            var currentVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
            if (currentVersion != ComponentMetaData.Version)
            {
                if (ComponentMetaData.Version <= 1)
                {
                    // For version 1 components, the XSD is regenerated through XmlSchemaWriter,
                    // with a root named by RootElementName in a fixed namespace.
                    var qName = new XmlQualifiedName(ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "RootElementName").Value.ToString(), "http://tempuri.org");
                    var xsd = ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "XSD").Value.ToString();

                    if (!string.IsNullOrEmpty(xsd))
                    {
                        // The stored XSD is read as UTF-8 bytes.
                        var memoryStream = new MemoryStream(Encoding.UTF8.GetBytes(xsd));
                        var newXsd = string.Empty;

                        XmlSchema schema;

                        using (var reader = new XmlTextReader(memoryStream) { XmlResolver = null })
                        {
                            schema = XmlSchema.Read(reader, null);
                        }

                        using (var newStream = new MemoryStream())
                        {
                            using (var writer = new XmlTextWriter(newStream, UnicodeEncoding.Unicode))
                            {
                                var doc = new XmlSchemaWriter(schema, qName);

                                writer.Indentation = 4;
                                writer.Formatting = Formatting.Indented;
                                doc.Write(writer);
                                // The stream is rewound to read the generated schema as text, and
                                // then its position is restored.
                                var position = newStream.Position;
                                newStream.Position = 0;

                                newXsd = new StreamReader(newStream).ReadToEnd();

                                newStream.Position = position;
                            }
                        }

                        ComponentMetaData.CustomPropertyCollection["XSD"].Value = newXsd;
                    }
                }

                if (ComponentMetaData.Version <= 2)
                {
                    CreateCustomProperty("Output Encoding", "Output encoding format", OutputEncoding.UTF8, typeof(OutputEncoding).AssemblyQualifiedName, true);
                }

                if (ComponentMetaData.Version <= 3)
                {
                    CreateCustomProperty<Boolean>("Use Temporary File", "Setting this option to true will buffer the xml data to disk rather than into memory before sending the data to the output. This is useful for large dataset.", false, string.Empty, true);
                    CreateCustomProperty("Temporary File Location", "Where should the temporary buffer file be placed? If this location is left empty, the temp directory will be used.", string.Empty, string.Empty, true);
                }

                if (ComponentMetaData.Version <= 4)
                {
                    CreateCustomProperty("Use Variable For Temporary File Location", "Use a variable to define the path for the temporary file buffer.", false, string.Empty, true);
                    // Upgraded components get pretty formatting off, while SetupComponent turns it
                    // on for new ones.
                    CreateCustomProperty<Boolean>("Use Pretty Formatting", "Use this option to output the xml with linebreaks and indentation", false, string.Empty, true);
                }

                if (ComponentMetaData.Version <= 5)
                {
                    CreateCustomProperty<Boolean>("Check Characters", @"Gets or sets a value that indicates whether the XML writer should check to ensure that all characters in the document conform to the ""2.2 Characters"" section of the W3C XML 1.0 Recommendation.", true, string.Empty, true);
                    CreateCustomProperty<Boolean>("Omit Xml Declaration", "Indicates whether to omit an XML declaration.", false, string.Empty, true);
                    var charHandling = CreateCustomProperty<XmlNewLineHandling>("New Line Handling", "Set the New Line Handling for the xml writer: https://msdn.microsoft.com/en-us/library/system.xml.xmlwritersettings.newlinehandling(v=vs.110).aspx", XmlNewLineHandling.Replace, string.Empty, true);
                    charHandling.TypeConverter = typeof(XmlNewLineHandling).AssemblyQualifiedName;
                    CreateCustomProperty<Boolean>("New Line On Attributes", "Indicates whether to add newline to each attribute.", false, string.Empty, true);
                }

                ComponentMetaData.Version = currentVersion;
            }
        }

        /// <summary>
        /// Checks the license, then that there is at least one input, that the input columns are
        /// valid, and, when the temporary file is used, that a given directory exists. An empty
        /// path passes, because FinalizeInput falls back to the temp folder.
        /// </summary>
        public override DTSValidationStatus Validate() {

            Licensing.CheckLicense("IsXmlGeneratorTransformEnabled");

            if (ComponentMetaData.InputCollection.Count < 1) {
                FireError(7, ComponentMetaData.Name, "This component must have at least one input.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!ComponentMetaData.AreInputColumnsValid)
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;

            var useTemporaryFilePath = Convert.ToBoolean(ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Use Temporary File").Value);

            if (useTemporaryFilePath)
            {

                var useVariableFilePath = Convert.ToBoolean(ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Use Variable For Temporary File Location").Value);
                var tempFilePathName = ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Temporary File Location").Value.ToString();
                var tempFilePath = string.Empty;

                tempFilePath = useVariableFilePath ? GetVariableValue(tempFilePathName).ToString() : tempFilePathName;

                if (!string.IsNullOrEmpty(tempFilePath))
                {
                    if (!Directory.Exists(tempFilePath))
                    {
                        FireError(7, ComponentMetaData.Name, $"The temporary buffer path of '{tempFilePath}' was not found. This path was defined by the variable '{tempFilePathName}' Make sure this path exists.");
                        return DTSValidationStatus.VS_ISBROKEN;
                    }
                }
            }


            return base.Validate();
        }
    }
}
