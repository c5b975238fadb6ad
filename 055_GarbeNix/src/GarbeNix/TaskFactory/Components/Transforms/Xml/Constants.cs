namespace GarbeNix.TaskFactory.Components.Transforms.Xml
{
    /// <summary>
    /// SSIS Component Constants
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The name of the ui class
        /// </summary>
        public const string UiTypeName = 
              "GarbeNix.TaskFactory.Components.UI.Transforms.Xml.XmlGeneratorUI"
            + ",GarbeNix.TaskFactory.Components140.UI"
            + ",Version=1.0.0.0"
            + ",Culture=neutral"
            + ",PublicKeyToken=47acf905d0337c39";

        /// <summary>
        /// Component icon file
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.XmlGenerator.ico";

        /// <summary>
        /// Default Value Constant
        /// </summary>
        public const string DefaultValue = "DefaultValue";

        /// <summary>
        /// Name of the component
        /// </summary>
        public const string DisplayName = "TF XML Generator Transform";

        /// <summary>
        /// Description of the component
        /// </summary>
        public const string Description = "The XML Generator Transform maps tabular input data into an XML document based on an XML Schema.";

        /// <summary>
        /// Xml Schema Root Element
        /// </summary>
        public const string RootElement = "RootElementName";

        /// <summary>
        /// Description of the root element property
        /// </summary>
        public const string RootElementDescription = "The name for the root element in the XML document.";

        /// <summary>
        /// Xml Schema property
        /// </summary>
        public const string Xsd = "XSD";

        /// <summary>
        /// The description of the Xml Schema property
        /// </summary>
        public const string XsdDescription = "The XSD to use as a template for the XML document.";
        
        /// <summary>
        /// The name of the parent column property
        /// </summary>
        public const string ParentColumn = "ParentColumn";

        /// <summary>
        /// The description of the parent column property.
        /// </summary>
        public const string ParentColumnDescription = "The related parent column for this column.";

        /// <summary>
        /// The name of the parent property - True or false, does column use other columns as parents
        /// </summary>
        public const string UsedAsParentColumn = "UsedAsParentColumn";

        /// <summary>
        /// Use Temp File Property
        /// </summary>
        public const string UseTempFileAsBuffer = "Use Temporary File";

        /// <summary>
        /// The description of the use temp file property
        /// </summary>
        public const string UseTempFileDescription = "Setting this option to true will buffer the xml data to disk rather than into memory before sending the data to the output. This is useful for large data sets.";

        /// <summary>
        /// The name of the temp file location property
        /// </summary>
        public const string TempFileLocation = "Temporary File Location";

        /// <summary>
        /// The name of the temp file location property
        /// </summary>
        public const string UseVariableForTempFileLocation = "Use Variable For Temporary File Location";

        /// <summary>
        /// Indicator for writing the file with linebreaks between for readability
        /// </summary>
        public const string UsePrettyFormatXml = "Use Pretty Formatting";

        /// <summary>
        /// Pretty formatting description
        /// </summary>
        public const string UsePrettyFormatXmlDescription = "Use this option to output the xml with linebreaks and indentation";

        /// <summary>
        /// Appinfo Source
        /// </summary>
        public const string AppInfoSource = @"http://apps.vendor.example/2012/XmlMap/Column";

        /// <summary>
        /// Appinfo Input
        /// </summary>
        public const string AppInfoInput = @"http://apps.vendor.example/2012/XmlMap/Input";

        /// <summary>
        /// The property name for the output encoding
        /// </summary>
        public const string OutputEncoding = "Output Encoding";

        /// <summary>
        /// The property description for the output encoding
        /// </summary>
        public const string OutputEncodingDescription = "Output encoding format";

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
        /// Attribute indicating if an attribute is required
        /// </summary>
        public const string AttributeIsRequired = "TFREQUIRED";

        /// <summary>
        /// Char to use for attribute delimeters
        /// </summary>
        public const char AttributeDelimeter = '|';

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
    }
}
