using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using System;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.Tests
{
    /// <summary>
    /// Does the data flow engine's part for one component: an upstream source output of columns, the
    /// component created from its class, a path to its first input and the rows of one buffer.
    /// Validate, where the licence check sits, is not called: the tests start behind it.
    /// </summary>
    internal class Harness
    {
        public readonly MainPipeClass Pipe = new MainPipeClass();
        public readonly IDTSComponentMetaData100 Component;
        public readonly CManagedComponentWrapper Wrapper;
        public IDTSOutput100 SourceOutput;

        public Harness(Type componentType)
        {
            Component = Pipe.ComponentMetaDataCollection.New();
            Component.ComponentClassID = componentType.AssemblyQualifiedName;
            Wrapper = Component.Instantiate();
            Wrapper.ProvideComponentProperties();
        }

        /// <summary>An upstream output with the given columns (name, type, length), attached to the given input.</summary>
        public void Attach(int inputIndex, params (string Name, DataType Type, int Length)[] columns)
        {
            var source = Pipe.ComponentMetaDataCollection.New();
            source.Name = "Source " + inputIndex;
            SourceOutput = source.OutputCollection.New();
            SourceOutput.Name = "Source Output";
            foreach (var c in columns)
            {
                var column = SourceOutput.OutputColumnCollection.New();
                column.Name = c.Name;
                column.SetDataTypeProperties(c.Type, c.Length, 0, 0, c.Type == DataType.DT_STR ? 1252 : 0);
            }
            Pipe.PathCollection.New().AttachPathAndPropagateNotifications(SourceOutput, Component.InputCollection[inputIndex]);
        }

        public IDTSInputColumn100 UseColumn(int inputIndex, string name)
        {
            var input = Component.InputCollection[inputIndex];
            var virtualInput = input.GetVirtualInput();
            var lineage = virtualInput.VirtualInputColumnCollection.Cast<IDTSVirtualInputColumn100>().First(v => v.Name == name).LineageID;
            return Wrapper.SetUsageType(input.ID, virtualInput, lineage, DTSUsageType.UT_READONLY);
        }

        public void SetProperty(string name, object value)
        {
            Component.CustomPropertyCollection.Cast<IDTSCustomProperty100>().First(p => p.Name == name).Value = value;
        }

        /// <summary>Sends rows to an input in one buffer, then an empty buffer that ends the rowset.</summary>
        public IDTSBuffer100 Send(int inputIndex, params object[][] rows)
        {
            var input = Component.InputCollection[inputIndex];
            var buffer = Pipe.BufferManager.CreateBuffer(input.Buffer, Component);
            foreach (var row in rows)
            {
                int index = buffer.AddRow();
                for (int i = 0; i < row.Length; i++) buffer.SetValue(index, i, row[i]);
            }
            Wrapper.ProcessInput(input.ID, buffer);
            var end = Pipe.BufferManager.CreateBuffer(input.Buffer, Component);
            end.SetEndOfRowset();
            Wrapper.ProcessInput(input.ID, end);
            return buffer;
        }
    }
}

namespace GarbeNix.TaskFactory.Components.Tests
{
    internal static class HarnessOutputs
    {
        /// <summary>Hands the component a buffer for its asynchronous output, as the engine does before the rows come.</summary>
        public static IDTSBuffer100 Prime(this Harness h, int outputIndex)
        {
            var output = h.Component.OutputCollection[outputIndex];
            var buffer = h.Pipe.BufferManager.CreateBuffer(output.Buffer, h.Component);
            h.Wrapper.PrimeOutput(1, new[] { output.ID }, new[] { buffer });
            return buffer;
        }

        public static IDTSOutputColumn100 AddOutputColumn(this Harness h, int outputIndex, string name, DataType type, int length, string property = null, object value = null)
        {
            var column = h.Component.OutputCollection[outputIndex].OutputColumnCollection.New();
            column.Name = name;
            column.SetDataTypeProperties(type, length, 0, 0, type == DataType.DT_STR ? 1252 : 0);
            if (property != null)
            {
                var p = column.CustomPropertyCollection.New();
                p.Name = property;
                p.Value = value;
            }
            return column;
        }
    }
}

namespace GarbeNix.TaskFactory.Components.Tests
{
    internal static class HarnessConnections
    {
        /// <summary>Points the component's runtime connection at a FILE connection manager holding the path.</summary>
        public static void UseFile(this Harness h, string runtimeConnection, string path)
        {
            var cm = new Microsoft.SqlServer.Dts.Runtime.Package().Connections.Add("FILE");
            cm.ConnectionString = path;
            h.Component.RuntimeConnectionCollection[runtimeConnection].ConnectionManager = cm;
        }
    }
}

namespace GarbeNix.TaskFactory.Components.Tests
{
    /// <summary>Collects the errors the components fire.</summary>
    internal class RecordingEvents : IDTSComponentEvents100
    {
        public readonly System.Collections.Generic.List<string> Errors = new System.Collections.Generic.List<string>();

        public void FireError(int errorCode, string subComponent, string description, string helpFile, int helpContext, out bool pbCancel)
        {
            Errors.Add(description);
            pbCancel = false;
        }

        public void FireWarning(int warningCode, string subComponent, string description, string helpFile, int helpContext) { }
        public void FireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool pbFireAgain) { }
        public void FireProgress(string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool pbFireAgain) { }
        public void FireCustomEvent(string eventName, string eventText, ref object[] arguments, string subComponent, ref bool pbFireAgain) { }
    }
}
