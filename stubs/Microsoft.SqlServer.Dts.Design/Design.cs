// Stands in for the SSIS designer assembly Microsoft.SqlServer.Dts.Design (namespaces
// Microsoft.SqlServer.Dts.Runtime.Design, Microsoft.SqlServer.Dts.Pipeline.Design and
// Microsoft.SqlServer.Dts.Design): the editor interfaces that tasks, components and connection managers
// implement, and the designer services their editors ask the service provider for.
using System;
using System.Collections;
using System.Linq;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;

namespace Microsoft.SqlServer.Dts.Runtime.Design
{
    /// <summary>The editor of a task.</summary>
    public interface IDtsTaskUI
    {
        void Initialize(TaskHost taskHost, IServiceProvider serviceProvider);
        ContainerControl GetView();
        void New(IWin32Window parentWindow);
        void Delete(IWin32Window parentWindow);
    }

    /// <summary>The editor of a connection manager.</summary>
    public interface IDtsConnectionManagerUI
    {
        void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider);
        bool New(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg);
        bool Edit(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg);
        void Delete(IWin32Window parentWindow);
    }

    public class ConnectionManagerUIArgs : EventArgs { }

    public interface IDtsConnectionBaseService
    {
        Connections GetConnections();
    }

    public interface IDtsConnectionService : IDtsConnectionBaseService
    {
        ArrayList CreateConnection(string connectionType);
        ArrayList CreateConnection(string connectionType, ConnectionManagerUIArgs connectionUIArgs);
        bool AddConnectionToPackage(ConnectionManager connectionManager);
        bool EditConnection(ConnectionManager connectionManager);
        bool EditConnection(ConnectionManager connectionManager, ConnectionManagerUIArgs connectionUIArgs);
    }

    public interface IDtsVariableService
    {
        Variable PromptAndCreateVariable(IWin32Window parentWindow, DtsContainer container);
        Variable PromptAndCreateVariable(IWin32Window parentWindow, DtsContainer container, string variableName);
        Variable PromptAndCreateVariable(IWin32Window parentWindow, DtsContainer container, string variableName, string nameSpace, Type variableType);
    }

    /// <summary>A plain connection service over a package's connections: a new connection is added without a dialog.</summary>
    public class DtsConnectionService : IDtsConnectionService
    {
        private readonly Connections _connections;
        public DtsConnectionService(Connections connections) { _connections = connections; }

        public ArrayList CreateConnection(string connectionType) => new ArrayList { _connections.Add(connectionType) };
        public ArrayList CreateConnection(string connectionType, ConnectionManagerUIArgs connectionUIArgs) => CreateConnection(connectionType);
        public Connections GetConnections() => _connections;

        /// <summary>Without a designer there is no editor to open: the connection stays as it is.</summary>
        public bool EditConnection(ConnectionManager connectionManager) => false;
        public bool EditConnection(ConnectionManager connectionManager, ConnectionManagerUIArgs connectionUIArgs) => false;

        public bool AddConnectionToPackage(ConnectionManager connectionManager)
        {
            if (_connections.Contains(connectionManager.ID)) return false;
            _connections.Join(connectionManager);
            return true;
        }
    }

    /// <summary>A plain variable service: the new variable is created in the container without a dialog.</summary>
    public class DtsVariableService : IDtsVariableService
    {
        public Variable PromptAndCreateVariable(IWin32Window parentWindow, DtsContainer container) =>
            PromptAndCreateVariable(parentWindow, container, "Variable", "User", typeof(int));

        public Variable PromptAndCreateVariable(IWin32Window parentWindow, DtsContainer container, string variableName) =>
            PromptAndCreateVariable(parentWindow, container, variableName, "User", typeof(string));

        public Variable PromptAndCreateVariable(IWin32Window parentWindow, DtsContainer container, string variableName, string nameSpace, Type variableType)
        {
            string name = variableName;
            for (int i = 1; container.Variables.Contains(name); i++) name = variableName + i;
            object value = variableType == typeof(string) ? string.Empty
                         : variableType == null || variableType == typeof(object) ? null
                         : Activator.CreateInstance(variableType);
            return container.Variables.Add(name, false, nameSpace, value);
        }
    }
}

namespace Microsoft.SqlServer.Dts.Pipeline.Design
{
    /// <summary>The editor of a data flow component.</summary>
    public interface IDtsComponentUI
    {
        void Initialize(IDTSComponentMetaData100 dtsComponentMetadata, IServiceProvider serviceProvider);
        bool Edit(IWin32Window parentWindow, Variables variables, Connections connections);
        void New(IWin32Window parentWindow);
        void Delete(IWin32Window parentWindow);
        void Help(IWin32Window parentWindow);
    }
}

namespace Microsoft.SqlServer.Dts.Design
{
    public interface IDtsClipboardService
    {
        bool IsPasteActive { get; }
    }

    public interface IDtsPipelineEnvironmentService
    {
        TaskHost PipelineTaskHost { get; }
    }
}
