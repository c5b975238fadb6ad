// Stands in for the Analysis Services XMLA client (Microsoft.AnalysisServices.Xmla.XmlaClient, XmlaException).
// No Analysis Services server exists here: Connect opens a session to the named server in name only, and Send
// answers every command with an XMLA error saying that no server is there to run it, naming the command it got.
using System;
using System.Collections;
using System.Data;
using System.Runtime.Serialization;
using System.Security;

namespace Microsoft.AnalysisServices.Xmla
{
    public class XmlaClient
    {
        private ConnectionState _state = ConnectionState.Closed;
        private string _serverName;

        public void Connect(string connectionString)
        {
            if (string.IsNullOrWhiteSpace(connectionString))
            {
                throw new XmlaException("A server name or connection string is needed.");
            }

            _serverName = connectionString.Trim();
            _state = ConnectionState.Open;
        }

        /// <summary>Sends a command; the answer is an XMLA response holding an Error element.</summary>
        public string Send(string command, IDictionary properties)
        {
            if (_state != ConnectionState.Open)
            {
                throw new XmlaException("The connection is not open.");
            }

            if (command == null)
            {
                throw new ArgumentNullException(nameof(command));
            }

            var description = "No Analysis Services server '" + _serverName + "' exists here to run the command: " + command;
            return "<return xmlns=\"urn:schemas-microsoft-com:xml-analysis\"><root xmlns=\"urn:schemas-microsoft-com:xml-analysis:empty\">"
                + "<Exception xmlns=\"urn:schemas-microsoft-com:xml-analysis:exception\" /><Messages xmlns=\"urn:schemas-microsoft-com:xml-analysis:exception\">"
                + "<Error ErrorCode=\"-1055784777\" Description=\"" + SecurityElement.Escape(description) + "\" Source=\"Microsoft.AnalysisServices.Xmla\" />"
                + "</Messages></root></return>";
        }

        public ConnectionState GetConnectionState(bool pingServer)
        {
            return _state;
        }

        public void Disconnect()
        {
            _state = ConnectionState.Closed;
        }
    }

    [Serializable]
    public class XmlaException : Exception
    {
        public XmlaException()
        {
        }

        public XmlaException(string message) : base(message)
        {
        }

        public XmlaException(string message, Exception innerException) : base(message, innerException)
        {
        }

        protected XmlaException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
