/*
 * Holds fixed strings for the XML generator transform: the UI type and icon resource names,
 * display text, setting names with their descriptions, and the names used to mark up the schema.
 * Several come in name-and-description pairs, such as RootElement with RootElementDescription.
 */
using System.Security.Policy;
using System.Security.Principal;

namespace GarbeNix.TaskFactory.Components.Transforms.Xml
{
    public static class Constants
    {
        /// <summary>
        /// Assembly-qualified UI type name; its assembly name, version, culture and public key
        /// token must match the built UI assembly.
        /// </summary>
        public const string UiTypeName =
                      "GarbeNix.TaskFactory.Components.UI.Transforms.Xml.XmlGeneratorUI,GarbeNix.TaskFactory.Components120.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39";

        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.XmlGenerator.ico";
        /// <summary>
        /// Differs from Tfdefaultvalue below, so the two strings are not interchangeable.
        /// </summary>
        public const string DefaultValue = "DefaultValue";

        public const string DisplayName = "TF XML Generator Transform";
        public const string Description = "The XML Generator Transform maps tabular input data into an XML document based on an XML Schema.";

        public const string RootElement = "RootElementName";
        public const string RootElementDescription = "The name for the root element in the XML document.";

        public const string Xsd = "XSD";
        public const string XsdDescription = "The XSD to use as a template for the XML document.";

        public const string ParentColumn = "ParentColumn";
        public const string ParentColumnDescription = "The related parent column for this column.";

        public const string UsedAsParentColumn = "UsedAsParentColumn";

        public const string UseTempFileAsBuffer = "Use Temporary File";
        public const string UseTempFileDescription = "Setting this option to true will buffer the xml data to disk rather than into memory before sending the data to the output. This is useful for large data sets.";

        public const string TempFileLocation = "Temporary File Location";

        public const string UseVariableForTempFileLocation = "Use Variable For Temporary File Location";

        public const string UsePrettyFormatXml = "Use Pretty Formatting";
        public const string UsePrettyFormatXmlDescription = "Use this option to output the xml with linebreaks and indentation";

        /// <summary>
        /// Namespace URIs compared as plain strings, so any change in case or an added trailing
        /// slash makes a different value.
        /// </summary>
        public const string AppInfoSource = "http://apps.garbenix.com/2012/XmlMap/Column";
        public const string AppInfoInput = "http://apps.garbenix.com/2012/XmlMap/Input";

        public const string OutputEncoding = "Output Encoding";
        public const string OutputEncodingDescription = "Output encoding format";

        /// <summary>
        /// Tfmapping is a prefix of both Tfmappinggroup and Tfmappingattribute, so a prefix test
        /// such as StartsWith cannot tell the three apart.
        /// </summary>
        public const string Tfmappinggroup = "TFMappingGroup";
        public const string Tfmapping = "TFMapping";
        public const string Tfmappingattribute = "TFMappingAttribute";
        public const string Tfdefaultvalue = "TFDefaultValue";
        public const string TfOptionalvalue = "TFOptionalValue";

        /// <summary>
        /// Upper-case attribute keys; TFDEFAULT and TFDefaultValue are different strings, so an
        /// ordinal comparison never matches one against the other.
        /// </summary>
        public const string AttributeDefault = "TFDEFAULT";
        public const string AttributeUse = "TFUSE";
        public const string AttributeFixed = "TFFIXED";
        public const string AttributeIsRequired = "TFREQUIRED";
        /// <summary>
        /// A char rather than a string, so it can be passed straight to String.Split(params
        /// char[]); it is the pipe character.
        /// </summary>
        public const char AttributeDelimeter = '|';

        public const string CheckCharacters = "Check Characters";
        public const string NewLineHandling = "New Line Handling";
        public const string OmitXmlDeclaration = "Omit Xml Declaration";
        public const string NewLineOnAttributes = "New Line On Attributes";
    }
}
