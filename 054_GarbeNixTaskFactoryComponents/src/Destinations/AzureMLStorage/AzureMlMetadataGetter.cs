/*
 * Reads an EDMX metadata document, either from an address starting with "http" or from a local
 * file path, and returns the XML elements that describe an Azure ML web service's columns. For
 * destinations these are FunctionImport parameters; for sources they are ComplexType properties.
 * ConvertEdmxTypeToDataType maps each element's Edm type name to an Integration Services data type
 * and a default length, which the destination uses to build its external metadata columns.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components.Destinations.AzureMLStorage
{
    class AzureMlMetadataGetter
    {
        /// <summary>
        /// The prefixes edmx and ns are registered on the reader's name table so the XPath can
        /// address the EDMX and EDM namespaces given here. Elements in any other namespace do not
        /// match, and the result is an empty list. The document is fully loaded into memory and the
        /// reader is closed before the query runs.
        /// </summary>
        public static List<XElement> GetDestinationElements(string url)
        {
            if (string.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException("url");
            }

            XmlReader xmlReader = GetXmlReaderFromMetadataUrl(url);
            XmlNamespaceManager xmlNamespaceManager = new XmlNamespaceManager(xmlReader.NameTable);
            xmlNamespaceManager.AddNamespace("edmx", "http://schemas.microsoft.com/ado/2009/11/edmx");
            xmlNamespaceManager.AddNamespace("ns", "http://schemas.microsoft.com/ado/2009/11/edm");
            XDocument doc = XDocument.Load(xmlReader);
            xmlReader.Close();
            return doc.XPathSelectElements("//edmx:Edmx/edmx:DataServices/ns:Schema/ns:EntityContainer/ns:FunctionImport/ns:Parameter", xmlNamespaceManager).ToList();
        }

        /// <summary>
        /// Same loading steps as GetDestinationElements; only the XPath differs, selecting
        /// ComplexType Property elements instead of FunctionImport Parameter elements.
        /// </summary>
        public static List<XElement> GetSourceElements(string url)
        {
            if (string.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException("url");
            }

            XmlReader xmlReader = GetXmlReaderFromMetadataUrl(url);
            XmlNamespaceManager xmlNamespaceManager = new XmlNamespaceManager(xmlReader.NameTable);
            xmlNamespaceManager.AddNamespace("edmx", "http://schemas.microsoft.com/ado/2009/11/edmx");
            xmlNamespaceManager.AddNamespace("ns", "http://schemas.microsoft.com/ado/2009/11/edm");
            XDocument doc = XDocument.Load(xmlReader);
            xmlReader.Close();
            return doc.XPathSelectElements("//edmx:Edmx/edmx:DataServices/ns:Schema/ns:ComplexType/ns:Property", xmlNamespaceManager).ToList();
        }

        /// <summary>
        /// This is a case-sensitive prefix test, so any string starting with "http", including
        /// "https", goes to a web request and everything else is opened as a file.
        /// </summary>
        private static XmlReader GetXmlReaderFromMetadataUrl(string url)
        {
            if (url.StartsWith("http"))
            {
                return GetXmlFromUrl(url);                
            }
            return GetXmlFromLocalFile(url); 
        }

        /// <summary>
        /// The file is opened read-only, and the returned reader reads it through a StreamReader.
        /// </summary>
        private static XmlReader GetXmlFromLocalFile(string url)
        {
            return XmlReader.Create(new StreamReader(File.OpenRead(url)));
        }

        /// <summary>
        /// Sends a GET with the process's default credentials, pre-authenticates, and skips the
        /// Expect: 100-continue handshake. CloseInput makes closing the returned reader close the
        /// response stream as well.
        /// </summary>
        private static XmlReader GetXmlFromUrl(string url)
        {
            HttpWebRequest httpWebRequest = WebRequest.Create(url) as HttpWebRequest;
            httpWebRequest.Method = "GET";
            httpWebRequest.Credentials = CredentialCache.DefaultCredentials;
            httpWebRequest.AllowWriteStreamBuffering = true;
            httpWebRequest.PreAuthenticate = true;
            httpWebRequest.ServicePoint.Expect100Continue = false;

            return XmlReader.Create(new StreamReader(httpWebRequest.GetResponse().GetResponseStream()), new XmlReaderSettings { CloseInput = true });
            
        }

        /// <summary>
        /// length is reset to 0 before the switch and changed only for Edm.Binary and Edm.String
        /// (255) and for unmatched names (50, as DT_WSTR). For example, "Edm.Int64" gives DT_I8
        /// with length 0. Matching is exact and case-sensitive, and a null or empty type throws
        /// ArgumentNullException.
        /// </summary>
        public static DataType ConvertEdmxTypeToDataType(string type, ref int length)
        {
            if (string.IsNullOrEmpty(type))
            {
                throw new ArgumentNullException("type");
            }
            length = 0;
            switch (type)
            {
                case "Edm.Binary":
                    length = 255;
                    return DataType.DT_BYTES;
                case "Edm.Boolean":
                    return DataType.DT_BOOL;
                case "Edm.Byte":
                case "Edm.SByte":
                    return DataType.DT_I1;
                case "Edm.DateTime":
                    return DataType.DT_DBTIMESTAMP;
                case "Edm.Decimal":
                    return DataType.DT_DECIMAL;
                case "Edm.Double":
                    return DataType.DT_R8;
                case "Edm.Single":
                    return DataType.DT_R4;
                case "Edm.Guid":
                    return DataType.DT_GUID;
                case "Edm.Int16":
                    return DataType.DT_I2;
                case "Edm.Int32":
                    return DataType.DT_I4;
                case "Edm.Int64":
                    return DataType.DT_I8;
                case "Edm.String":
                    length = 255;
                    return DataType.DT_WSTR;
                case "Edm.Time":
                    return DataType.DT_DBTIME;
                case "Edm.DateTimeOffset":
                    return DataType.DT_DBTIMESTAMPOFFSET;
                default:
                    length = 50;
                    return DataType.DT_WSTR;
            }
        }
    }
}
