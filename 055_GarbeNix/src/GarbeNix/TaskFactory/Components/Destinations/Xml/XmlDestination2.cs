/*
 * Writes rows from one or more pipeline inputs into a single XML file shaped by an XSD template
 * that is stored in a custom property. At execution setup the component builds a DataSet with one
 * table per input. It links the tables through DataRelations taken from each column's
 * "ParentColumn" property, opens the file named by the connection manager, and hands an XmlWriter
 * to an InputCacheManager through an InputCacheXmlWriter. ProcessBuffer copies each buffer's rows
 * into object arrays and passes them to that shared manager under a lock. FinalizeInput closes the
 * document once every input has reached end of data. Validation checks sort keys, the XSD, and the
 * lineage IDs the XSD refers to, and PostExecute empties the DataSet and mappings so the next
 * execution can build them again.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Linq;

using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using System.Runtime.InteropServices;

using InputCaching;
using GarbeNix.TaskFactory.Components.ColumnComparers;
using GarbeNix.TaskFactory.Components.CacheWriters;



namespace GarbeNix.TaskFactory.Components.Destinations.Xml
{
    /// <summary>
    /// CurrentVersion here is the number UpgradeComponent compares with the version saved in the
    /// package metadata, and then stamps onto it.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsPipelineComponent(DisplayName = "TF XML Output Destination", 
        CurrentVersion = 3, 
        IconResource = "GarbeNix.TaskFactory.Components.Resources.XmlDestination2.ico", 
        LocalizationType = typeof(XmlDestination2), 
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Xml.XmlDestination2UI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39", 
        ComponentType = ComponentType.DestinationAdapter)]
    [ComVisible(false)]
    public class XmlDestination2 : MultipleInputDestinationBase, IDisposable
    {
        //fields
        private InputCacheManager _executionHistory;
        /// <summary>
        /// Created in SetupForExecute; because the writer settings set CloseOutput, closing _writer
        /// in FinalizeInput also closes this stream.
        /// </summary>
        private FileStream _stream;
        private XmlWriter _writer;

        /// <summary>
        /// Holds the InputCacheXmlWriter built in SetupForExecute; the same object is also given to
        /// the InputCacheManager, which drives it.
        /// </summary>
        private IInputCacheWriter _cache;

        //defered in order to check validity
        private List<int> _inputBufferColumnIndices;

        /// <summary>
        /// Schema holder with one DataTable per input and relations built from ParentColumn
        /// settings; it is rebuilt in each SetupForExecute, emptied in PostExecute and disposed in
        /// Dispose.
        /// </summary>
        private readonly DataSet _dataSet = new DataSet();
        /// <summary>
        /// Maps a column lineage ID to "InputName.ColumnName", e.g. 57 -&gt; "Orders.Id";
        /// Dictionary.Add throws on a repeated key, so PostExecute must clear it before the next
        /// setup refills it.
        /// </summary>
        private readonly Dictionary<int, string> _propertyMappings = new Dictionary<int, string>();

        /// <summary>
        /// Stays at UTF8 until SetupForExecute reads the "Output Encoding" custom property.
        /// </summary>
        private OutputEncoding _outputEncoding = OutputEncoding.UTF8;

        /// <summary>
        /// Values stored in the "Output Encoding" custom property; ConvertOutputEncoding turns them
        /// into a System.Text.Encoding.
        /// </summary>
        public enum OutputEncoding
        {
            UTF8 = 1,
            Unicode = 2,
            /// <summary>
            /// The Description gives a friendlier display text than the member name.
            /// </summary>
            [Description("UTF Without BOM")]
            Utf8WithoutBom = 3
        }

        //constructor
        public XmlDestination2() { }

        //methods
        private Encoding ConvertOutputEncoding()
        {
            // Encoding.UTF8 writes a byte order mark at the start of the file.
            if (_outputEncoding == OutputEncoding.UTF8) return Encoding.UTF8;
            // Passing false to UTF8Encoding suppresses the byte order mark.
            if (_outputEncoding == OutputEncoding.Utf8WithoutBom) return new UTF8Encoding(false);
            // Unicode and any other stored value fall through to UTF-16 little-endian.
            return Encoding.Unicode;
        }


        #region key properties

        /// <summary>
        /// The stored value is cast to the comparer's enum and passed to InputCacheManager in
        /// SetupForExecute to order Guid key values.
        /// </summary>
        protected GarbeNix.TaskFactory.Components.ColumnComparers.GuidColumnComparer.GuidSortAlgorithm GuidSortAlgorithm { get { return (GarbeNix.TaskFactory.Components.ColumnComparers.GuidColumnComparer.GuidSortAlgorithm)ComponentMetaData.CustomPropertyCollection["Guid Sort Algorithm"].Value; } }
        #endregion

        protected override string InitialName
        {
            get { return "TF XML Output Destination"; }
        }

        protected override string InitialDescription
        {
            get { return "The XML Output Destination maps tabular input data into an XML document based on an XML Schema."; }
        }

        /// <summary>
        /// These writer options are read only once, when SetupForExecute builds the
        /// XmlWriterSettings, so changes made during a run have no effect on it.
        /// </summary>
        protected bool UsePrettyPrint { get { return Convert.ToBoolean(this.ComponentMetaData.CustomPropertyCollection["Use Pretty Formatting"].Value, CultureInfo.InvariantCulture); } }
        protected bool CheckCharacters { get { return Convert.ToBoolean(this.ComponentMetaData.CustomPropertyCollection["Check Characters"].Value, CultureInfo.InvariantCulture); } }
        protected bool OmitXmlDeclaration { get { return Convert.ToBoolean(this.ComponentMetaData.CustomPropertyCollection["Omit Xml Declaration"].Value, CultureInfo.InvariantCulture); } }
        protected bool NewLineOnAttributes { get { return Convert.ToBoolean(this.ComponentMetaData.CustomPropertyCollection["New Line On Attributes"].Value, CultureInfo.InvariantCulture); } }
        /// <summary>
        /// The property is created with an XmlNewLineHandling default and is cast here to
        /// NewLineHandling.
        /// </summary>
        protected NewLineHandling NewLineHandling { get { return (NewLineHandling)this.ComponentMetaData.CustomPropertyCollection["New Line Handling"].Value; } }


        /// <summary>
        /// Resolves the output file path from the runtime connection named "XMLFILECONNECTION", the
        /// name SetupComponent gives it.
        /// </summary>
        private string ResolvedConnectionString
        {
            get
            {
                var cManager = ComponentMetaData.RuntimeConnectionCollection["XMLFILECONNECTION"];

                if (cManager == null || cManager.ConnectionManager == null)
                {
                    throw new Exception("No connection manager has been selected.");
                }

                // A file connection manager returns its path as a string; any other connection
                // object gives null here and leads to the second exception.
                var path = cManager.ConnectionManager.AcquireConnection(null) as string;

                if (path != null)
                {
                    return path;
                }

                throw new Exception("Xml Output Destination requires a file based connection manager.");
            }
        }



        /// <summary>
        /// The order of steps matters: the encoding is read before the writer settings use it, and
        /// the data provider is built first because that call fills _propertyMappings, which the
        /// InputCacheXmlWriter receives.
        /// </summary>
        protected override void SetupForExecute()
        {
            this._outputEncoding = (OutputEncoding)ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Output Encoding").Value;


            var dataProvider = this.CreateCacheDataProviderFromComponentMetadata();


            var xsdString = ((string)ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "XSD").Value).ToString();


            var fileName = this.ResolvedConnectionString;

            // Deleting an existing file first lets FileMode.CreateNew succeed, since that mode
            // throws when the file already exists.
            if (File.Exists(fileName)) File.Delete(fileName);

            this._stream = new FileStream(fileName, FileMode.CreateNew);




            // Create the XmlWriterSettings.
            var settings = new XmlWriterSettings
            {
                Encoding = this.ConvertOutputEncoding(),
                CheckCharacters = this.CheckCharacters,
                OmitXmlDeclaration = this.OmitXmlDeclaration,
                Indent = this.UsePrettyPrint,
                NewLineHandling = this.NewLineHandling,
                NewLineOnAttributes = this.NewLineOnAttributes,
                CloseOutput = true
            };


            // XmlWriter.Create is given the stream, so the settings' encoding decides the bytes
            // written.
            this._writer = XmlWriter.Create(this._stream, settings);
            if (this._writer == null)
            {
                throw new Exception("Could not create the XML Text Writer.");
            }


            // Writes the XML declaration unless OmitXmlDeclaration is set.
            this._writer.WriteStartDocument();

            // Variables named in the XSD are read once here, so the writer sees their values as
            // they are at setup.
            var variableAsString = ConvertVariablesToDictionary(xsdString);
            var outputCacheDevice = new InputCacheXmlWriter(this._writer, this._propertyMappings, xsdString, variableAsString);

            this._cache = outputCacheDevice;

            // The manager receives the cache writer, the DataSet-backed provider and the Guid sort
            // algorithm, and writing starts before any buffer arrives.
            this._executionHistory = new InputCacheManager(this._cache, dataProvider, GuidSortAlgorithm);
            this._executionHistory.StartWriting();
        }


        private Dictionary<string, object> ConvertVariablesToDictionary(string xsd)
        {
            var variables = new Dictionary<string, object>();

            // This matches tokens such as "@@User::Count,Int32". Group 1 captures "User::Count",
            // and the optional ",Type" suffix is not used here. A name that occurs more than once
            // is read only once.
            var regex = new Regex(@"@@([\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,([a-zA-Z]+))?");

            foreach (Match match in regex.Matches(xsd))
            {
                var variableName = match.Groups[1].Value;
                if (variables.ContainsKey(variableName)) continue;
                // GetVariable comes from the base class; its Value is stored as it is, with no
                // conversion to the optional type suffix.
                var variable = GetVariable(variableName);
                variables.Add(variableName, variable.Value);
            }

            return variables;
        }


        /// <summary>
        /// Turns input metadata into a DataSet schema: one table per input, typed columns, and
        /// relations from each column's ParentColumn property. It runs two passes so that every
        /// lineage ID from every input is in _propertyMappings before any "#lineage" parent
        /// reference is resolved, including references to inputs that are enumerated later.
        /// </summary>
        private IInputCacheDataProvider CreateCacheDataProviderFromComponentMetadata()
        {

            var parentChildMappings = new Dictionary<string, List<Tuple<string, string, int>>>();

            //we actually have to walk through each input and add all mappings together...
            foreach (var pInfo in this.InputInfos.Values)
            {
                foreach (ColumnInfo cInfo in pInfo.ColumnInfos.Values)
                {
                    // Example: input "Orders" with column "Id" of lineage 57 adds 57 ->
                    // "Orders.Id".
                    this._propertyMappings.Add(cInfo.LineageId, string.Format(CultureInfo.InvariantCulture, "{0}.{1}", pInfo.Name, cInfo.Name));
                }
            }


            foreach (var pInfo in this.InputInfos.Values)
            {
                // Each table is named after its input, and that name is also the key used by
                // ProcessBuffer, FinalizeInput and the parent-child lists.
                var newTable = new DataTable { TableName = pInfo.Name };
                parentChildMappings.Add(pInfo.Name, new List<Tuple<string, string, int>>());

                foreach (ColumnInfo cInfo in pInfo.ColumnInfos.Values)
                {
                    var isString = false;
                    // The buffer type is converted to a managed record type, and AllowDBNull lets
                    // the DBNull values produced by ConvertBufferDataToObject be stored.
                    newTable.Columns.Add(cInfo.Name, BufferTypeToDataRecordType(ConvertBufferDataTypeToFitManaged(cInfo.DataType, ref isString))).AllowDBNull = true;




                    object value;
                    // PostProcessInputColumn creates ParentColumn only for read-only columns, so
                    // other columns give no relation here.
                    if (cInfo.CustomProperties.TryGetValue("ParentColumn", out value))
                    {
                        if (!string.IsNullOrEmpty(value.ToString()))
                        {
                            var parentColumnFqColumnName = value.ToString();

                            // Quick naming form "Input.#lineage": for example, "Orders.#57" splits
                            // into "Orders" and "#57", and 57 is resolved through
                            // _propertyMappings to "Orders.Id".
                            if (value.ToString().Contains("#"))
                            {
                                var enumerableFqName = parentColumnFqColumnName.Split('.');
                                parentColumnFqColumnName = this._propertyMappings[Convert.ToInt32(enumerableFqName[1].Replace("#", string.Empty), CultureInfo.InvariantCulture)];
                            }

                            // Each tuple holds the parent column name, the child column name and
                            // the child column's sort key position, which orders the key parts
                            // below.
                            parentChildMappings[pInfo.Name].Add(new Tuple<string, string, int>(parentColumnFqColumnName, string.Format(CultureInfo.InvariantCulture, "{0}.{1}", pInfo.Name, cInfo.Name), cInfo.SortKeyPosition));
                        }
                    }
                }

                this._dataSet.Tables.Add(newTable);
            }

            // Disabling enforcement lets rows be added to the tables without the unique and
            // foreign-key constraints that DataRelation creates throwing when data is loaded.
            _dataSet.EnforceConstraints = false;
            foreach (var kvp in parentChildMappings)
            {
                if (kvp.Value.Count > 0)
                {
                    var parentColumns = new List<DataColumn>();
                    var childColumns = new List<DataColumn>();

                    // Sorting by sort key position pairs the parts of a composite key in the
                    // input's sort order; child columns at positions 2 and 1 are added as 1 then
                    // 2, each with its own parent column.
                    using (var tuple = kvp.Value.OrderBy(m => m.Item3).GetEnumerator()) {

                        while (tuple.MoveNext()) {

                            //this as being taken as a DataColumn not a property
                            parentColumns.Add(this.FindDataColumn(tuple.Current.Item1));
                            // FindDataColumn accepts both "Table.Column" and "Table.#lineage"
                            // forms.
                            childColumns.Add(this.FindDataColumn(tuple.Current.Item2));
                    
                        }
                    }

                    // DataRelation needs all parent columns in one table, so the table of the
                    // first parent column names the relation.
                    string parentTableName = parentColumns[0].Table.TableName;

                    // The relation name is "ParentTable_ChildInput", e.g. "Orders_Lines" when
                    // Lines refers to Orders.
                    var relationship = new DataRelation(string.Format(CultureInfo.InvariantCulture, "{0}_{1}", parentTableName, kvp.Key), parentColumns.ToArray(), childColumns.ToArray());

                    _dataSet.Relations.Add(relationship);
                }
            }

            // The provider wraps the shared _dataSet, so PostExecute's cleanup of that object
            // affects what the provider sees.
            return new DataSetInputCache(this._dataSet);
        }

        /// <summary>
        /// Resolves "Table.Column" to a DataColumn; after '#' is removed, a name that IsNumeric
        /// accepts is treated as a lineage ID. For example, "Orders.#57" becomes "57", the Orders
        /// column with lineage 57 is looked up, and its Name selects the DataColumn.
        /// </summary>
        private DataColumn FindDataColumn(string property)
        {
            string tableName;
            string columnName;

            DataSetInputCache.SplitSourceMapping(property, out tableName, out columnName);

            columnName = columnName.Replace("#", string.Empty);

            if (IsNumeric(columnName))
            {
                var inputInfo = this.InputInfos.Cast<KeyValuePair<int, RowsetDescriptor>>().Where(m => m.Value.Name == tableName).FirstOrDefault();
                var columnInfo = inputInfo.Value.ColumnInfos.Cast<KeyValuePair<int, ColumnInfo>>().Where(m => m.Value.LineageId == Convert.ToInt32(columnName, CultureInfo.InvariantCulture)).FirstOrDefault();
                return this._dataSet.Tables[tableName].Columns[columnInfo.Value.Name];
            }

            // Non-numeric names are used directly as the DataColumn name.
            return this._dataSet.Tables[tableName].Columns[columnName];

        }



        /// <summary>
        /// Gets the input buffer column indices.
        /// </summary>
        /// <value>The input buffer column indices.</value>
        private List<int> InputBufferColumnIndices
        {
            // Lazily lists the lineage IDs of every column on attached inputs; Validate sets the
            // field to null so each validation builds the list again from current metadata.
            get
            {
                return this._inputBufferColumnIndices ?? (this._inputBufferColumnIndices = (from IDTSInput100 input in this.ComponentMetaData.InputCollection
                    where input.IsAttached
                    from IDTSInputColumn100 col in input.InputColumnCollection
                    select col.LineageID).ToList());
            }
        }



        //validation methods
        public override DTSValidationStatus Validate()
        {
            // The license check runs before any metadata check.
            Licensing.CheckLicense("IsXmlOutputDestinationEnabled");

            if (this.ComponentMetaData.InputCollection.Count < 1)
            {
                FireError(7, ComponentMetaData.Name, "This component must have at least one input.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // VS_NEEDSNEWMETADATA tells the host to reinitialize metadata rather than report the
            // component as broken.
            if (!this.ComponentMetaData.AreInputColumnsValid) return DTSValidationStatus.VS_NEEDSNEWMETADATA;


            // Sort-key checks for parent-child columns run before the XSD is inspected.
            var mappingGroupValidate = this.ValidateMappingGroupParentColumns();
            if (mappingGroupValidate != DTSValidationStatus.VS_ISVALID) return mappingGroupValidate;


            //validate the XSD
            var xsdStr = ((string)ComponentBase.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "XSD").Value).ToString();



            if (string.IsNullOrEmpty(xsdStr))
            {
                FireError(7, ComponentMetaData.Name, "No XSD has been chosen.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // Clears the cached lineage list so VerifyXsdMapping compares against the inputs as
            // they are now.
            this._inputBufferColumnIndices = null;

            XDocument xsd;
            try
            {
                xsd = XDocument.Parse(xsdStr);
            }
            catch (Exception ex)
            {
                FireError(7, ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "Could not load the XSD to validate. Error was '{0}'.", ex.Message));
                return DTSValidationStatus.VS_ISBROKEN;
            }



            foreach (IDTSInput100 input in ComponentMetaData.InputCollection)
            {
                // An input that is detached but not dangling breaks validation if any
                // TFMappingGroup in the XSD still names it.
                if (!input.IsAttached && !input.Dangling)
                {
                    if (ValidateMappingsForInput(xsd.Root, input.Name))
                    {
                        FireError(7, ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "Input named '{0}' has been detached and has columns that were mapped.", input.Name));
                        return DTSValidationStatus.VS_ISBROKEN;
                    }
                }
            }


            // Every numeric mapping in the XSD must refer to a column on an attached input.
            if (!this.VerifyXsdMapping(xsd.Root))
            {
                FireError(7, ComponentMetaData.Name, "There are columns mapped that no longer exist in any input. Please open the the UI to refresh the metadata.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // The base validation runs only after all component-specific checks pass.
            return base.Validate();

        }


        /// <summary>
        /// Walks every descendant element recursively and returns false at the first element whose
        /// own text, with '#' removed, parses as an integer that is not in
        /// InputBufferColumnIndices. For example, text "#42" fails when no attached column has
        /// lineage 42, while non-numeric or empty texts are skipped.
        /// </summary>
        private bool VerifyXsdMapping(XElement rootNode)
        {
            using (var enumerator = rootNode.Elements().GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var element = enumerator.Current;

                    // Only direct text nodes are joined, unlike XElement.Value, so a parent
                    // element never takes in the mapping text of its children.
                    var mappingName = string.Concat(element.Nodes().OfType<XText>().Select(t => t.Value));

                    if (!string.IsNullOrEmpty(mappingName))
                    {
                        int lineageID;
                        if (int.TryParse(mappingName.Replace("#", ""), out lineageID))
                        {
                            if (!InputBufferColumnIndices.Contains(lineageID))
                            {
                                return false;
                            }
                        }
                    }

                    if (element.HasElements)
                    {
                        if (this.VerifyXsdMapping(element) == false) return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        ///     CheckSortedInput
        /// </summary>
        /// <returns></returns>
        private DTSValidationStatus ValidateMappingGroupParentColumns()
        {
            // For every input column with a ParentColumn setting, both the parent column and the
            // column itself must lie on a sorted input and be part of its sort key; the first
            // failure fires an error and returns VS_ISBROKEN.
            foreach (IDTSInput100 iDtsInput in this.ComponentMetaData.InputCollection.OfType<IDTSInput100>())
            {
                foreach (IDTSInputColumn100 iDtsInputColumn in iDtsInput.InputColumnCollection.OfType<IDTSInputColumn100>())
                {
                    //do we have a parent column reference?
                    var parentColumn = ComponentBase.GetCustomPropertyValueInCollection<string>(iDtsInputColumn.CustomPropertyCollection, "ParentColumn", string.Empty);

                    if (!string.IsNullOrEmpty(parentColumn))
                    {
                        var parentColumnQualifiedName = parentColumn;

                        // Quick naming "Input.#lineage" is turned into "Input.ColumnName" through
                        // the named input's virtual columns so that ValidateInput can look the
                        // column up by name.
                        if (parentColumn.Contains("#"))
                        {
                            //it is in quick naming mode then...
                            var referencedValues = parentColumnQualifiedName.Split('.');
                            //find present input and column
                            var inputColumn = this.ComponentMetaData.InputCollection[referencedValues[0]].GetVirtualInput().VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(Convert.ToInt32(referencedValues[1].Replace("#", string.Empty), CultureInfo.InvariantCulture));
                            parentColumnQualifiedName = string.Format(CultureInfo.InvariantCulture, "{0}.{1}", referencedValues[0], inputColumn.Name);
                        }

                        if (!this.ValidateInput(parentColumnQualifiedName)) return DTSValidationStatus.VS_ISBROKEN;

                        if (!this.ValidateInput(string.Format(CultureInfo.InvariantCulture, "{0}.{1}", iDtsInput.Name, iDtsInputColumn.Name))) return DTSValidationStatus.VS_ISBROKEN;


                    }




                }
            }


            return DTSValidationStatus.VS_ISVALID;
        }


        /// <summary>
        /// Splits "Input.Column" on '.', looks up the input and its virtual column, and fails with
        /// error 7 when the input is not sorted or the column has sort key position 0. For example,
        /// "Orders.Id" passes when Orders is sorted with Id at position 1.
        /// </summary>
        private bool ValidateInput(string fullyQualifiedName)
        {
            string[] values = fullyQualifiedName.Split('.');

            var input = this.ComponentMetaData.InputCollection[values[0]];

            var virtualInput = input.GetVirtualInput();

            var virtualColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByName(string.Empty, values[1]);


            if (!virtualInput.IsSorted)
            {
                FireError(7, ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "Input '{0}' must have sorted input.", input.Name));
                return false;
            }

            if (virtualColumn.SortKeyPosition == 0)
            {
                FireError(7, ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "Input '{0}' needs to be sorted on column '{1}'.", input.Name, virtualColumn.Name));
                return false;
            }

            return true;
        }


        /// <summary>
        /// Sets up the default input, the file connection and every custom property with its
        /// default; the property names must match the strings read by the getters above and added
        /// in UpgradeComponent.
        /// </summary>
        protected override void SetupComponent()
        {
            base.SetupComponent();

            MainInput.Name = "Input0";
            MainInput.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;

            //output
            var connectionMgr = ComponentMetaData.RuntimeConnectionCollection.New();
            // ResolvedConnectionString looks this connection up by this exact name.
            connectionMgr.Name = "XMLFILECONNECTION";
            connectionMgr.Description = "Connection to the outputted xml file";

            // ContainsID marks the XSD value as holding lineage IDs in "#id" form, the form
            // VerifyXsdMapping and FindDataColumn parse.
            this.CreateCustomProperty("XSD", "The XSD to use as a template for the XML document.", string.Empty, string.Empty, true).ContainsID = true;
            this.CreateCustomProperty("Output Encoding", "Output encoding format", OutputEncoding.UTF8, typeof(OutputEncoding).AssemblyQualifiedName, true);
            this.CreateCustomProperty("Use Pretty Formatting", "Use this option to output the xml with linebreaks and indentation", true, string.Empty, true);
            this.CreateCustomProperty("Guid Sort Algorithm", "The sort algorithm used to sort guid keys", GarbeNix.TaskFactory.Components.ColumnComparers.GuidColumnComparer.GuidSortAlgorithm.SqlGuid, typeof(GarbeNix.TaskFactory.Components.ColumnComparers.GuidColumnComparer.GuidSortAlgorithm).AssemblyQualifiedName, true);
            this.CreateCustomProperty("Check Characters", "Gets or sets a value that indicates whether the XML writer should check to ensure that all characters in the document conform to the \"2.2 Characters\" section of the W3C XML 1.0 Recommendation.", true, string.Empty, true);
            this.CreateCustomProperty("Omit Xml Declaration", "Indicates whether to omit an XML declaration.", false, string.Empty, true);
            this.CreateCustomProperty("New Line Handling", "Set the New Line Handling for the xml writer: https://msdn.microsoft.com/en-us/library/system.xml.xmlwritersettings.newlinehandling(v=vs.110).aspx", XmlNewLineHandling.Replace, string.Empty, true).TypeConverter = typeof(XmlNewLineHandling).AssemblyQualifiedName;
            this.CreateCustomProperty("New Line On Attributes", "Indicates whether to add newline to each attribute.", false, string.Empty, true);
        }


        /// <summary>
        /// Validates the mappings for input.
        /// </summary>
        /// <param name="rootNode">The root node.</param>
        /// <param name="inputName">Name of the input.</param>
        /// <returns></returns>
        private bool ValidateMappingsForInput(XElement rootNode, string inputName)
        {
            //are we the mapping group parent of any detached input?
            //this can only be done if we do have mapping groups...
            if (rootNode.Elements().FirstOrDefault(m => m.Name.LocalName == "TFMappingGroup" && m.Value == inputName) != null)
            {
                return true;
            }

            //check the children if necessary
            using (var nodesEnumerator = rootNode.Elements().GetEnumerator())
            {
                while (nodesEnumerator.MoveNext())
                {
                    var xElement = nodesEnumerator.Current;

                    if (xElement.HasElements)
                    {
                        if (this.ValidateMappingsForInput(xElement, inputName)) return true;
                    }
                }
            }




            return false;
        }

        /// <summary>
        /// Only read-only columns receive the ParentColumn property, with an empty default that
        /// means the column has no parent.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
            switch (usageType)
            {
                case DTSUsageType.UT_READONLY:
                    CreateCustomPropertyInCollection(currentInputColumn.CustomPropertyCollection, "ParentColumn", "The related parent column for this column.", string.Empty, string.Empty, false);
                    break;

            }
        }



        /// <summary>
        /// Read-write columns fire error 51 and throw an HRESULT exception, read-only and ignored
        /// columns are accepted, and any other usage value throws ArgumentOutOfRangeException.
        /// </summary>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
            switch (usageType)
            {
                case DTSUsageType.UT_READWRITE:
                    FireError(51, ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "The usage type of column {0} is read-write. Xml Output Destination only supports read-only usage type columns", virtualInputColumn.Name));
                    throw new PipelineComponentHResultException(-1071628253);
                case DTSUsageType.UT_READONLY:
                    break;
                case DTSUsageType.UT_IGNORED:
                    break;
                default:
                    throw new ArgumentOutOfRangeException("usageType");
            }
        }

        /// <summary>
        /// Copies every row of the buffer into object arrays and then passes the whole batch to the
        /// shared manager under its lock, so the rows are added and written in one step. Values
        /// keep the order of ColumnInfos.Values, the same order the DataTable columns were created
        /// in.
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            var propertyName = this.InputInfos[inputId].Name;
            var dataRows = new List<object[]>();


            var numberOfColumns = this.InputInfos[inputId].ColumnInfos.Count;

            var dataInfo = false;
            while (buffer.NextRow())
            {
                // The information message is fired for the first row of each buffer only.
                if (dataInfo == false)
                {
                    this.FireInformationAgain = true;
                    this.FireInformation(0, this.ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "buffer {0}, row {1}", buffer.ColumnCount, buffer[0]));
                    dataInfo = true;

                }


                var rowData = new object[numberOfColumns];

                for (var index = 0; index < numberOfColumns; index++)
                {
                    // Position index in ColumnInfos.Values maps each table column to its
                    // BufferIndex in the pipeline buffer.
                    var columnInfo = this.InputInfos[inputId].ColumnInfos.Values.ElementAt(index);
                    rowData[index] = ConvertBufferDataToObject(buffer, columnInfo.BufferIndex);
                }

                dataRows.Add(rowData);
            }

            // Locking the manager serializes AddInputRows and WriteData across calls.
            lock (this._executionHistory)
            {
                this._executionHistory.AddInputRows(propertyName, dataRows);
                this._executionHistory.WriteData();
            }
        }



        /// <summary>
        /// Removes relations, their constraints and the tables, then clears the mappings and drops
        /// the writer, stream, cache and manager references so SetupForExecute can rebuild
        /// everything on the next run. Any exception here, including one from base.PostExecute, is
        /// caught and dropped.
        /// </summary>
        public override void PostExecute()
        {
            try
            {
                _propertyMappings.Clear();
                _dataSet.Relations.Clear();


                foreach (DataTable table in _dataSet.Tables)
                {
                    while (table.ChildRelations.Count > 0)
                    {
                        DataRelation relation = table.ChildRelations[0];
                        // The constraint in the child table that carries the relation's name is
                        // removed before the relation itself.
                        _dataSet.Tables[relation.ChildTable.TableName].Constraints.Remove(relation.RelationName);
                        _dataSet.Relations.Remove(relation);
                    }

                    while (table.ParentRelations.Count > 0)
                    {
                        _dataSet.Relations.Remove(table.ParentRelations[0]);
                    }

                    // Clears any constraints still left, such as unique keys on parent tables.
                    table.Constraints.Clear();

                }

                this._dataSet.Tables.Clear();
                this._dataSet.Clear();



                this._stream = null;
                this._writer = null;
                this._cache = null;
                this._executionHistory = null;

                base.PostExecute();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Returns DBNull for null cells and non-blob values as they are. For blob columns,
        /// DT_IMAGE becomes a Base64 string of all its bytes, DT_TEXT and DT_NTEXT become strings,
        /// and any other blob type throws.
        /// </summary>
        private static object ConvertBufferDataToObject(PipelineBuffer buffer, int bufferIndex)
        {
            object value = null;
            if (buffer.IsNull(bufferIndex) || buffer[bufferIndex].Equals(DBNull.Value) || buffer[bufferIndex] == null)
            {
                return DBNull.Value;
            }

            value = buffer[bufferIndex];

            var columnAsBlobColumn = value as BlobColumn;

            if (columnAsBlobColumn == null) return value;


            switch (columnAsBlobColumn.ColumnInfo.DataType)
            {

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE:
                    // Length is cast to int, and the read starts at offset 0 so the whole blob is
                    // encoded.
                    return Convert.ToBase64String(columnAsBlobColumn.GetBlobData(0, (int)columnAsBlobColumn.Length));

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT:
                    return buffer.GetString(bufferIndex);

                default:
                    throw new Exception("Unhandled long data found in buffer.");
            }

        }



        /// <summary>
        /// Runs once per input at end of rows; it marks that input's table complete and returns
        /// until every queue reports IsEof. The last input to finish writes the remaining data,
        /// finishes writing, ends the document and closes the writer and its stream. With two
        /// inputs, the first call only marks its table and the second does the rest.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
            var propertyName = InputInfos[inputId].Name;

            this._executionHistory.CompleteTable(propertyName);

            //only finish if all inputs are finished..

            if (this._executionHistory.TableQueues.Any(m => m.Value.IsEof == false)) return;


            this._executionHistory.WriteData();
            this._executionHistory.FinishWriting();


            // WriteEndDocument closes any elements still open before the writer is closed.
            this._writer.WriteEndDocument();
            this._writer.Close();
        }

        /// <summary>
        /// Adds the custom properties that older metadata lacks and then stamps the current
        /// version. Metadata at version 1 or lower gets both groups below, version 2 gets only the
        /// four writer options, and version 3 gets nothing.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {

            var currentVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(this.GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;

            var actualVersion = this.ComponentMetaData.Version;


            if (currentVersion > actualVersion)
            {
                if (actualVersion <= 1)
                {
                    this.CreateCustomProperty("Guid Sort Algorithm", "The sort algorithm used to sort guid keys", GarbeNix.TaskFactory.Components.ColumnComparers.GuidColumnComparer.GuidSortAlgorithm.SqlGuid, typeof(GarbeNix.TaskFactory.Components.ColumnComparers.GuidColumnComparer.GuidSortAlgorithm).AssemblyQualifiedName, true);
                }
                if (actualVersion <= 2)
                {
                    this.CreateCustomProperty("Check Characters", "Gets or sets a value that indicates whether the XML writer should check to ensure that all characters in the document conform to the \"2.2 Characters\" section of the W3C XML 1.0 Recommendation.", true, string.Empty, true);
                    this.CreateCustomProperty("Omit Xml Declaration", "Indicates whether to omit an XML declaration.", false, string.Empty, true);
                    this.CreateCustomProperty("New Line Handling", "Set the New Line Handling for the xml writer: https://msdn.microsoft.com/en-us/library/system.xml.xmlwritersettings.newlinehandling(v=vs.110).aspx", XmlNewLineHandling.Replace, string.Empty, true).TypeConverter = typeof(XmlNewLineHandling).AssemblyQualifiedName;
                    this.CreateCustomProperty("New Line On Attributes", "Indicates whether to add newline to each attribute.", false, string.Empty, true);

                }


            }


            this.ComponentMetaData.Version = currentVersion;
        }


        public void Dispose()
        {
            Dispose(true);
        }

        /// <summary>
        /// Only _dataSet is disposed; the stream and writer are closed in FinalizeInput.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this._dataSet != null) _dataSet.Dispose();
            }
        }

    }
}
