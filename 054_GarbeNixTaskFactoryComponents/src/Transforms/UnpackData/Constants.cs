/*
 * Holds fixed strings for the unpack transform: the UI type and icon resource names, display text,
 * and the names of its format, delimiter, XPath and token settings. Because they are const, their
 * values are compiled into each assembly that uses them, so changing one means rebuilding those
 * assemblies.
 */
using System.Linq;
using System.Security.Principal;
using System.ComponentModel;
using System.Xml;

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData
{
    public static class Constants
    {
        /// <summary>
        /// Assembly-qualified type name; the assembly name, version, culture and public key token
        /// must all match the built UI assembly for the type to load.
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData.UnpackedDataTransformUI,GarbeNix.TaskFactory.Components120.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39";
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.UnpackColumns.ico";

        public const string DisplayName = "TF Unpack Data Transform";
        public const string Description = "Unpacks data from large column types and files and sends the data out of the second output.";

        /// <summary>
        /// These names contain spaces and exact casing, so any lookup by them must use these same
        /// strings rather than retyped text.
        /// </summary>
        public const string PackedDataFormat = "Packed Data Format";
        public const string TestText = "Test Text";
        public const string ColumnIndex = "Packed Data Column Index";
        public const string IncludeInUnpackedOutput = "Include In Unpacked Output";
        public const string InputLineageId = "Input Column Lineage Id";
        public const string IsPackedDataColumn = "Is Packed Data Column";
        public const string RowDelimiter = "Row Delimiter";
        public const string ColumnDelimiter = "Column Delimiter";
        public const string QuotedTextCharacter = "Quoted Text Character";
        public const string DoesDataContainHeaders = "Does Data Contain Headers";
        public const string RootXPathQuery = "Root XPath Query";
        public const string XmlNamespaces = "Xml Namespaces";
        public const string ElementXPathQuery = "Element XPath Query";
        public const string XPathNamespace = "XPath Namespace";
        public const string XPathNamespacePrefix = "XPath Namespace Prefix";
        public const string RootTokenType = "Root Token Type";
        public const string RootTokenPath = "Root Token Path";
        public const string TokenPath = "Token Path";
    }
}
