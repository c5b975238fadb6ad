/*
 * Writes rows from one or more sorted pipeline inputs into a single XML file shaped by an XSD
 * template stored in a custom property. At design time, Validate checks that the inputs are sorted
 * on every related column and that the XSD still maps only to live lineage IDs. At execution,
 * SetupForExecute builds an in-memory DataSet with one table per input and DataRelations drawn
 * from each column's ParentColumn property, opens the file and starts the cache writer.
 * ProcessBuffer then feeds rows to the cache writer under a lock, and FinalizeInput closes the
 * document once every input has reached end of file. PostExecute tears the DataSet down so the
 * next run can rebuild it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Linq;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.CacheWriters;
using GarbeNix.TaskFactory.Components.ColumnComparers;
using GarbeNix.TaskFactory.Components.QueueWrappers;

namespace GarbeNix.TaskFactory.Components.Destinations.Xml
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    [ComVisible(false)]
    [DtsPipelineComponent(ComponentType = ComponentType.DestinationAdapter, CurrentVersion = 3,
        DisplayName = "TF XML Output Destination", IconResource = "GarbeNix.TaskFactory.Components.Resources.XmlDestination2.ico",
        LocalizationType = typeof(XmlDestination2),
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Xml.XmlDestination2UI, GarbeNix.TaskFactory.Components120.UI, " +
                        "Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")]
    public class XmlDestination2 : MultipleInputDestinationBase, IDisposable
    {
        /// <summary>
        /// Name of the runtime connection slot whose connection manager must resolve to a file path
        /// string.
        /// </summary>
        private const string _fileConnectionName = "XMLFILECONNECTION";
        private const string _xsdPropertyName = "XSD";
        private const string _outputEncodingPropertyName = "Output Encoding";
        private const string _usePrettyPrintPropertyName = "Use Pretty Formatting";
        private const string _guidSortAlgorithmPropertyName = "Guid Sort Algorithm";
        private const string _checkCharactersPropertyName = "Check Characters";
        private const string _omitXmlDeclarationPropertyName = "Omit Xml Declaration";
        private const string _newLineHandlingPropertyName = "New Line Handling";
        private const string _newLineOnAttributesPropertyName = "New Line On Attributes";

        /// <summary>
        /// Holds one DataTable per input plus the parent/child relations between them; the cache
        /// writer reads input structure through a provider built over it.
        /// </summary>
        private readonly DataSet _bufferCache = new DataSet();
        /// <summary>
        /// Maps each input column's lineage ID to "InputName.ColumnName". It is filled by
        /// BuildBufferCache and used to resolve "#id" references. Any lineage ID already present
        /// throws on Add, which is why PostExecute clears it.
        /// </summary>
        private readonly Dictionary<int, string> _columnLineageIds = new Dictionary<int, string>();
        private OutputEncoding _outputEncoding = OutputEncoding.UTF8;

        /// <summary>
        /// Maps the stored enum to a writer encoding. UTF8 gives Encoding.UTF8, which emits a byte
        /// order mark, and Utf8WithoutBom suppresses it. Unicode and any value not listed fall
        /// through to UTF-16.
        /// </summary>
        private Encoding GetOutputEncoding()
        {
            switch (_outputEncoding)
            {
                case OutputEncoding.UTF8:
                    return Encoding.UTF8;
                case OutputEncoding.Utf8WithoutBom:
                    return new UTF8Encoding(encoderShouldEmitUTF8Identifier: false);
            }
            return Encoding.Unicode;
        }

        /// <summary>
        /// The stored enum value is handed to InputCacheWriter when SetupForExecute creates it.
        /// </summary>
        protected GuidColumnComparer.GuidSortAlgorithm GuidSortAlgorithm
        {
            get { return (GuidColumnComparer.GuidSortAlgorithm)ComponentMetaData.CustomPropertyCollection[_guidSortAlgorithmPropertyName].Value; }
        }

        protected override string InitialName
        {
            get { return "TF XML Output Destination"; }
        }

        protected override string InitialDescription
        {
            get { return "The XML Output Destination maps tabular input data into an XML document based on an XML Schema."; }
        }

        protected bool UsePrettyPrint
        {
            get { return Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection[_usePrettyPrintPropertyName].Value, CultureInfo.InvariantCulture); }
        }

        protected bool CheckCharacters
        {
            get { return Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection[_checkCharactersPropertyName].Value, CultureInfo.InvariantCulture); }
        }

        protected bool OmitXmlDeclaration
        {
            get { return Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection[_omitXmlDeclarationPropertyName].Value, CultureInfo.InvariantCulture); }
        }

        protected bool NewLineOnAttributes
        {
            get { return Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection[_newLineOnAttributesPropertyName].Value, CultureInfo.InvariantCulture); }
        }

        protected NewLineHandling NewLineHandling
        {
            get { return (NewLineHandling)ComponentMetaData.CustomPropertyCollection[_newLineHandlingPropertyName].Value; }
        }

        /// <summary>
        /// Resolves the output path from the file connection manager. It throws if no manager is
        /// assigned, or if AcquireConnection returns something other than a string.
        /// </summary>
        private string Filename
        {
            get
            {
                var connection = ComponentMetaData.RuntimeConnectionCollection[_fileConnectionName];
                if (connection == null || connection.ConnectionManager == null)
                {
                    throw new Exception("No connection manager has been selected.");
                }
                var filename = connection.ConnectionManager.AcquireConnection(null) as string;
                if (filename == null)
                {
                    throw new Exception("Xml Output Destination requires a file based connection manager.");
                }

                return filename;
            }
        }

        /// <summary>
        /// Stream and writer are opened in SetupForExecute and closed in FinalizeInput; PostExecute
        /// only drops the references.
        /// </summary>
        private FileStream _stream;
        private XmlWriter _writer;

        /// <summary>
        /// The order of steps matters. The encoding must be read before the writer settings are
        /// built. BuildBufferCache must fill _columnLineageIds before InputCacheXmlWriter receives
        /// that dictionary. WriteStartDocument must run before the cache writer starts emitting
        /// elements.
        /// </summary>
        protected override void SetupForExecute()
        {
            _outputEncoding = (OutputEncoding)GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, _outputEncodingPropertyName).Value;

            IInputCacheDataProvider dataProvider = BuildBufferCache();

            string xsd = GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, _xsdPropertyName).Value.ToString();

            string filename = Filename;
            // The stream below uses FileMode.CreateNew, which fails if the file exists, so any
            // previous output is deleted first.
            if (File.Exists(filename))
            {
                File.Delete(filename);
            }

            _stream = new FileStream(filename, FileMode.CreateNew);
            var settings = new XmlWriterSettings
            {
                Encoding = GetOutputEncoding(),
                CheckCharacters = CheckCharacters,
                OmitXmlDeclaration = OmitXmlDeclaration,
                Indent = UsePrettyPrint,
                NewLineHandling = NewLineHandling,
                NewLineOnAttributes = NewLineOnAttributes
            };
            _writer = XmlWriter.Create(_stream, settings);
            if (_writer == null)
            {
                throw new Exception("Could not create the XML Text Writer.");
            }
            _writer.WriteStartDocument();
            // Package variables referenced in the XSD are read once here, so their values stay
            // fixed for the whole run.
            _cacheXmlWriter = new InputCacheXmlWriter(_writer, _columnLineageIds, xsd, ConvertVariablesToDictionary(xsd));
            _cacheWriter = new InputCacheWriter(_cacheXmlWriter, dataProvider, GuidSortAlgorithm);
            _cacheWriter.StartWriter();
        }

        [Obfuscation(Exclude = true)]
        private Dictionary<string, object> ConvertVariablesToDictionary(string xsd)
        {
            var lookup = new Dictionary<string, object>();
            // Matches tokens such as "@@User::Name" or "@@$Package::Name,format"; group 1 holds
            // the "namespace::name" part. The same variable used twice in the XSD keeps a single
            // entry.
            var regex = new Regex("@@([\\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,([a-zA-Z]+))?");
            // Only the "namespace::name" part becomes the key. For "@@User::Name,yyyy", the key is
            // "User::Name" and the ",yyyy" suffix is not stored.
            foreach (var match in regex.Matches(xsd))
            {
                var variable = ((Match)match).Groups[1].Value;
                var variableInfo = GetVariable(variable);
                lookup[variable] = variableInfo.Value;
            }
            return lookup;
        }

        /// <summary>
        /// Builds the DataSet in three passes. The first registers every column's lineage ID across
        /// all inputs. The second creates a table per input and collects parent links. The third
        /// turns those links into DataRelations. The first pass must finish before the second,
        /// because a ParentColumn may point at a column of any input by lineage ID.
        /// </summary>
        private IInputCacheDataProvider BuildBufferCache()
        {
            var relationships = new Dictionary<string, List<Tuple<string, string, int>>>();
            foreach (InputInfo input in InputInfos.Values)
            {
                foreach (ColumnInfo column in input.ColumnInfos.Values)
                {
                    _columnLineageIds.Add(column.LineageId, String.Format(CultureInfo.InvariantCulture, "{0}.{1}", input.Name, column.Name));
                }
            }

            // relationships is keyed by the child input name. Each tuple holds the parent column
            // reference, the child "Input.Column" and the child's sort key position.
            foreach (InputInfo input in InputInfos.Values)
            {
                // Columns are added in ColumnInfos order, the same order ProcessBuffer uses to
                // build row arrays, so values line up with columns by position.
                var inputTable = new DataTable(input.Name);
                relationships.Add(input.Name, new List<Tuple<string, string, int>>());

                foreach (ColumnInfo inputCol in input.ColumnInfos.Values)
                {
                    bool hasEscapingHappen = false;
                    inputTable.Columns.Add(
                        inputCol.Name,
                        BufferTypeToDataRecordType(
                            ConvertBufferDataTypeToFitManaged(
                                inputCol.DataType,
                                ref hasEscapingHappen)))
                        .AllowDBNull = true;

                    object parentColumn;
                    // An empty ParentColumn means the column takes no part in a relation.
                    if (inputCol.CustomProperties.TryGetValue("ParentColumn", out parentColumn) &&
                        !String.IsNullOrEmpty(parentColumn.ToString()))
                    {
                        string parentCol = parentColumn.ToString();
                        // A value containing '#' refers to the parent by lineage ID. For example,
                        // "Orders.#57" splits into "Orders" and "#57", 57 is looked up in
                        // _columnLineageIds, and the result is "Orders.OrderId". A value without
                        // '#' is already in "Input.Column" form.
                        if (parentColumn.ToString().Contains("#"))
                        {
                            var tempParentColumn = ((string) parentColumn).Split('.');
                            parentCol = _columnLineageIds[
                                Convert.ToInt32(tempParentColumn[1].Replace("#", string.Empty), CultureInfo.InvariantCulture)
                                ];
                        }

                        relationships[input.Name].Add(new Tuple<string, string, int>(
                            parentCol,
                            String.Format(
                                CultureInfo.InvariantCulture,
                                "{0}.{1}",
                                input.Name, inputCol.Name),
                                inputCol.SortKeyPosition));
                    }
                }
                _bufferCache.Tables.Add(inputTable);
            }

            // Constraints are switched off before relations are added, so the unique and foreign
            // key constraints that the relations create do not reject rows while the cache is
            // filled.
            _bufferCache.EnforceConstraints = false;

            foreach (KeyValuePair<string, List<Tuple<string, string, int>>> relation in relationships)
            {
                if (relation.Value.Count > 0)
                {
                    var parentColumns = new List<DataColumn>();
                    var childColumns = new List<DataColumn>();
                    // Ordering by the child's sort key position pairs parent and child columns in
                    // sort key order. A two-column key with positions 1 and 2 becomes a composite
                    // relation in that order.
                    foreach (Tuple<string, string, int> relationship in relation.Value.OrderBy(x => x.Item3))
                    {
                        parentColumns.Add(GetDataColumn(relationship.Item1));
                        childColumns.Add(GetDataColumn(relationship.Item2));
                    }

                    // The parent table is taken from the first ordered parent column, and the
                    // relation is named "Parent_Child" from the table names, for example
                    // "Orders_OrderLines".
                    string parentTableName = parentColumns[0].Table.TableName;
                    var relationship2 = new DataRelation(
                        String.Format(CultureInfo.InvariantCulture, "{0}_{1}", parentTableName, relation.Key),
                        parentColumns.ToArray(),
                        childColumns.ToArray());

                    _bufferCache.Relations.Add(relationship2);
                }
            }

            return new InputCacheDataProvider(_bufferCache);
        }

        /// <summary>
        /// Turns an "Input.Column" or "Input.#lineage" reference into the matching DataColumn in
        /// _bufferCache. A numeric column part is treated as a lineage ID and translated to the
        /// column name within the named input.
        /// </summary>
        private DataColumn GetDataColumn(string columnName)
        {
            //We need to go backwards.  Get the column Name using all the String parsing from there.
            string inputName;
            string columnNameOrLineageId;
            InputCacheDataProvider.ParseSourceMapping(columnName, out inputName, out columnNameOrLineageId);
            columnNameOrLineageId = columnNameOrLineageId.Replace("#", string.Empty);
            if (IsNumeric(columnNameOrLineageId))
            {
                //this is a lineageId
                var input = InputInfos.Cast<KeyValuePair<int, InputInfo>>().Where(pair => pair.Value.Name == inputName).FirstOrDefault();
                var column = input.Value.ColumnInfos.Cast<KeyValuePair<int, ColumnInfo>>().Where(pair => pair.Value.LineageId == Convert.ToInt32(columnNameOrLineageId, CultureInfo.InvariantCulture)).FirstOrDefault();

                var columnInfo = column.Value;
                return _bufferCache.Tables[inputName].Columns[columnInfo.Name];
            }
            else
            {
                //this is a columnName
                return _bufferCache.Tables[inputName].Columns[columnNameOrLineageId];
            }
        }

        /// <summary>
        /// Lazy cache for AllInputColumnLineages; Validate resets it to null so each validation
        /// sees current metadata.
        /// </summary>
        private List<int> _allLineages;

        /// <summary>
        /// Collects the lineage IDs of the columns of attached inputs only; columns of detached
        /// inputs count as missing when mappings are checked.
        /// </summary>
        private List<int> AllInputColumnLineages
        {
            get
            {
                return _allLineages ?? (_allLineages = (from input in ComponentMetaData.InputCollection.Cast<IDTSInput100>()
                                                        where input.IsAttached
                                                        from column in input.InputColumnCollection.Cast<IDTSInputColumn100>()
                                                        select column.LineageID).ToList());
            }
        }

        /// <summary>
        /// The checks run from cheapest to most detailed, and the first failure decides the status.
        /// Missing columns return VS_NEEDSNEWMETADATA so the designer can refresh. Every other
        /// failure fires an error and returns VS_ISBROKEN. The base validation runs only when
        /// everything here passes.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsXmlOutputDestinationEnabled");

            if (ComponentMetaData.InputCollection.Count < 1)
            {
                FireError(7, ComponentMetaData.Name, "This component must have at least one input.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!ComponentMetaData.AreInputColumnsValid)
            {
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            DTSValidationStatus validationStatus = ValidateInputsAreSorted();
            if (validationStatus != DTSValidationStatus.VS_ISVALID)
            {
                return validationStatus;
            }

            var xsd = GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, _xsdPropertyName).Value.ToString();
            if (String.IsNullOrEmpty(xsd))
            {
                FireError(7, ComponentMetaData.Name, "No XSD has been chosen.");
                return DTSValidationStatus.VS_ISBROKEN;
            }
            // The lineage cache is cleared here so ValidateInputColumnMappings below reads fresh
            // input columns.
            _allLineages = null;
            XDocument doc;
            try
            {
                doc = XDocument.Parse(xsd);
            }
            catch (Exception e)
            {
                FireError(7, ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "Could not load the XSD to validate. Error was '{0}'.", e.Message));
                return DTSValidationStatus.VS_ISBROKEN;
            }

            //See if any of our inputs have been detached.
            foreach (IDTSInput100 input in ComponentMetaData.InputCollection)
            {
                // A dangling or attached input is acceptable. Any other input counts as detached
                // and is an error only if the XSD still names it in a mapping group.
                if (input.Dangling || input.IsAttached)
                {
                    //good.  This input is set up properly.
                    continue;
                }
                //We need to check to see if any XsdElements are mapped to this input.
                //If they are we need to fail validation.  This component has been updated and
                //now it needs a little touching up.
                if (CheckElementsForInputMapping(doc.Root, input.Name))
                {
                    FireError(7, ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "Input named '{0}' has been detached and has columns that were mapped.", input.Name));
                    return DTSValidationStatus.VS_ISBROKEN;
                }
            }

            if (ValidateInputColumnMappings(doc.Root) == false)
            {
                FireError(7, ComponentMetaData.Name, "There are columns mapped that no longer exist in any input. Please open the the UI to refresh the metadata.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            return base.Validate();
        }

        /// <summary>
        /// Walks the XSD depth first and returns false at the first element whose own text is a
        /// lineage reference that no attached input column has. Only direct text nodes are read,
        /// not descendant text, so each element is judged on its own mapping. "#42" is checked as
        /// 42; non-numeric or empty text is skipped.
        /// </summary>
        private bool ValidateInputColumnMappings(XElement element)
        {
            foreach (XElement xElement in element.Elements())
            {
                string mappedColumn = string.Concat(xElement.Nodes().OfType<XText>().Select(t => t.Value));

                int lineage;
                if (!string.IsNullOrEmpty(mappedColumn) && int.TryParse(mappedColumn.Replace("#", ""), out lineage) && !AllInputColumnLineages.Contains(lineage))
                {
                    return false;
                }

                if (xElement.HasElements)
                {
                    if (ValidateInputColumnMappings(xElement) == false)
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// For every column with a ParentColumn, both the parent column and the column itself must
        /// be sort keys of a sorted input, because the relation is joined on them. A "#lineage"
        /// parent is first turned into "Input.Name" through the parent input's virtual columns. The
        /// first failing column returns VS_ISBROKEN; IsColumnSorted has already fired the error.
        /// </summary>
        private DTSValidationStatus ValidateInputsAreSorted()
        {
            foreach (IDTSInput100 input in ComponentMetaData.InputCollection.OfType<IDTSInput100>())
            {
                foreach (IDTSInputColumn100 column in input.InputColumnCollection.OfType<IDTSInputColumn100>())
                {
                    string parentColumn = GetCustomPropertyValueInCollection(column.CustomPropertyCollection, "ParentColumn", String.Empty);
                    if (!String.IsNullOrEmpty(parentColumn))
                    {
                        string tempParentColumn = parentColumn;
                        if (parentColumn.Contains("#"))
                        {
                            var parentColumnInfo = tempParentColumn.Split('.');
                            IDTSVirtualInputColumn100 virtualColumn = ComponentMetaData.InputCollection[parentColumnInfo[0]].GetVirtualInput().VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(Convert.ToInt32(parentColumnInfo[1].Replace("#", string.Empty), CultureInfo.InvariantCulture));
                            tempParentColumn = string.Format(CultureInfo.InvariantCulture, "{0}.{1}", parentColumnInfo[0], virtualColumn.Name);
                        }

                        if (!IsColumnSorted(tempParentColumn))
                        {
                            return DTSValidationStatus.VS_ISBROKEN;
                        }

                        if (
                            !IsColumnSorted(String.Format(CultureInfo.InvariantCulture, "{0}.{1}",
                                                          input.Name,
                                                          column.Name)))
                        {
                            return DTSValidationStatus.VS_ISBROKEN;
                        }
                    }
                }
            }

            return DTSValidationStatus.VS_ISVALID;
        }

        /// <summary>
        /// Expects "Input.Column". It fails if the input is not sorted at all, or if the column has
        /// sort key position 0, meaning it is not a sort key. Any non-zero position passes.
        /// </summary>
        private bool IsColumnSorted(string columnWithInput)
        {
            string[] columnName = columnWithInput.Split('.');
            IDTSInput100 input = ComponentMetaData.InputCollection[columnName[0]];
            IDTSVirtualInput100 vinput = input.GetVirtualInput();
            IDTSVirtualInputColumn100 virtualColumn = vinput.VirtualInputColumnCollection.GetVirtualInputColumnByName(
                string.Empty,
                columnName[1]);

            if (!vinput.IsSorted)
            {
                FireError(7, ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "Input '{0}' must have sorted input.", input.Name));
                return false;
            }

            if (virtualColumn.SortKeyPosition == 0)
            {
                FireError(7, ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "Input '{0}' needs to be sorted on column '{1}'.", input.Name, virtualColumn.Name));
                return false;
            }
            return true;
        }

        /// <summary>
        /// Runs when the component is first created. It names the main input, adds the file
        /// connection slot and creates every custom property with its default value.
        /// </summary>
        protected override void SetupComponent()
        {
            base.SetupComponent();

            MainInput.Name = "Input0";

            //Configure the error row disposition on the input.  This is configured when the component is created so that
            //we do not get the message "Validation Status Has Changed..."
            MainInput.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;

            IDTSRuntimeConnection100 con = ComponentMetaData.RuntimeConnectionCollection.New();
            con.Name = _fileConnectionName;
            con.Description = "Connection to the outputted xml file";

            // The XSD property is flagged as holding lineage ID references, because its mappings
            // store column lineage IDs as "#id" text.
            this.CreateCustomProperty<string>(_xsdPropertyName, "The XSD to use as a template for the XML document.", String.Empty).ContainsID = true;
            this.CreateCustomProperty<OutputEncoding>(_outputEncodingPropertyName, "Output encoding format", OutputEncoding.UTF8, typeof(OutputEncoding).AssemblyQualifiedName);
            this.CreateCustomProperty<bool>(_usePrettyPrintPropertyName, "Use this option to output the xml with linebreaks and indentation", true);

            this.CreateCustomProperty<GuidColumnComparer.GuidSortAlgorithm>(_guidSortAlgorithmPropertyName, "The sort algorithm used to sort guid keys", GuidColumnComparer.GuidSortAlgorithm.SqlGuid, typeof(GuidColumnComparer.GuidSortAlgorithm).AssemblyQualifiedName);

            this.CreateCustomProperty<bool>(_checkCharactersPropertyName, "Gets or sets a value that indicates whether the XML writer should check to ensure that all characters in the document conform to the \"2.2 Characters\" section of the W3C XML 1.0 Recommendation.", true);
            this.CreateCustomProperty<bool>(_omitXmlDeclarationPropertyName, "Indicates whether to omit an XML declaration.", false);
            this.CreateCustomProperty<XmlNewLineHandling>(_newLineHandlingPropertyName, "Set the New Line Handling for the xml writer: https://msdn.microsoft.com/en-us/library/system.xml.xmlwritersettings.newlinehandling(v=vs.110).aspx", XmlNewLineHandling.Replace).TypeConverter = typeof(XmlNewLineHandling).AssemblyQualifiedName;
            this.CreateCustomProperty<bool>(_newLineOnAttributesPropertyName, "Indicates whether to add newline to each attribute.", false);
        }

        /// <summary>
        /// Returns true if any element at any depth has a child whose local name is TFMappingGroup
        /// and whose full text equals inputName. The namespace prefix is ignored because only the
        /// local name is compared.
        /// </summary>
        private bool CheckElementsForInputMapping(XElement element, string inputName)
        {
            if (element.Elements().FirstOrDefault(x => x.Name.LocalName == "TFMappingGroup" && x.Value == inputName) != null)
            {
                return true;
            }

            foreach (XElement xElement in element.Elements())
            {
                if (xElement.HasElements)
                {
                    if (CheckElementsForInputMapping(xElement, inputName))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Every column selected as read-only gets an empty ParentColumn property, which is later
        /// set to the parent column reference to define a relation.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
            if (usageType == DTSUsageType.UT_READONLY)
            {
                CreateCustomPropertyInCollection<string>(
                    currentInputColumn.CustomPropertyCollection,
                    "ParentColumn",
                    "The related parent column for this column.",
                    String.Empty,
                    String.Empty,
                    false);
            }
        }

        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "GarbeNix.TaskFactory.Components.ComponentBase.FireError(System.Int32,System.String,System.String)")]
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
            // Read-only and ignored columns are accepted. Read-write fires an error and then
            // throws the matching HRESULT, and any other usage type throws
            // ArgumentOutOfRangeException.
            switch (usageType)
            {
                case DTSUsageType.UT_READONLY:
                case DTSUsageType.UT_IGNORED:
                    break;
                case DTSUsageType.UT_READWRITE:
                    const int VS_BADUSAGETYPEREADWRITE = -1071628253;
                    FireError(
                        51,
                        ComponentMetaData.Name,
                        String.Format(
                            CultureInfo.InvariantCulture,
                            "The usage type of column {0} is read-write. Xml Output Destination only supports read-only usage type columns",
                            virtualInputColumn.Name));
                    throw new PipelineComponentHResultException(VS_BADUSAGETYPEREADWRITE);
                default:
                    throw new ArgumentOutOfRangeException("usageType");
            }
        }

        /// <summary>
        /// Copies the whole buffer into object arrays before taking the lock, so the lock is held
        /// only while the cache writer adds rows and writes what it can.
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            string inputName = InputInfos[inputId].Name;

            var rows = new List<Object[]>();
            int columnCount = InputInfos[inputId].ColumnInfos.Count;

            bool fired = false;
            while (buffer.NextRow())
            {
                if (!fired)
                {
                    FireInformationAgain = true;
                    FireInformation(0, ComponentMetaData.Name, String.Format(CultureInfo.InvariantCulture, "buffer {0}, row {1}", buffer.ColumnCount, buffer[0]));
                    fired = true;
                }

                // Row values follow ColumnInfos order, which matches the DataTable column order
                // set up in BuildBufferCache.
                var row = new object[columnCount];
                for (int i = 0; i < columnCount; i++)
                {
                    ColumnInfo column = InputInfos[inputId].ColumnInfos.Values.ElementAt(i);
                    row[i] = GetValueFromBuffer(buffer, column.BufferIndex);
                }

                rows.Add(row);
            }

            // Inputs can call ProcessBuffer separately, and all of them share a single cache
            // writer and XML writer, so adding data and writing are done together under one lock.
            lock (_cacheWriter)
            {
                _cacheWriter.AddInputData(inputName, rows);
                _cacheWriter.WriteData();
            }
        }

        /// <summary>
        /// Relations and constraints are removed table by table before the tables are cleared, so
        /// the DataSet does not refuse to drop tables that relations still link. Each child table's
        /// constraint named after the relation goes before the relation itself. Clearing
        /// _columnLineageIds lets the next SetupForExecute add the same lineage IDs again.
        /// </summary>
        public override void PostExecute()
        {
            try
            {
                _columnLineageIds.Clear();
                _bufferCache.Relations.Clear();
                foreach (DataTable table in _bufferCache.Tables)
                {
                    while (table.ChildRelations.Count > 0)
                    {
                        var relation = table.ChildRelations[0];
                        _bufferCache.Tables[relation.ChildTable.TableName].Constraints.Remove(relation.RelationName);
                        _bufferCache.Relations.Remove(relation);
                    }

                    while (table.ParentRelations.Count > 0)
                    {
                        _bufferCache.Relations.Remove(table.ParentRelations[0]);
                    }

                    table.Constraints.Clear();
                }
                _bufferCache.Tables.Clear();
                _bufferCache.Clear();
                _stream = null;
                _writer = null;
                _cacheXmlWriter = null;
                _cacheWriter = null;
      
                base.PostExecute();
            }

            catch 
            {

            }
        }

        /// <summary>
        /// Normalises a buffer value for the DataSet. Null becomes DBNull.Value and ordinary values
        /// pass through. DT_IMAGE blobs become Base64 text, for example bytes 1,2,3 become "AQID".
        /// DT_TEXT and DT_NTEXT blobs become strings, and any other blob type throws.
        /// </summary>
        private static object GetValueFromBuffer(PipelineBuffer buffer, int index)
        {
            object obj = null;
            if (buffer.IsNull(index) || Equals(buffer[index], DBNull.Value) || buffer[index] == null)
            {
                return DBNull.Value;
            }

            obj = buffer[index];
            var blobColumn = obj as BlobColumn;
            if (blobColumn == null)
            {
                return obj;
            }
            switch (blobColumn.ColumnInfo.DataType)
            {
                case DataType.DT_IMAGE:
                    byte[] data = blobColumn.GetBlobData(0, (int) blobColumn.Length);
                    return Convert.ToBase64String(data);

                case DataType.DT_NTEXT:
                case DataType.DT_TEXT:
                    return buffer.GetString(index);
                default:
                    throw new Exception("Unhandled long data found in buffer.");
            }
        }

        InputCacheWriter _cacheWriter;
        IInputCacheWriter _cacheXmlWriter;

        /// <summary>
        /// Marks this input finished, then returns until every input queue is at end of file. The
        /// last input to finish writes any remaining data, closes the cache writer, ends the
        /// document and closes the writer before the stream, so buffered output reaches the file.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
            string inputName = InputInfos[inputId].Name;
            _cacheWriter.SetInputEof(inputName);

            if (_cacheWriter.InputQueues.Any(queue => !queue.Value.IsEof))
            {
                return;
            }
            _cacheWriter.WriteData();
            _cacheWriter.FinishWriter();
            _writer.WriteEndDocument();
            _writer.Close();
            _stream.Close();
        }

        /// <summary>
        /// Brings saved packages up to CurrentVersion. A package at version 1 or below gains the
        /// Guid sort property, and one at version 2 or below gains the four writer settings, so a
        /// version 1 package gets both sets. The stored version is then set to the latest.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            var latestVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
            int oldVersion = ComponentMetaData.Version;
            if (latestVersion > oldVersion)
            {
                if (oldVersion <= 1)
                {
                    this.CreateCustomProperty<GuidColumnComparer.GuidSortAlgorithm>(_guidSortAlgorithmPropertyName, "The sort algorithm used to sort guid keys", GuidColumnComparer.GuidSortAlgorithm.SqlGuid, typeof(GuidColumnComparer.GuidSortAlgorithm).AssemblyQualifiedName);
                }
                if (oldVersion <= 2)
                {
                    this.CreateCustomProperty<bool>(_checkCharactersPropertyName, "Gets or sets a value that indicates whether the XML writer should check to ensure that all characters in the document conform to the \"2.2 Characters\" section of the W3C XML 1.0 Recommendation.", true);
                    this.CreateCustomProperty<bool>(_omitXmlDeclarationPropertyName, "Indicates whether to omit an XML declaration.", false);
                    this.CreateCustomProperty<XmlNewLineHandling>(_newLineHandlingPropertyName, "Set the New Line Handling for the xml writer: https://msdn.microsoft.com/en-us/library/system.xml.xmlwritersettings.newlinehandling(v=vs.110).aspx", XmlNewLineHandling.Replace).TypeConverter = typeof(XmlNewLineHandling).AssemblyQualifiedName;
                    this.CreateCustomProperty<bool>(_newLineOnAttributesPropertyName, "Indicates whether to add newline to each attribute.", false);
                }
            }
            // Increment version
            ComponentMetaData.Version = latestVersion;
        }

        #region IDisposable Members

        public void Dispose()
        {
            Dispose(true);
        }

        /// <summary>
        /// Only the DataSet is disposed here; the file stream and writer are closed in
        /// FinalizeInput.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposing)
            {
                return;
            }

            if (_bufferCache != null)
            {
                _bufferCache.Dispose();
            }
        }
        #endregion

        /// <summary>
        /// The numeric values are what the custom property stores, so changing them alters how
        /// saved settings are read; GetOutputEncoding maps each one to an Encoding.
        /// </summary>
        public enum OutputEncoding
        {
            UTF8 = 1,
            Unicode = 2,
            [Description("UTF Without BOM")]
            Utf8WithoutBom = 3
        }
    }
}
