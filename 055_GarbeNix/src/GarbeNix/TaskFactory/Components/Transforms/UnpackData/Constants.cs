using System;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData
{
    /// <summary>
    /// Constants for Unpack Data Transform
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The name of the ui class
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData.UnpackedDataTransformUI" +
            ",GarbeNix.TaskFactory.Components140.UI" +
            ",Version=1.0.0.0" +
            ",Culture=neutral" +
            ",PublicKeyToken=47acf905d0337c39";

        /// <summary>
        /// Component icon file
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.UnpackColumns.ico";

        /// <summary>
        /// The name of the component
        /// </summary>
        public const string DisplayName = "TF Unpack Data Transform";

        /// <summary>
        /// A description of the component
        /// </summary>
        public const string Description = "Unpacks data from large column types and files and sends the data out of the second output.";

        /// <summary>
        /// Property for whether or not the packed data column contains Delimited, Json, or Xml data
        /// </summary>
        public const string PackedDataFormat = "Packed Data Format";

        /// <summary>
        /// Used for testing the parsing of packed data
        /// </summary>
        public const string TestText = "Test Text";

        /// <summary>
        /// Column index with the packed data
        /// </summary>
        public const string ColumnIndex = "Packed Data Column Index";

        /// <summary>
        /// Property for including an unpacked column in the output
        /// </summary>
        public const string IncludeInUnpackedOutput = "Include In Unpacked Output";

        /// <summary>
        /// The lineage id of the input column property
        /// </summary>
        public const string InputLineageId = "Input Column Lineage Id";

        /// <summary>
        /// Is this column a packed data column
        /// </summary>
        public const string IsPackedDataColumn = "Is Packed Data Column";

        /// <summary>
        /// Delimited - The row delimiter
        /// </summary>
        public const string RowDelimiter = "Row Delimiter";

        /// <summary>
        /// Delimited - Column Delimiter
        /// </summary>
        public const string ColumnDelimiter = "Column Delimiter";

        /// <summary>
        /// Delimited - Quoted Text Delimiter
        /// </summary>
        public const string QuotedTextCharacter = "Quoted Text Character";

        /// <summary>
        /// Delimited - Does the data contain headers
        /// </summary>
        public const string DoesDataContainHeaders = "Does Data Contain Headers";

        /// <summary>
        /// Xml - Root Xpath Query
        /// </summary>
        public const string RootXPathQuery = "Root XPath Query";

        /// <summary>
        /// Xsd - XmlNamespaces
        /// </summary>
        public const string XmlNamespaces = "Xml Namespaces";

        /// <summary>
        /// Xml - Element Xpath Query
        /// </summary>
        public const string ElementXPathQuery = "Element XPath Query";

        /// <summary>
        /// Xml - Xpath Namespace
        /// </summary>
        public const string XPathNamespace = "XPath Namespace";

        /// <summary>
        /// Xml - Xpath Namespace Prefix
        /// </summary>
        public const string XPathNamespacePrefix = "XPath Namespace Prefix";

        /// <summary>
        /// The root token type. Default or Path
        /// </summary>
        public const string RootTokenType = "Root Token Type";

        /// <summary>
        /// The root token json path
        /// </summary>
        public const string RootTokenPath = "Root Token Path";

        /// <summary>
        /// The token path for each token being unpacked
        /// </summary>
        public const string TokenPath = "Token Path";
    }
}
