/*
 * Collects the rows of every attached input into an in-memory DataSet, one DataTable per input,
 * and once all inputs have finished renders a single XML document from that cache using the
 * template stored in the XSD property. The document goes out as one blob row on the component's
 * only output column. SetupForExecute must run first: it builds the cached tables, a map from
 * lineage ID to "Input.Column", and DataRelations taken from each column's ParentColumn property.
 * ProcessBuffer then fills the tables, PrimeOutput keeps the output buffer, and FinalizeInput
 * hands the cache and map to the generator. UpgradeComponent adds properties missing from older
 * saved versions, and detaching an input strips its mappings from the template.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;
using GarbeNix.TaskFactory.Components.Destinations.Xml;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components;
using XMLGenerator = GarbeNix.TaskFactory.Components.Transforms.Xml.XmlGenerator;

namespace GarbeNix.TaskFactory.Components.Transforms.Xml
{
    /// <summary>
    /// CurrentVersion is read back through reflection in UpgradeComponent and compared with the
    /// version saved in the package, so raising it makes older saved components run the upgrade
    /// steps.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsPipelineComponent(DisplayName = "TF XML Generator Transform", 
        Description = "The XML Generator Transform maps tabular input data into an XML document based on an XML Schema.",
        UITypeName =
            "GarbeNix.TaskFactory.Components.UI.Transforms.Xml.XmlGeneratorUI,GarbeNix.TaskFactory.Components120.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
        CurrentVersion = 6,
        IconResource = "GarbeNix.TaskFactory.Components.Resources.XmlGenerator.ico")]
    public sealed class XmlTransform : MultipleInSingleOutBase, IDisposable
    {
        /// <summary>
        /// Holds one DataTable per input, named after the input, plus the relations between them.
        /// SetupForExecute builds it, ProcessBuffer fills it and FinalizeInput reads it once every
        /// input has ended.
        /// </summary>
        private readonly DataSet _bufferCache = new DataSet();
        /// <summary>
        /// Maps a column lineage ID to "InputName.ColumnName". It is filled in SetupForExecute,
        /// used there to resolve "#"-style ParentColumn values, and passed to the generator.
        /// </summary>
        private readonly Dictionary<int, string> _columnLineageIds = new Dictionary<int, string>();
        /// <summary>
        /// Set by PrimeOutput; FinalizeInput writes to it, so it must have been assigned before the
        /// last input finishes.
        /// </summary>
        private PipelineBuffer _outputBuffer = null;
        /// <summary>
        /// Replaced with the stored "Output Encoding" property value in SetupForExecute; the
        /// initializer only covers calls made before that.
        /// </summary>
        private OutputEncoding _outputEncoding = OutputEncoding.UTF8;

        /// <summary>
        /// Determines applying the encoding property to output
        /// </summary>
        private Encoding GetOutputEncoding()
        {
            // Any value other than UTF8, including Unicode, selects Encoding.Unicode, which is
            // UTF-16 little-endian.
            if (_outputEncoding == OutputEncoding.UTF8)
            {
                return Encoding.UTF8;
            }
            return Encoding.Unicode;
        }

        #region Component Settings
        protected override string InitialName
        {
            get { return "TF XML Generator Transform"; }
        }

        protected override string InitialDescription
        {
            get
            { return "The XML Generator Transform maps tabular input data into an XML document based on an XML Schema."; }
        }

        /// <summary>
        /// These flags are read from the custom property collection on every access, converted with
        /// the invariant culture, so a stored "True" or a boxed bool both work.
        /// </summary>
        private bool CheckCharacters => 
            Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Check Characters"].Value, CultureInfo.InvariantCulture);

        private bool OmitXmlDeclaration =>
            Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Omit Xml Declaration"].Value, CultureInfo.InvariantCulture);

        private bool UsePrettyPrint =>
            Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Use Pretty Formatting"].Value, CultureInfo.InvariantCulture);

        private bool NewLineOnAttributes =>
            Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["New Line On Attributes"].Value, CultureInfo.InvariantCulture);

        /// <summary>
        /// This is an unboxing cast with no conversion, so the stored value must be boxed as the
        /// enum or as its underlying integer; a string value would throw InvalidCastException.
        /// </summary>
        private NewLineHandling NewLineHandling =>
            (NewLineHandling)ComponentMetaData.CustomPropertyCollection["New Line Handling"].Value;

        /// <summary>
        /// Each block below tests "at or below" its version rather than equality, so a component
        /// saved at version 1 passes through every block in order. For example, version 3 skips the
        /// first two blocks and runs the blocks for 3, 4 and 5, adding all properties introduced
        /// since then. Upgraded components get "Use Pretty Formatting" false, while new ones from
        /// SetupComponent get true.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            // Reading the attribute of this type keeps the target version in one place, the class
            // attribute.
            var attributeInfo = Attribute
                .GetCustomAttribute(typeof(XmlTransform), typeof(DtsPipelineComponentAttribute), false);

            var dtsPipelineComponentAttribute = (DtsPipelineComponentAttribute)attributeInfo;

            var currentVersion = dtsPipelineComponentAttribute.CurrentVersion;

            var existingVersion = ComponentMetaData.Version;

            if (currentVersion != existingVersion)
            {
                // Saved components at version 1 or lower hold a real XML Schema in the XSD
                // property. It is converted into the template form the generator reads, rooted at
                // the element named by RootElementName.
                if (existingVersion <= 1)
                {
                    var rootElement = new XmlQualifiedName(GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "RootElementName").Value.ToString(), "http://tempuri.org");
                    var xsd = GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "XSD").Value.ToString();
                    if (!string.IsNullOrEmpty(xsd))
                    {
                        // The stored schema text is read back as UTF-8 bytes.
                        var memoryStream = new MemoryStream(Encoding.UTF8.GetBytes(xsd));
                        // Stays empty only until the converted text is read back; the property is
                        // not touched when the stored XSD is empty.
                        var upgradedXml = string.Empty;

                        XmlSchema schema;
                        // With a null validation handler, XmlSchema.Read raises schema errors as
                        // exceptions, which stops the upgrade before the version number is
                        // updated.
                        using (var reader = new XmlTextReader(memoryStream))
                        {
                            schema = XmlSchema.Read(reader, null);
                        }

                        // The converted template is written as UTF-16 into a memory stream and
                        // then read back as a string.
                        using (var stream = new MemoryStream())
                        {
                            using (
                                XmlTextWriter writer = new XmlTextWriter(stream, Encoding.Unicode))
                            {
                                var upgrader = new XsdToXmlUpgrader(schema, rootElement);
                                // formatting to look nice
                                writer.Indentation = 4;
                                writer.Formatting = Formatting.Indented;
                                upgrader.WriteXml(writer);
                                // The current position is saved, the stream is rewound so the
                                // whole written text can be read back as a string, and then the
                                // position is restored.
                                long position = stream.Position;
                                stream.Position = 0;
                                upgradedXml = new StreamReader(stream).ReadToEnd();
                                stream.Position = position;
                            }
                        }

                        // Overwrites the schema with the converted template, so this conversion
                        // happens once per saved component.
                        ComponentMetaData.CustomPropertyCollection["XSD"].Value = upgradedXml;
                    }
                
                }

                if (existingVersion <= 2)
                {
                    // Version 2 and lower gain the encoding property with UTF-8 as default,
                    // matching the field's initial value.
                    CreateCustomProperty<OutputEncoding>("Output Encoding", "Output encoding format", OutputEncoding.UTF8, typeof(OutputEncoding).AssemblyQualifiedName);
                }

                if (existingVersion <= 3)
                {
                    // Versions up to 3 gain the temporary-file options, switched off and with an
                    // empty location, so upgraded packages keep buffering in memory.
                    CreateCustomProperty<bool>("Use Temporary File",
                        "Setting this option to true will buffer the xml data to disk rather than into memory before sending the data to the output. This is useful for large dataset.", false);
                    CreateCustomProperty<string>("Temporary File Location",
                        "Where should the temporary buffer file be placed? If this location is left empty, the temp directory will be used.", string.Empty);

                }

                if (existingVersion <= 4)
                {
                    CreateCustomProperty<bool>("Use Variable For Temporary File Location",
                        "Use a variable to define the path for the temporary file buffer.", false);
                    // The upgrade default here is false, so upgraded packages keep unindented
                    // output.
                    CreateCustomProperty<bool>("Use Pretty Formatting",
                        "Use this option to output the xml with linebreaks and indentation", false);
                }

                if (existingVersion <= 5)
                {
                    // Character checking defaults to true, matching XmlWriterSettings' own
                    // default.
                    CreateCustomProperty<bool>("Check Characters",
                        "Gets or sets a value that indicates whether the XML writer should check to ensure that all characters in the document conform to the \"2.2 Characters\" section of the W3C XML 1.0 Recommendation.", true);
                    CreateCustomProperty<bool>("Omit Xml Declaration",
                        "Indicates whether to omit an XML declaration.", false);
                    // The enum's assembly-qualified name is stored as the type converter, in the
                    // same way as for Output Encoding.
                    CreateCustomProperty<XmlNewLineHandling>("New Line Handling", "Set the New Line Handling for the xml writer: https://msdn.microsoft.com/en-us/library/system.xml.xmlwritersettings.newlinehandling(v=vs.110).aspx", XmlNewLineHandling.Replace)
                        .TypeConverter = typeof(XmlNewLineHandling).AssemblyQualifiedName;
                    CreateCustomProperty<bool>("New Line On Attributes",
                        "Indicates whether to add newline to each attribute.", false);
                }
                
                // Update the version to prevent upgrading on next execution
                ComponentMetaData.Version = currentVersion;
            }

        }

        /// <summary>
        /// Defines a new component: one input named Input0 whose error rows are not used, one
        /// DT_NTEXT output column named XML, and every custom property at its current default.
        /// </summary>
        protected override void SetupComponent()
        {
            base.SetupComponent();

            MainInput.Name = "Input0";
            MainInput.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;
            IDTSOutputColumn100 output = MainOutput.OutputColumnCollection.New();
            // DT_NTEXT takes no length, precision, scale or code page, hence the zeros.
            output.SetDataTypeProperties(DataType.DT_NTEXT, 0, 0, 0, 0);
            output.Name = "XML";

            CreateCustomProperty<string>("RootElementName", "The name for the root element in the XML document.", string.Empty);

            IDTSCustomProperty100 xsdProperty = CreateCustomProperty<string>("XSD", "The XSD to use as a template for the XML document.", string.Empty);
            // Flags to SSIS that the template text carries column identifiers.
            xsdProperty.ContainsID = true;

            CreateCustomProperty<OutputEncoding>("Output Encoding", "Output encoding format", OutputEncoding.UTF8, typeof(OutputEncoding).AssemblyQualifiedName);

            CreateCustomProperty<bool>("Use Temporary File", "Setting this option to true will buffer the xml data to disk rather than into memory before sending the data to the output. This is useful for large dataset.", false);

            CreateCustomProperty<string>("Temporary File Location", "Where should the temporary buffer file be placed? If this location is left empty, the temp directory will be used.", string.Empty);

            CreateCustomProperty<bool>("Use Variable For Temporary File Location", "Use a variable to define the path for the temporary file buffer.", false);

            CreateCustomProperty<bool>("Use Pretty Formatting", "Use this option to output the xml with linebreaks and indentation", true);

            CreateCustomProperty<bool>("Check Characters",
                "Gets or sets a value that indicates whether the XML writer should check to ensure that all characters in the document conform to the \"2.2 Characters\" section of the W3C XML 1.0 Recommendation.", true);
            CreateCustomProperty<bool>("Omit Xml Declaration",
                "Indicates whether to omit an XML declaration.", false);
            CreateCustomProperty<XmlNewLineHandling>("New Line Handling", "Set the New Line Handling for the xml writer: https://msdn.microsoft.com/en-us/library/system.xml.xmlwritersettings.newlinehandling(v=vs.110).aspx", XmlNewLineHandling.Replace)
                .TypeConverter = typeof(XmlNewLineHandling).AssemblyQualifiedName;
            CreateCustomProperty<bool>("New Line On Attributes",
                "Indicates whether to add newline to each attribute.", false);
        }
        #endregion

        #region Validation
        /// <summary>
        /// The checks run in a fixed order and stop at the first failure: license, at least one
        /// input, valid input columns, then the temporary path. Only after all of these does the
        /// base validation run.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsXmlGeneratorTransformEnabled");

            if (ComponentMetaData.InputCollection.Count < 1)
            {
                FireError(7, ComponentMetaData.Name, "This component must have at least one input.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!ComponentMetaData.AreInputColumnsValid)
            {
                // VS_NEEDSNEWMETADATA asks the designer to refresh the column metadata, instead of
                // marking the component as broken.
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            // The temporary path is only checked when disk buffering is switched on.
            var useTemporaryFile = Convert.ToBoolean(GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Use Temporary File").Value);
            if (useTemporaryFile)
            {
                var useVariablePath = Convert.ToBoolean(GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Use Variable For Temporary File Location").Value);
                var temporaryFileLocationValue = GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Temporary File Location").Value.ToString();
                var temporaryFileLocation = string.Empty;


                 // With the variable option on, the property holds a variable name and the folder
                 // is that variable's value; otherwise the property holds the folder itself.
                 temporaryFileLocation = (useVariablePath) ? GetVariableValue(temporaryFileLocationValue).ToString() : temporaryFileLocationValue;

                // If the file path is empty, they are going to rely on the temp directory
                if (!string.IsNullOrEmpty(temporaryFileLocation))
                {
                    // It it isn't empty, then it better exist 
                    if (!Directory.Exists(temporaryFileLocation))
                    {
                        // A folder that is set but missing fails validation here, even though
                        // FinalizeInput would fall back to the temp directory.
                        FireError(7, ComponentMetaData.Name,
                            string.Format("The temporary buffer path of '{0}' was not found. This path was defined by the variable '{1}' Make sure this path exists.", temporaryFileLocation, temporaryFileLocationValue));
                        return DTSValidationStatus.VS_ISBROKEN;
                    }
                }
            }


            return base.Validate();
        }

        /// <summary>
        /// The mappings are removed before the input is deleted, because the input is looked up by
        /// ID and matched by its name, and both need the input to still exist.
        /// </summary>
        public override void OnInputPathDetached(int inputId)
        {
            var xsd = GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "XSD").Value.ToString();
            if (!string.IsNullOrEmpty(xsd))
            {
                IDTSInput100 input = ComponentMetaData.InputCollection.FindObjectByID(inputId);
                RemoveMappingsForInput(xsd, input);
            }
            base.OnInputPathDetached(inputId);
            DeleteInput(inputId);
        }

        /// <summary>
        /// The template is parsed, cleaned and written back with XDocument.ToString, which emits no
        /// XML declaration.
        /// </summary>
        private void RemoveMappingsForInput(string XSD, IDTSInput100 input)
        {
            XDocument doc = XDocument.Parse(XSD);
            RemoveMappingForInput(doc.Root, input.Name);
            ComponentMetaData.CustomPropertyCollection["XSD"].Value = doc.ToString();
        }

        /// <summary>
        /// Walks the whole template tree. Wherever an element has a direct TFMappingGroup child
        /// whose text equals the input name, that element's mappings are cleared and the group
        /// marker is removed. Only the first such marker per element is removed. The walk then
        /// continues into the remaining children, so deeper groups for the same input are found as
        /// well.
        /// </summary>
        private void RemoveMappingForInput(XElement element, string inputName)
        {
            XElement groupMapping =
                element.Elements()
                    .Where(a => a.Name.LocalName == "TFMappingGroup" && a.Value == inputName)
                    .FirstOrDefault();
            if (groupMapping != null)
            {
                RemoveChildElementMappings(element);
                groupMapping.Remove();
            }
            
            foreach (XElement child in element.Elements())
            {
                RemoveMappingForInput(child, inputName);
            }
        }

        /// <summary>
        /// Removes only the first TFMappingAttribute directly under the element, then clears the
        /// text of every leaf below it. Leaves include nested TFMappingGroup markers, so groups
        /// under the cleared element end up with empty text, whatever input they named.
        /// </summary>
        private void RemoveChildElementMappings(XElement element)
        {
            XElement childMapping = element.Elements()
                .Where(a => a.Name.LocalName == "TFMappingAttribute")
                .FirstOrDefault();

            if (childMapping != null)
            {
                childMapping.Remove();
            }
            foreach (XElement child in element.Elements())
            {
                // Setting Value replaces all content of the child, including nested elements, so
                // it is only cleared when the child has no nested elements; otherwise we recurse.
                if (child.HasElements)
                {
                    RemoveChildElementMappings(child);
                }
                else
                {
                    child.Value = string.Empty;
                }

            }
        }
        #endregion

        #region Design Time
        /// <summary>
        /// Only keeps the buffer whose ID matches the main output; no rows are added here. If no ID
        /// matches, the field stays null.
        /// </summary>
        public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers)
        {
            for (int index = 0; index < outputs; index++)
            {
                if (outputIDs[index] == MainOutput.ID)
                {
                    _outputBuffer = buffers[index];
                }
            }
        }

        /// <summary>
        /// Converts the input information for a given column in a buffer to something that can be
        /// demonstrated in the cache. 
        /// </summary>
        /// <param name="buffer">A SSIS buffer</param>
        /// <param name="index">Column index</param>
        private object GetValueFromBuffer(PipelineBuffer buffer, int index)
        {
            object bufferObject = null;
            //nulls are nulls in the cache
            if (buffer.IsNull(index) || buffer[index].Equals(DBNull.Value) || buffer[index] == null)
            {
                return DBNull.Value;
            }

            bufferObject = buffer[index];

            BlobColumn blob = bufferObject as BlobColumn;
            // not a blob column? Return it straight up.
            if (blob == null)
            {
                return bufferObject;
            }

            //That means it's a clob or a blob
            switch (blob.ColumnInfo.DataType)
            {
                case DataType.DT_IMAGE:
                    // The blob length is cast to int, so the whole blob is read in one call
                    // starting at offset 0.
                    return Convert.ToBase64String(blob.GetBlobData(0, (int) blob.Length));
                case DataType.DT_NTEXT:
                case DataType.DT_TEXT:
                    return buffer.GetString(index);
                default:
                    throw new Exception("Unhandled long data found in buffer.");
            }
        }

        /// <summary>
        /// Every row is copied, by column name, into the cached table named after its input. That
        /// table must already exist from SetupForExecute. Nothing is sent to the output here.
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            //because of the way we have to cache the data, and that the cache requires the schema to be created first
            //we have to delay processing the buffers until all the inputs have supplied their schema
            while (buffer.NextRow())
            {
                DataRow newRow = _bufferCache.Tables[InputInfos[inputId].Name].NewRow();
                foreach (ColumnInfo columnInfo in InputInfos[inputId].ColumnInfos.Values)
                {
                    newRow[columnInfo.Name] = GetValueFromBuffer(buffer, columnInfo.BufferIndex);
                }

                _bufferCache.Tables[InputInfos[inputId].Name].Rows.Add(newRow);
            }
        }

        /// <summary>
        /// Called as each input finishes, but it only acts once every entry in InputInfos reports
        /// EndOfRowset. With three inputs, the first two calls do nothing and the third builds and
        /// sends the whole document.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
            if (InputInfos.Values.All(item => item.EndOfRowset))
            {
                CacheDataProvider dataProvider = new CacheDataProvider(_bufferCache);
                var xsd = GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "XSD").Value.ToString();
                // The generator receives the filled cache, the lineage-ID map, the template and
                // the variable dispenser, which allows the template to refer to package variables.
                XMLGenerator outputGenerator = new XMLGenerator(dataProvider, _columnLineageIds, xsd, VariableDispenser);

                var useTemporaryFile = Convert.ToBoolean(GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Use Temporary File").Value);
                var useVariablePath = Convert.ToBoolean(GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Use Variable For Temporary File Location").Value);
                var temporaryFileLocationValue = GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Temporary File Location").Value.ToString();
                var temporaryFileLocation = string.Empty;

                // The folder is resolved the same way as in Validate, but here a missing or empty
                // folder does not fail.
                temporaryFileLocation = (useVariablePath) ? GetVariableValue(temporaryFileLocationValue).ToString() : temporaryFileLocationValue;
                // If the folder doesn't exist or it's empty, use the Temp folder

                if (string.IsNullOrEmpty(temporaryFileLocation) || !Directory.Exists(temporaryFileLocation))
                {
                    // Falls back to the system temp directory without reporting anything.
                    temporaryFileLocation = Path.GetTempPath();
                }

                // A random file name is added even when buffering in memory, where the path is
                // then never used.
                temporaryFileLocation = Path.Combine(temporaryFileLocation, Path.GetRandomFileName());

                try
                {
                    Stream stream;
                    if (useTemporaryFile)
                    {
                        // CreateNew makes the open fail if a file with that name already exists,
                        // instead of overwriting it.
                        stream = new FileStream(temporaryFileLocation, FileMode.CreateNew);
                    }
                    else
                    {
                        stream = new MemoryStream();
                    }

                    using (stream)
                    {
                        // Every writer option comes from the custom properties read at this
                        // moment; the encoding comes from the value cached in SetupForExecute.
                        XmlWriterSettings xmlWriterSettings = new XmlWriterSettings()
                        {
                            // Set Base XmlWriterSettings based on User input
                            Encoding = GetOutputEncoding(),
                            CheckCharacters = CheckCharacters,
                            OmitXmlDeclaration = OmitXmlDeclaration,
                            Indent = UsePrettyPrint,
                            NewLineHandling = NewLineHandling,
                            NewLineOnAttributes = NewLineOnAttributes
                        };

                        using (XmlWriter outputWriter = XmlWriter.Create(stream, xmlWriterSettings))
                        {
                            outputGenerator.WriteXml(outputWriter);
                            // The stream is rewound so the generated bytes can be copied from its
                            // start.
                            stream.Position = 0;

                            // Exactly one output row is added for the whole document; its blob
                            // column is then filled in chunks.
                            _outputBuffer.AddRow();

                            //for high performance, we want to add the data to the buffer once we have a certain
                            //amount instead of one character at a time.
                            byte[] bytes = new byte[8192];
                            int count;
                            // The stream is copied in chunks of up to 8192 bytes into column 0,
                            // the single XML column. For example, 20000 bytes go out as 8192, 8192
                            // and 3616.
                            while ((count = stream.Read(bytes, 0, 8192)) > 0)
                            {
                                _outputBuffer.AddBlobData(0, bytes, count);
                            }
                        }
                    }
                }
                catch (OutOfMemoryException)
                {
                    // Only out-of-memory errors are rewritten, with advice to enable disk
                    // buffering; all other exceptions propagate unchanged.
                    throw new OutOfMemoryException("The process ran out of available memory while processing the XML Writer. To prevent this error from happening, set the 'Use Temporary File' option to true");
                }

                // The file stream has already been closed by the using block above, so deleting it
                // can succeed. Any failure to delete is ignored.
                try
                {
                    // NOTE: If the original file existed prior to the process, this won't 
                    // get deleted because of the file mode.
                    if (useTemporaryFile)
                    {
                        File.Delete(temporaryFileLocation);
                    }
                }
                catch (Exception)
                {
                    //if we can't delete it we can't delete it.
                }
                // The output is ended only after its single row has been written.
                _outputBuffer.SetEndOfRowset();
            }
        }

        /// <summary>
        /// The order matters. First the encoding is cached. Then the lineage map is built over all
        /// inputs before any ParentColumn is resolved, because a "#" reference can name a column of
        /// another input. Next comes one DataTable per input, and last come the relations between
        /// them.
        /// </summary>
        protected override void SetupForExecute()
        {
            _outputEncoding = (OutputEncoding)GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Output Encoding").Value;
            Dictionary<string, List<Tuple<string, string>>> relationLineageDictionary = new Dictionary<string, List<Tuple<string, string>>>();
            //we need a cache of the IDs to column names:
            foreach (InputInfo inputInfo in InputInfos.Values)
            {
                foreach (ColumnInfo columnInfo in inputInfo.ColumnInfos.Values)
                {
                    // Keys are lineage IDs; the values use the same "Input.Column" form as the
                    // relation pairs built below.
                    _columnLineageIds.Add(columnInfo.LineageId, $"{inputInfo.Name}.{columnInfo.Name}");
                }
            }
            foreach (InputInfo inputInfo in InputInfos.Values)
            {
                DataTable tableSchema = new DataTable(inputInfo.Name);

                // We need the relation lineages going into the columns
                relationLineageDictionary.Add(inputInfo.Name, new List<Tuple<string, string>>());

                foreach (ColumnInfo columnInfo in inputInfo.ColumnInfos.Values)
                {
                    bool typeConversionReversed = false;
                    // The SSIS buffer type is mapped to a managed type so the cached column can
                    // hold the values that ProcessBuffer copies in.
                    Type fullType =
                        PipelineComponent.BufferTypeToDataRecordType(
                            PipelineComponent.ConvertBufferDataTypeToFitManaged(columnInfo.DataType,
                                ref typeConversionReversed));

                    //all columns can be nullable, because data can come in out of order and there's no way to validate
                    //that a given column will be null or not null.
                    tableSchema.Columns.Add(columnInfo.Name, fullType).AllowDBNull = true;

                    object value;
                    // An empty ParentColumn means no relation. A value containing "#", such as
                    // "Orders.#42", is split on '.'; "#42" becomes 42 and is looked up in the map,
                    // for example giving "Orders.OrderId".
                    if (columnInfo.CustomProperties.TryGetValue("ParentColumn", out value) && !string.IsNullOrEmpty(value.ToString()))
                    {
                        string valueString = value.ToString();

                        // Convert for Preview Column Lineage or just inside the mapping column
                        if (value.ToString().Contains("#"))
                        {
                            var abc = valueString.Split('.');
                            valueString = _columnLineageIds[Convert.ToInt32(abc[1].Replace("#", string.Empty))];

                        }

                        // Each pair is (parent column, this column), both in "Input.Column" form.
                        relationLineageDictionary[inputInfo.Name].Add(new Tuple<string, string>(
                            valueString,
                            string.Format(CultureInfo.InvariantCulture, "{0}.{1}", inputInfo.Name, columnInfo.Name)));
                    }


                }
                _bufferCache.Tables.Add(tableSchema);
            }

            // The relations added below create key constraints, and rows can arrive out of order
            // across inputs. With enforcement off, a child row whose parent has not yet been
            // cached is accepted.
            _bufferCache.EnforceConstraints = false;
            foreach (KeyValuePair<string, List<Tuple<string, string>>> relationLineage in relationLineageDictionary)
            {
                // One relation is built per child input, holding all its parent/child column
                // pairs; two pairs give a two-column relation. The parent table is taken from the
                // first pair, and the relation is named "ParentTable_ChildInput".
                if (relationLineage.Value.Count > 0)
                {
                    List<DataColumn> colLineageCols = new List<DataColumn>();
                    List<DataColumn> colCols = new List<DataColumn>();

                    foreach (var relation in relationLineage.Value)
                    {
                        colLineageCols.Add(GetDataColumn(relation.Item1)); 
                        colCols.Add(GetDataColumn(relation.Item2));
                    }

                    string lineageTable = colLineageCols[0].Table.TableName;

                    DataRelation cacheRelation = new DataRelation(
                        string.Format(CultureInfo.InvariantCulture, "{0}_{1}", lineageTable, relationLineage.Key),
                        colLineageCols.ToArray(),
                        colCols.ToArray());

                    _bufferCache.Relations.Add(cacheRelation);
                }
            }
        }

        /// <summary>
        /// Splits "Table.Column" with CacheDataProvider.ParseSourceMapping and drops any '#'. If
        /// the remaining column part is numeric, it is treated as a lineage ID: the input with that
        /// table name is found, and the column with that LineageId supplies the real name. For
        /// example, "Orders.#42" resolves to the cached column whose lineage ID is 42.
        /// </summary>
        private DataColumn GetDataColumn(string columnName)
        {
            string sourcetable;
            string sourceColumn;
            CacheDataProvider.ParseSourceMapping(columnName, out sourcetable, out sourceColumn);
            sourceColumn = sourceColumn.Replace("#", string.Empty);
            if (IsNumeric(sourceColumn))
            {
                KeyValuePair<int, InputInfo> input =
                    InputInfos.Cast<KeyValuePair<int, InputInfo>>().Where(a => a.Value.Name == sourcetable).FirstOrDefault();
                KeyValuePair<int, ColumnInfo> column =
                    input.Value.ColumnInfos.Cast<KeyValuePair<int, ColumnInfo>>()
                        .Where(a => a.Value.LineageId == Convert.ToInt32(sourceColumn)).FirstOrDefault();

                var columnInfo = column.Value;
                return _bufferCache.Tables[sourcetable].Columns[columnInfo.Name];

            }
            return _bufferCache.Tables[sourcetable].Columns[sourceColumn];
        }

        /// <summary>
        /// Read-only and ignored columns are accepted. Read-write raises an error event and then
        /// throws, and any other usage type throws ArgumentOutOfRangeException.
        /// </summary>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
            switch (usageType)
            {
                case DTSUsageType.UT_READWRITE:
                    FireError(
                        51, "XmlTransform", $"The usage type of column {virtualInputColumn.Name} is read-write. Xml Transform only supports read-only usage type columns");
                    throw new PipelineComponentHResultException(-1071628253);
                case DTSUsageType.UT_READONLY:
                case DTSUsageType.UT_IGNORED:
                    break;
                default:
                    throw new ArgumentOutOfRangeException(nameof(usageType));
            }
        }

        /// <summary>
        /// Every selected read-only column gets an empty ParentColumn property. SetupForExecute
        /// later reads it to build the relations between inputs.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
            if (usageType == DTSUsageType.UT_READONLY)
            {
                CreateCustomPropertyInCollection<string>(currentInputColumn.CustomPropertyCollection, "ParentColumn", "The related parent column for this column.", string.Empty, string.Empty, false);
            }

        }
        #endregion

        #region Unsupported Support Methods
        /// <summary>
        /// The output is fixed to the single XML column; inserting columns is handed to
        /// PreventInsertOutputColumnAt.
        /// </summary>
        [SuppressMessage("Microsoft.Globalization", "CA1303:DoNotPassLiteralsAsLocalizedParameters", MessageId = "Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException.#ctor(System.String,System.Int32)"), CLSCompliant(false)]
        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name, string description)
        {
            PreventInsertOutputColumnAt();
            return null;
        }
        #endregion

        /// <summary>
        /// Only the cached DataSet is released; the output buffer belongs to the pipeline.
        /// </summary>
        public void Dispose()
        {

            if (_bufferCache != null)
            {
                _bufferCache.Dispose();
            }
        }

        /// <summary>
        /// The values start at 1. GetOutputEncoding treats any value other than UTF8 as UTF-16.
        /// </summary>
        public enum OutputEncoding
        {
            UTF8 = 1,
            Unicode = 2,
        }
    }

    /// <summary>
    /// A StringWriter normally reports UTF-16 as its Encoding; overriding it makes an XmlWriter
    /// over this writer declare utf-8, although the text itself is still held as a .NET string.
    /// </summary>
    internal class StringWriterUTF8 : StringWriter
    {
        public override Encoding Encoding
        {
            get { return Encoding.UTF8; }
        }
    }
}
