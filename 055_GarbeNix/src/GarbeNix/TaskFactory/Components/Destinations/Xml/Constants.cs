namespace GarbeNix.TaskFactory.Components.Destinations.Xml
{
    /// <summary>
    /// Constants for the XML Destination
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// Xml mapping element
        /// </summary>
        public const string Tfmappinggroup = "TFMappingGroup";
        
        /// <summary>
        /// Xml mapping element
        /// </summary>
        public const string Tfmapping = "TFMapping";

        /// <summary>
        /// Xml mapping element
        /// </summary>
        public const string Tfmappingattribute = "TFMappingAttribute";

        /// <summary>
        /// Xml mapping element
        /// </summary>
        public const string Tfdefaultvalue = "TFDefaultValue";

        /// <summary>
        /// Xml mapping element
        /// </summary>
        public const string TfOptionalvalue = "TFOptionalValue";

        /// <summary>
        /// Default value for schema element
        /// </summary>
        public const string AttributeDefault = "TFDEFAULT";

        /// <summary>
        /// Attribute for the schema
        /// </summary>
        public const string AttributeUse = "TFUSE";

        /// <summary>
        /// Fixed value for the schema
        /// </summary>
        public const string AttributeFixed = "TFFIXED";

        /// <summary>
        /// Default value constant for use in importing and exporting
        /// </summary>
        public const string DefaultValue = "DefaultValue";

        /// <summary>
        /// Fixed value constant for use in imports and exports
        /// </summary>
        public const string FixedValue = "FixedValue";

        /// <summary>
        /// Use Value constant for use in imports and exports
        /// </summary>
        public const string UseValue = "UseValue";

        /// <summary>
        /// Attribute indicating if an attribute is required
        /// </summary>
        public const string AttributeIsRequired = "TFREQUIRED";

        /// <summary>
        /// Char to use for attribute delimeters
        /// </summary>
        public const char AttributeDelimeter = '|';

        /// <summary>
        /// XML Object
        /// </summary>
        public const string NodeXmlObject = "XmlObject";

        /// <summary>
        /// XML Data
        /// </summary>
        public const string NodeXmlData = "XmlData";

        /// <summary>
        /// XML Namespace
        /// </summary>
        public const string NodeNamespace = "XmlNamespace";

        /// <summary>
        /// Data Column
        /// </summary>
        public const string NodeDataColumn = "DataColumn";

        /// <summary>
        /// Group Input
        /// </summary>
        public const string NodeGroupInput = "GroupInput";

        /// <summary>
        /// Input Relationship
        /// </summary>
        public const string NodeInputRelationship = "InputRelationship";

        /// <summary>
        /// Xml Mapping
        /// </summary>
        public const string NodeMappingObject = "MappingObject";

        /// <summary>
        /// Xml Mapping
        /// </summary>
        public const string MappingName = "MappingName";

        /// <summary>
        /// Xml Schema property
        /// </summary>
        public const string Xsd = "XSD";

        /// <summary>
        /// The description of the Xml Schema property
        /// </summary>
        public const string XsdDescription = "The XSD to use as a template for the XML document.";

        /// <summary>
        /// The property name for the output encoding
        /// </summary>
        public const string OutputEncoding = "Output Encoding";

        /// <summary>
        /// The property description for the output encoding
        /// </summary>
        public const string OutputEncodingDescription = "Output encoding format";

        /// <summary>
        /// The property name for the GUID sort algorithm
        /// </summary>
        public const string GuidSortAlgorithm = "Guid Sort Algorithm";

        /// <summary>
        /// The property description for the GUID sort algorithm
        /// </summary>
        public const string GuidSortAlgorithmDescription = "The sort algorithm used to sort guid keys";

        /// <summary>
        /// The name of the parent property - True or false, does column use other columns as parents
        /// </summary>
        public const string UsedAsParentColumn = "UsedAsParentColumn";

        /// <summary>
        /// The name of the parent column
        /// </summary>
        public const string ParentColumn = "ParentColumn";

        /// <summary>
        /// The name of the child column
        /// </summary>
        public const string ChildColumn = "ChildColumn";

        /// <summary>
        /// The description of the parent column property.
        /// </summary>
        public const string ParentColumnDescription = "The related parent column for this column.";

        /// <summary>
        /// Indicator for writing the file with linebreaks between for readability
        /// </summary>
        public const string UsePrettyFormatXml = "Use Pretty Formatting";

        /// <summary>
        /// Pretty formatting description
        /// </summary>
        public const string UsePrettyFormatXmlDescription = "Use this option to output the xml with linebreaks and indentation";

        /// <summary>
        /// Component name
        /// </summary>
        public const string DisplayName = "TF XML Output Destination";

        /// <summary>
        /// Component description
        /// </summary>
        public const string Description = "The XML Output Destination maps tabular input data into an XML document based on an XML Schema.";

        /// <summary>
        /// Component icon file
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.XmlDestination2.ico";

        /// <summary>
        /// Output path is stored in a variable
        /// </summary>
        public const string IsOutputStoredInVariable = "Is Output Path Stored In Variable";

        /// <summary>
        /// Output path and file name variable name
        /// </summary>
        public const string OutputVariable = "Output Path Variable";

        /// <summary>
        /// File connection manager name
        /// </summary>
        public const string ConnectionName = "XMLFILECONNECTION";

        /// <summary>
        /// The UI type name for the component
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Xml.XmlDestination2UI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

        /// <summary>
        /// The property indicator for check characters
        /// </summary>
        public const string CheckCharacters = "Check Characters";

        /// <summary>
        /// The property indicator for the new line handling
        /// </summary>
        public const string NewLineHandling = "New Line Handling";

        /// <summary>
        /// The property name for omit xml declaration
        /// </summary>
        public const string OmitXmlDeclaration = "Omit Xml Declaration";

        /// <summary>
        /// The property name for newline on attributes
        /// </summary>
        public const string NewLineOnAttributes = "New Line On Attributes";
    }
}
