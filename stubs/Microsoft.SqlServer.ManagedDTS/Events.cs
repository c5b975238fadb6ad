// Stands in for the event and logging interfaces of the SSIS managed runtime (Microsoft.SqlServer.ManagedDTS):
// what tasks, connection managers and hosts call or implement.
using System;
using System.Xml;

namespace Microsoft.SqlServer.Dts.Runtime
{
    public interface IDTSInfoEvents
    {
        /// <summary>Reports an error; returns whether the host asks to cancel.</summary>
        bool FireError(int errorCode, string subComponent, string description, string helpFile, int helpContext);
        void FireWarning(int warningCode, string subComponent, string description, string helpFile, int helpContext);
        void FireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool fireAgain);
    }

    public interface IDTSComponentEvents : IDTSInfoEvents
    {
        void FireProgress(string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool fireAgain);
        void FireCustomEvent(string eventName, string eventText, ref object[] arguments, string subComponent, ref bool fireAgain);
        bool FireQueryCancel();
        void FireBreakpointHit(BreakpointTarget breakpointTarget);
    }

    public interface IDTSLogging
    {
        bool Enabled { get; }
        void Log(string eventName, string computerName, string operatorName, string sourceName, string sourceID, string executionID, string messageText, DateTime startTime, DateTime endTime, int dataCode, byte[] dataBytes);
    }

    /// <summary>What the runtime reports to the host of a package while it validates and runs.</summary>
    public interface IDTSEvents
    {
        void OnPreValidate(Executable exec, ref bool fireAgain);
        void OnPostValidate(Executable exec, ref bool fireAgain);
        void OnPreExecute(Executable exec, ref bool fireAgain);
        void OnPostExecute(Executable exec, ref bool fireAgain);
        void OnWarning(DtsObject source, int warningCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError);
        void OnInformation(DtsObject source, int informationCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError, ref bool fireAgain);
        bool OnError(DtsObject source, int errorCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError);
        void OnTaskFailed(TaskHost taskHost);
        void OnProgress(TaskHost taskHost, string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool fireAgain);
        bool OnQueryCancel();
        void OnExecutionStatusChanged(Executable exec, DTSExecStatus newStatus, ref bool fireAgain);
        void OnVariableValueChanged(DtsContainer DtsContainer, Variable variable, ref bool fireAgain);
        void OnCustomEvent(TaskHost taskHost, string eventName, string eventText, ref object[] arguments, string subComponent, ref bool fireAgain);
        void OnBreakpointHit(IDTSBreakpointSite breakpointSite, BreakpointTarget breakpointTarget);
    }

    /// <summary>Tasks and connection managers that save their own settings implement this.</summary>
    public interface IDTSComponentPersist
    {
        void SaveToXML(XmlDocument doc, IDTSInfoEvents infoEvents);
        void LoadFromXML(XmlElement node, IDTSInfoEvents infoEvents);
    }

    public interface IDTSBreakpointSite { }

    public class BreakpointTarget
    {
        public string Description { get; set; }
        public int ID { get; set; }
        public bool Enabled { get; set; }
    }

    /// <summary>Passes the events of a running task to the host's IDTSEvents (or drops them when there is none).</summary>
    internal class ComponentEvents : IDTSComponentEvents
    {
        private readonly IDTSEvents _events;
        private readonly TaskHost _host;
        public int Errors;

        public ComponentEvents(IDTSEvents events, TaskHost host) { _events = events; _host = host; }

        public bool FireError(int errorCode, string subComponent, string description, string helpFile, int helpContext)
        {
            Errors++;
            return _events != null && _events.OnError(_host, errorCode, subComponent, description, helpFile, helpContext, null);
        }

        public void FireWarning(int warningCode, string subComponent, string description, string helpFile, int helpContext) =>
            _events?.OnWarning(_host, warningCode, subComponent, description, helpFile, helpContext, null);

        public void FireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool fireAgain) =>
            _events?.OnInformation(_host, informationCode, subComponent, description, helpFile, helpContext, null, ref fireAgain);

        public void FireProgress(string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool fireAgain) =>
            _events?.OnProgress(_host, progressDescription, percentComplete, progressCountLow, progressCountHigh, subComponent, ref fireAgain);

        public void FireCustomEvent(string eventName, string eventText, ref object[] arguments, string subComponent, ref bool fireAgain) =>
            _events?.OnCustomEvent(_host, eventName, eventText, ref arguments, subComponent, ref fireAgain);

        public bool FireQueryCancel() => _events != null && _events.OnQueryCancel();

        public void FireBreakpointHit(BreakpointTarget breakpointTarget) => _events?.OnBreakpointHit(null, breakpointTarget);
    }
}
