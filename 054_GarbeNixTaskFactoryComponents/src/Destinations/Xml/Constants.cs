namespace GarbeNix.TaskFactory.Components.Destinations.Xml
{
    /// <summary>
    /// XML constants
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The TF mapping group
        /// </summary>
        public const string Tfmappinggroup = "TFMappingGroup";

        /// <summary>
        /// The TF mapping
        /// </summary>
        public const string Tfmapping = "TFMapping";

        /// <summary>
        /// The TF mapping attribute
        /// </summary>
        public const string Tfmappingattribute = "TFMappingAttribute";

        /// <summary>
        /// The TF default value
        /// </summary>
        public const string Tfdefaultvalue = "TFDefaultValue";

        /// <summary>
        /// The TF optional value
        /// </summary>
        public const string TfOptionalvalue = "TFOptionalValue";

        /// <summary>
        /// The attribute default
        /// </summary>
        public const string AttributeDefault = "TFDEFAULT";

        /// <summary>
        /// The attribute use
        /// </summary>
        public const string AttributeUse = "TFUSE";

        /// <summary>
        /// The attribute fixed
        /// </summary>
        public const string AttributeFixed = "TFFIXED";

        /// <summary>
        /// The default value
        /// </summary>
        public const string DefaultValue = "DefaultValue";

        /// <summary>
        /// The fixed value
        /// </summary>
        public const string FixedValue = "FixedValue";

        /// <summary>
        /// The use value
        /// </summary>
        public const string UseValue = "UseValue";

        /// <summary>
        /// The attribute is required
        /// </summary>
        public const string AttributeIsRequired = "TFREQUIRED";

        /// <summary>
        /// The attribute delimeter
        /// </summary>
        public const char AttributeDelimeter = '|';

        /// <summary>
        /// The node XML object
        /// </summary>
        public const string NodeXmlObject = "XmlObject";

        /// <summary>
        /// The node XML data
        /// </summary>
        public const string NodeXmlData = "XmlData";

        /// <summary>
        /// The node namespace
        /// </summary>
        public const string NodeNamespace = "XmlNamespace";

        /// <summary>
        /// The node data column
        /// </summary>
        public const string NodeDataColumn = "DataColumn";

        /// <summary>
        /// The node group input
        /// </summary>
        public const string NodeGroupInput = "GroupInput";

        /// <summary>
        /// The node input relationship
        /// </summary>
        public const string NodeInputRelationship = "InputRelationship";

        /// <summary>
        /// The node mapping object
        /// </summary>
        public const string NodeMappingObject = "MappingObject";

        /// <summary>
        /// The mapping name
        /// </summary>
        public const string MappingName = "MappingName";

        /// <summary>
        /// The XSD
        /// </summary>
        public const string Xsd = "XSD";

        /// <summary>
        /// The XSD description
        /// </summary>
        public const string XsdDescription = "The XSD to use as a template for the XML document.";

        /// <summary>
        /// The output encoding
        /// </summary>
        public const string OutputEncoding = "Output Encoding";

        /// <summary>
        /// The output encoding description
        /// </summary>
        public const string OutputEncodingDescription = "Output encoding format";

        /// <summary>
        /// The unique identifier sort algorithm
        /// </summary>
        public const string GuidSortAlgorithm = "Guid Sort Algorithm";

        /// <summary>
        /// The unique identifier sort algorithm description
        /// </summary>
        public const string GuidSortAlgorithmDescription = "The sort algorithm used to sort guid keys";

        /// <summary>
        /// The used as parent column
        /// </summary>
        public const string UsedAsParentColumn = "UsedAsParentColumn";

        /// <summary>
        /// The parent column
        /// </summary>
        public const string ParentColumn = "ParentColumn";

        /// <summary>
        /// The child column
        /// </summary>
        public const string ChildColumn = "ChildColumn";

        /// <summary>
        /// The parent column description
        /// </summary>
        public const string ParentColumnDescription = "The related parent column for this column.";

        /// <summary>
        /// The use pretty format XML
        /// </summary>
        public const string UsePrettyFormatXml = "Use Pretty Formatting";

        /// <summary>
        /// The use pretty format XML description
        /// </summary>
        public const string UsePrettyFormatXmlDescription = "Use this option to output the xml with linebreaks and indentation";

        /// <summary>
        /// The display name
        /// </summary>
        public const string DisplayName = "TF XML Output Destination";

        /// <summary>
        /// The description
        /// </summary>
        public const string Description = "The XML Output Destination maps tabular input data into an XML document based on an XML Schema.";

        /// <summary>
        /// The icon file
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.XmlDestination2.ico";

        /// <summary>
        /// The is output stored in variable
        /// </summary>
        public const string IsOutputStoredInVariable = "Is Output Path Stored In Variable";

        /// <summary>
        /// The output variable
        /// </summary>
        public const string OutputVariable = "Output Path Variable";

        /// <summary>
        /// The connection name
        /// </summary>
        public const string ConnectionName = "XMLFILECONNECTION";

        /// <summary>
        /// The UI type name
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Xml.XmlDestination2UI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

        /// <summary>
        /// The check characters
        /// </summary>
        public const string CheckCharacters = "Check Characters";

        /// <summary>
        /// The new line handling
        /// </summary>
        public const string NewLineHandling = "New Line Handling";

        /// <summary>
        /// The omit XML declaration
        /// </summary>
        public const string OmitXmlDeclaration = "Omit Xml Declaration";

        /// <summary>
        /// The new line on attributes
        /// </summary>
        public const string NewLineOnAttributes = "New Line On Attributes";
    }
}
