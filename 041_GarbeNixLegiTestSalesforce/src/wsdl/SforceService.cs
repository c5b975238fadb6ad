// Stands in for the web-service proxy generated from the Salesforce partner WSDL (namespace
// GarbeNix.LegiTest.Salesforce.wsdl): the data types the reader uses, and the service client. No Salesforce server can
// be reached from here, so every call of the client fails with a WebException, as it would with no network.
using System;
using System.Net;
using System.Xml;
using System.Xml.Serialization;

namespace GarbeNix.LegiTest.Salesforce.wsdl
{
    public class SforceService : IDisposable
    {
        public string Url { get; set; }

        public int Timeout { get; set; }

        public IWebProxy Proxy { get; set; }

        public SessionHeader SessionHeaderValue { get; set; }

        public LoginResult login(string username, string password) => throw NoServer();

        public QueryResult query(string queryString) => throw NoServer();

        public QueryResult queryAll(string queryString) => throw NoServer();

        public QueryResult queryMore(string queryLocator) => throw NoServer();

        public DescribeSObjectResult describeSObject(string sObjectType) => throw NoServer();

        public QueryOptions QueryOptionsValue { get; set; }

        private WebException NoServer()
        {
            return new WebException("No Salesforce server can be reached at '" + Url + "' from here.", WebExceptionStatus.ConnectFailure);
        }

        public void Dispose()
        {
        }
    }

    public class SessionHeader
    {
        public string sessionId { get; set; }
    }

    public class QueryOptions
    {
        public int batchSize { get; set; }

        public bool batchSizeSpecified { get; set; }
    }

    public class LoginResult
    {
        public string serverUrl { get; set; }

        public string sessionId { get; set; }
    }

    public class QueryResult
    {
        public bool done { get; set; }

        public string queryLocator { get; set; }

        public sObject[] records { get; set; }

        public int size { get; set; }
    }

    public class sObject
    {
        public string type { get; set; }

        public XmlElement[] Any { get; set; }
    }

    public class DescribeSObjectResult
    {
        public Field[] fields { get; set; }
    }

    public class Field
    {
        public string name { get; set; }

        public int length { get; set; }

        public soapType soapType { get; set; }
    }

    public enum soapType
    {
        [XmlEnum("tns:ID")] tnsID,
        [XmlEnum("xsd:base64Binary")] xsdbase64Binary,
        [XmlEnum("xsd:boolean")] xsdboolean,
        [XmlEnum("xsd:double")] xsddouble,
        [XmlEnum("xsd:int")] xsdint,
        [XmlEnum("xsd:string")] xsdstring,
        [XmlEnum("xsd:date")] xsddate,
        [XmlEnum("xsd:dateTime")] xsddateTime,
        [XmlEnum("xsd:time")] xsdtime,
        [XmlEnum("xsd:anyType")] xsdanyType,
        [XmlEnum("tns:address")] tnsaddress,
        [XmlEnum("tns:location")] tnslocation,
    }
}
