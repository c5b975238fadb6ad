/*
 * Loads an EDMX metadata document from an HTTP address or a local file and returns selected XML
 * elements from it. It also maps EDM primitive type names to SSIS data types and default lengths.
 * Each read opens a reader, loads the whole document, closes the reader and then runs an XPath
 * query that uses the edmx and edm namespace prefixes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Web;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;

namespace InputCaching
{
    internal class EdmxMetadataLoader
    {
        /// <summary>
        /// Returns the Parameter elements of every FunctionImport in the entity container, in
        /// document order; the list is empty when none match, and a null or empty url throws.
        /// </summary>
        public static List<XElement> ReadFunctionImportParameters(string url)
        {
            if (string.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException("url");
            }

            var metadataReader = GetEdmxReader(url);

            // The prefixes here must match those in the XPath below, and the document's element
            // namespaces must match them exactly, or the query returns nothing.
            var manager = new XmlNamespaceManager(metadataReader.NameTable);
            manager.AddNamespace("edmx", "http://schemas.microsoft.com/ado/2009/11/edmx");
            manager.AddNamespace("ns", "http://schemas.microsoft.com/ado/2009/11/edm");

            var document = XDocument.Load(metadataReader);
            // With CloseInput set, closing the reader also closes the underlying stream or
            // response.
            metadataReader.Close();

            var elements = document.XPathSelectElements("//edmx:Edmx/edmx:DataServices/ns:Schema/ns:EntityContainer/ns:FunctionImport/ns:Parameter", manager).ToList();
              
            return elements;
        }


        /// <summary>
        /// Same steps as ReadFunctionImportParameters, but selects the Property elements of each
        /// ComplexType in the schema.
        /// </summary>
        public static List<XElement> ReadComplexTypeProperties(string url)
        {
            if (string.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException("url");
            }

            var metadataReader = GetEdmxReader(url);

            var manager = new XmlNamespaceManager(metadataReader.NameTable);
            manager.AddNamespace("edmx", "http://schemas.microsoft.com/ado/2009/11/edmx");
            manager.AddNamespace("ns", "http://schemas.microsoft.com/ado/2009/11/edm");

            var document = XDocument.Load(metadataReader);
            metadataReader.Close();

            var elements = document.XPathSelectElements("//edmx:Edmx/edmx:DataServices/ns:Schema/ns:ComplexType/ns:Property", manager).ToList();

            return elements;
        }

        private static XmlReader GetEdmxReader(string url)
        {
            // The prefix check is case-sensitive and also matches "https"; any other value,
            // including one starting with "HTTP", is opened as a file path.
            if (url.StartsWith("http"))
            { return GetHttpEdmxReader(url); }

            return GetFileEdmxReader(url);            
        }

        private static XmlReader GetFileEdmxReader(string url)
        {
            return XmlReader.Create(new System.IO.StreamReader(System.IO.File.OpenRead(url)), new XmlReaderSettings { CloseInput = true });
        }

        private static XmlReader GetHttpEdmxReader(string url)
        {
            var request = WebRequest.Create(url) as HttpWebRequest;
            request.Method = "GET";

            // Sends the current Windows credentials up front and skips the Expect: 100-continue
            // handshake.
            request.Credentials = CredentialCache.DefaultCredentials;
            request.AllowWriteStreamBuffering = true;
            request.PreAuthenticate = true;
            request.ServicePoint.Expect100Continue = false;

            // GetResponse throws a WebException for an error status, so the caller never receives
            // a reader for a failed request.
            return XmlReader.Create(new System.IO.StreamReader((request.GetResponse()).GetResponseStream()), new XmlReaderSettings { CloseInput = true });
        }

        /// <summary>
        /// Matches the exact, case-sensitive EDM type name; length is reset to 0 first, so any
        /// value the caller passes in is discarded. For example, "Edm.String" gives DT_WSTR with
        /// length 255, while an unlisted name such as "edm.string" falls to the default DT_WSTR
        /// with length 50.
        /// </summary>
        public static DataType MapEdmTypeToDataType(string type, ref int length)
        {
            if (string.IsNullOrEmpty(type))
            {
                throw new ArgumentNullException("type");
            }

            length = 0;
            switch (type)
            {
                case "Edm.Binary": // EDM.BINARY:
                    length = 255;
                    return DataType.DT_BYTES;
                case "Edm.Boolean":   // EDM.BOOLEAN:
                    return DataType.DT_BOOL;

                // Unsigned bytes map to an unsigned one-byte integer, signed bytes to a signed one.
                case "Edm.Byte":  // EDM.BYTE:
                    return DataType.DT_UI1;
                case "Edm.SByte":   // EDM.SBYTE:
                    return DataType.DT_I1;
                case "Edm.DateTime":  // EDM.DATETIME:
                    return DataType.DT_DBTIMESTAMP;


                case "Edm.Decimal":   // EDM.DECIMAL:
                    return DataType.DT_DECIMAL;

                case "Edm.Double":    // EDM.DOUBLE:
                    return DataType.DT_R8;

                case "Edm.Single":    // EDM.SINGLE:
                    return DataType.DT_R4;

                case "Edm.Guid":  // EDM.GUID:
                    return DataType.DT_GUID;

                case "Edm.Int16":     // EDM.INT16:
                    return DataType.DT_I2;

                case "Edm.Int32":     // EDM.INT32:
                    return DataType.DT_I4;

                case "Edm.Int64":     // EDM.INT64:
                    return DataType.DT_I8;
                case "Edm.String":    // EDM.STRING:
                    length = 255;
                    return DataType.DT_WSTR;

                case "Edm.Time":  // EDM.TIME:
                    return DataType.DT_DBTIME;

                case "Edm.DateTimeOffset":    // EDM.DATETIMEOFFSET:
                    return DataType.DT_DBTIMESTAMPOFFSET;

                default:
                    length = 50;
                    return DataType.DT_WSTR;
            }
        }
    }
}
