// SsisHost: does the SSIS host's part, and no more, for the product's tasks, pipeline components and editors.
// It loads their classes by path from a built assembly and drives them through the SSIS stand-ins (stubs/).
// The licence checks in the product stay in force; where they refuse, the run stops with their message.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;

namespace SsisHost
{
    public static class Program
    {
        private const string Usage =
            "SsisHost run-task <assembly path> <task class> [Property=value | Namespace::Variable=value | connection:<Name>:<CreationName>=<connection string> ...]\n" +
            "SsisHost run-component <assembly path> <component class> <input.csv> [CustomProperty=value | Column.CustomProperty=value | connection:<RuntimeConnection>:<CreationName>=<connection string> ...]\n" +
            "SsisHost run-connection <assembly path> <connection manager class> [Property=value ...]\n" +
            "SsisHost open-editor <UITypeName> [<assembly path> <task, component or connection manager class> [setting ... @step ...]]\n" +
            "(open-editor settings, made before the editor opens: Property=value | connection:<Name>:<CreationName>=<connection string>\n" +
            " | column:<Name>=<DataType> (an upstream column on the component's input); a task's Property=connection:<Name> takes that\n" +
            " connection's ID. Steps play the user once the editor shows:\n" +
            " @Control=text sets a control's text, @Button clicks it; the boxes that come up are printed and closed.)\n" +
            "(CSV: header row = column names, read as DT_WSTR; an empty unquoted field is NULL.\n" +
            " Editor assemblies are looked up in the assembly path's folder, the current folder and SSISHOST_PATH.)";

        private static readonly List<string> Folders = new List<string>();

        [STAThread]
        public static int Main(string[] args)
        {
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) => FindAssembly(new AssemblyName(e.Name).Name);
            try
            {
                string command = args.Length > 0 ? args[0] : string.Empty;
                if (command == "run-task" && args.Length >= 3) return RunTask(args[1], args[2], args.Skip(3).ToArray());
                if (command == "run-component" && args.Length >= 4) return RunComponent(args[1], args[2], args[3], args.Skip(4).ToArray());
                if (command == "run-connection" && args.Length >= 3) return RunConnection(args[1], args[2], args.Skip(3).ToArray());
                if (command == "open-editor" && args.Length != 3 && args.Length >= 2) return OpenEditor(args[1], args.Length >= 4 ? args[2] : null, args.Length >= 4 ? args[3] : null, args.Skip(4).ToArray());
                Console.WriteLine(Usage);
                return 2;
            }
            catch (Exception ex)
            {
                while (ex is TargetInvocationException && ex.InnerException != null) ex = ex.InnerException;
                Console.WriteLine("Stopped: " + ex.Message);
                return 1;
            }
        }

        // ---- Loading the product's classes by path ----

        private static Type LoadType(string assemblyPath, string className)
        {
            var full = Path.GetFullPath(assemblyPath);
            Folders.Insert(0, Path.GetDirectoryName(full));
            return Assembly.LoadFrom(full).GetType(className, true);
        }

        private static Assembly FindAssembly(string name)
        {
            var loaded = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == name);
            if (loaded != null) return loaded;
            var folders = Folders.Concat(new[] { Environment.CurrentDirectory })
                .Concat((Environment.GetEnvironmentVariable("SSISHOST_PATH") ?? string.Empty).Split(new[] { Path.PathSeparator }, StringSplitOptions.RemoveEmptyEntries));
            var file = folders.Select(f => Path.Combine(f, name + ".dll")).FirstOrDefault(File.Exists);
            return file == null ? null : Assembly.LoadFrom(Path.GetFullPath(file));
        }

        /// <summary>Adds the package connection that a connection:&lt;Name&gt;:&lt;CreationName&gt;=&lt;connection string&gt; setting names.</summary>
        private static bool AddConnection(Package package, KeyValuePair<string, string> s)
        {
            if (!s.Key.StartsWith("connection:", StringComparison.OrdinalIgnoreCase)) return false;
            var parts = s.Key.Split(':');
            var cm = package.Connections.Add(string.Join(":", parts.Skip(2)));
            cm.Name = parts[1];
            cm.ConnectionString = s.Value;
            return true;
        }

        private static KeyValuePair<string, string> Setting(string arg)
        {
            int eq = arg.IndexOf('=');
            if (eq <= 0) throw new ArgumentException("A setting is name=value: " + arg);
            return new KeyValuePair<string, string>(arg.Substring(0, eq), arg.Substring(eq + 1));
        }

        // ---- run-task ----

        private static int RunTask(string assemblyPath, string className, string[] settings)
        {
            var type = LoadType(assemblyPath, className);
            var package = new Package();
            var host = (TaskHost)package.Executables.Add(type.AssemblyQualifiedName);
            foreach (var s in settings.Select(Setting))
            {
                if (AddConnection(package, s)) continue;
                if (s.Key.Contains("::"))
                {
                    int sep = s.Key.IndexOf("::", StringComparison.Ordinal);
                    package.Variables.Add(s.Key.Substring(sep + 2), false, s.Key.Substring(0, sep), s.Value);
                }
                else host.Properties[s.Key].SetValue(host, s.Value);
            }
            Console.WriteLine("Task " + host.Name + " (" + type.FullName + ") in package " + package.Name);
            var events = new ConsoleEvents();
            var result = package.Validate(package.Connections, package.Variables, events, null);
            Console.WriteLine("Validate: " + result);
            if (result != DTSExecResult.Success) return 1;
            result = package.Execute(package.Connections, package.Variables, events, null, null);
            Console.WriteLine("Execute: " + result + (host.ExecutionValue != null ? " (execution value " + host.ExecutionValue + ")" : string.Empty));
            foreach (Variable v in package.Variables) Console.WriteLine("  " + v.QualifiedName + " = " + v.Value);
            return result == DTSExecResult.Success ? 0 : 1;
        }

        // ---- run-connection ----

        private static int RunConnection(string assemblyPath, string className, string[] settings)
        {
            var type = LoadType(assemblyPath, className);
            var package = new Package();
            var cm = package.Connections.Add(type.AssemblyQualifiedName);
            foreach (var s in settings.Select(Setting)) cm.Properties[s.Key].SetValue(cm, s.Value);
            Console.WriteLine("Connection manager " + cm.Name + " (" + type.FullName + "): " + cm.ConnectionString);
            var result = cm.Validate(new ConsoleEvents());
            Console.WriteLine("Validate: " + result);
            if (result != DTSExecResult.Success) return 1;
            var connection = cm.AcquireConnection(null);
            Console.WriteLine("AcquireConnection: " + (connection == null ? "null" : connection.GetType().FullName));
            cm.ReleaseConnection(connection);
            return connection == null ? 1 : 0;
        }

        // ---- run-component ----

        private static int RunComponent(string assemblyPath, string className, string csvFile, string[] settings)
        {
            var type = LoadType(assemblyPath, className);
            var rows = File.ReadAllLines(csvFile).Where(l => l.Length > 0).Select(SplitCsv).ToList();
            var package = new Package();
            var pipe = new MainPipeClass { Events = new ConsoleEvents(), VariableDispenser = package.VariableDispenser };

            // The upstream output: one DT_WSTR column for each header field.
            var source = pipe.ComponentMetaDataCollection.New();
            source.Name = Path.GetFileName(csvFile);
            var sourceOutput = source.OutputCollection.New();
            sourceOutput.Name = "CSV Output";
            var csvColumns = rows[0].Select(name =>
            {
                var column = sourceOutput.OutputColumnCollection.New();
                column.Name = name;
                column.SetDataTypeProperties(DataType.DT_WSTR, 4000, 0, 0, 0);
                return column;
            }).ToList();

            var component = pipe.ComponentMetaDataCollection.New();
            component.ComponentClassID = type.AssemblyQualifiedName;
            var wrapper = component.Instantiate();
            wrapper.ProvideComponentProperties();
            if (string.IsNullOrEmpty(component.Name)) component.Name = type.Name;
            var input = component.InputCollection.Count > 0 ? component.InputCollection[0] : null;
            if (input != null)
            {
                pipe.PathCollection.New().AttachPathAndPropagateNotifications(sourceOutput, input);
                var virtualInput = input.GetVirtualInput();
                foreach (IDTSVirtualInputColumn100 column in virtualInput.VirtualInputColumnCollection)
                {
                    // A component that takes read-only columns only refuses read-write ones: then read-only.
                    try { wrapper.SetUsageType(input.ID, virtualInput, column.LineageID, DTSUsageType.UT_READWRITE); }
                    catch (Exception) { wrapper.SetUsageType(input.ID, virtualInput, column.LineageID, DTSUsageType.UT_READONLY); }
                }
            }
            foreach (var s in settings.Select(Setting))
            {
                if (s.Key.StartsWith("connection:", StringComparison.OrdinalIgnoreCase))
                {
                    // connection:<runtime connection>:<connection type or class>=<connection string>
                    var parts = s.Key.Split(new[] { ':' }, 3);
                    var cm = package.Connections.Add(string.Join(":", parts.Skip(2)));
                    cm.ConnectionString = s.Value;
                    var runtime = component.RuntimeConnectionCollection[parts[1]];
                    runtime.ConnectionManager = DtsConvert.GetExtendedInterface(cm);
                    runtime.ConnectionManagerID = cm.ID;
                    continue;
                }
                int dot = s.Key.IndexOf('.');
                if (dot < 0) { wrapper.SetComponentProperty(s.Key, s.Value); continue; }
                var properties = input.InputColumnCollection[s.Key.Substring(0, dot)].CustomPropertyCollection;
                string name = s.Key.Substring(dot + 1);
                var property = properties.Cast<IDTSCustomProperty100>().FirstOrDefault(p => p.Name == name) ?? properties.New();
                property.Name = name;
                property.Value = s.Value;
            }
            Console.WriteLine("Component " + component.Name + " (" + type.FullName + "): " + (input != null ? "input of " + csvColumns.Count + " columns, " + (rows.Count - 1) + " rows; " : string.Empty)
                              + component.OutputCollection.Count + " outputs");

            wrapper.AcquireConnections(null);
            var status = wrapper.Validate();
            if (status == DTSValidationStatus.VS_NEEDSNEWMETADATA)
            {
                wrapper.ReinitializeMetaData();
                status = wrapper.Validate();
            }
            Console.WriteLine("Validate: " + status);
            if (status != DTSValidationStatus.VS_ISVALID) return 1;

            wrapper.PreExecute();
            var asyncOutputs = component.OutputCollection.Cast<IDTSOutput100>().Where(o => o.SynchronousInputID == 0).ToList();
            var outputBuffers = asyncOutputs.Select(o => pipe.BufferManager.CreateBuffer(o.Buffer, component)).ToArray();
            if (asyncOutputs.Count > 0) wrapper.PrimeOutput(asyncOutputs.Count, asyncOutputs.Select(o => o.ID).ToArray(), outputBuffers);
            IDTSBuffer100 inputBuffer = null;
            if (input != null)
            {
                inputBuffer = pipe.BufferManager.CreateBuffer(input.Buffer, component);
                var at = csvColumns.Select(c => pipe.BufferManager.FindColumnByLineageID(input.Buffer, c.LineageID)).ToArray();
                foreach (var row in rows.Skip(1))
                {
                    int index = inputBuffer.AddRow();
                    for (int i = 0; i < at.Length && i < row.Length; i++) inputBuffer.SetValue(index, at[i], row[i]);
                }
                inputBuffer.SetEndOfRowset();
                wrapper.ProcessInput(input.ID, inputBuffer);
            }
            wrapper.PostExecute();
            wrapper.ReleaseConnections();
            wrapper.Cleanup();

            if (inputBuffer != null) PrintRows(pipe, component, inputBuffer, null);
            for (int i = 0; i < asyncOutputs.Count; i++) PrintRows(pipe, component, outputBuffers[i], asyncOutputs[i].Name);
            return 0;
        }

        /// <summary>A CSV line's fields; quotes may hold commas and doubled quotes; an empty unquoted field is NULL.</summary>
        private static string[] SplitCsv(string line)
        {
            var fields = new List<string>();
            var field = new StringBuilder();
            bool quoted = false, wasQuoted = false;
            for (int i = 0; i < line.Length; i++)
            {
                char c = line[i];
                if (quoted && c == '"' && i + 1 < line.Length && line[i + 1] == '"') { field.Append('"'); i++; }
                else if (c == '"') { quoted = !quoted; wasQuoted = true; }
                else if (c == ',' && !quoted) { fields.Add(field.Length == 0 && !wasQuoted ? null : field.ToString()); field.Clear(); wasQuoted = false; }
                else field.Append(c);
            }
            fields.Add(field.Length == 0 && !wasQuoted ? null : field.ToString());
            return fields.ToArray();
        }

        /// <summary>Prints a buffer's rows, each under the output it was directed to (or under the given output).</summary>
        private static void PrintRows(MainPipeClass pipe, IDTSComponentMetaData100 component, IDTSBuffer100 buffer, string outputName)
        {
            var names = Enumerable.Range(0, buffer.ColumnCount).Select(c => ((IDTSObject100)pipe.GetObjectByID(buffer.GetColumnInfo(c).lLineageID)).Name);
            Console.WriteLine("Rows (" + string.Join(" | ", names) + "):");
            for (int r = 0; r < buffer.RowCount; r++)
            {
                var output = outputName ?? component.OutputCollection.FindObjectByID(buffer.GetRowOutput(r))?.Name ?? "not directed";
                var values = Enumerable.Range(0, buffer.ColumnCount).Select(c => buffer.GetValue(r, c) is object v ? Convert.ToString(v) : "NULL");
                Console.WriteLine("  [" + output + "] " + string.Join(" | ", values));
            }
        }

        // ---- open-editor ----

        private static int OpenEditor(string uiTypeName, string assemblyPath, string className, string[] args)
        {
            Type target = assemblyPath != null ? LoadType(assemblyPath, className) : null;
            int comma = uiTypeName.IndexOf(',');
            if (comma < 0) throw new ArgumentException("The UITypeName names no assembly: " + uiTypeName);
            string assemblyName = new AssemblyName(uiTypeName.Substring(comma + 1).Trim()).Name;
            var uiAssembly = FindAssembly(assemblyName)
                             ?? throw new FileNotFoundException("The editor assembly " + assemblyName + ".dll is in none of: " + string.Join(", ", Folders.Concat(new[] { Environment.CurrentDirectory })) + " (SSISHOST_PATH adds folders).");
            var editor = Activator.CreateInstance(uiAssembly.GetType(uiTypeName.Substring(0, comma).Trim(), true));
            if (target == null && !(editor is IDtsComponentUI)) throw new ArgumentException("This editor needs the assembly path and class of what it edits.");

            var package = new Package();
            var services = new Services(package);
            var steps = args.Where(a => a.StartsWith("@")).Select(a => a.Substring(1)).ToList();
            var settings = args.Where(a => !a.StartsWith("@")).Select(Setting).Where(s => !AddConnection(package, s)).ToList();
            var columns = settings.Where(s => s.Key.StartsWith("column:")).ToList();
            settings = settings.Except(columns).ToList();
            System.Windows.Forms.Application.Idle += ReportOpenForms;
            using (steps.Count > 0 ? PlayUser(steps) : null)
            switch (editor)
            {
                case IDtsTaskUI taskUI:
                    var host = (TaskHost)package.Executables.Add(target.AssemblyQualifiedName);
                    foreach (var s in settings)
                        host.Properties[s.Key].SetValue(host, s.Value.StartsWith("connection:") ? package.Connections[s.Value.Substring(11)].ID : s.Value);
                    taskUI.Initialize(host, services);
                    var view = taskUI.GetView();
                    var form = view as Form ?? new Form { Text = uiTypeName, Controls = { view } };
                    Console.WriteLine("Editor closed: " + form.ShowDialog());
                    var taskProperties = host.InnerObject.GetType().GetProperties().Select(p => p.Name).ToList();
                    foreach (DtsProperty p in host.Properties) if (taskProperties.Contains(p.Name)) Console.WriteLine("  " + p.Name + " = " + p.GetValue(host));
                    return 0;
                case IDtsComponentUI componentUI:
                    // The data flow task that holds the component; the designer hands its editor over as a service.
                    services.DataFlow = (TaskHost)package.Executables.Add("STOCK:PipelineTask");
                    var pipe = (MainPipeClass)services.DataFlow.InnerObject;
                    pipe.Events = new ConsoleEvents();
                    pipe.VariableDispenser = package.VariableDispenser;
                    var component = pipe.ComponentMetaDataCollection.New();
                    if (target != null)
                    {
                        component.ComponentClassID = target.AssemblyQualifiedName;
                        var wrapper = component.Instantiate();
                        wrapper.ProvideComponentProperties();
                        component.Name = target.Name;
                        if (columns.Count > 0)
                        {
                            // The upstream output: one column of the given data type for each column: setting.
                            var source = pipe.ComponentMetaDataCollection.New();
                            source.Name = "Upstream";
                            var output = source.OutputCollection.New();
                            output.Name = "Upstream Output";
                            foreach (var c in columns)
                            {
                                var column = output.OutputColumnCollection.New();
                                column.Name = c.Key.Substring("column:".Length);
                                var type = (DataType)Enum.Parse(typeof(DataType), c.Value);
                                column.SetDataTypeProperties(type, type == DataType.DT_WSTR || type == DataType.DT_STR ? 4000 : 0, 0, 0, type == DataType.DT_STR ? 1252 : 0);
                            }
                            pipe.PathCollection.New().AttachPathAndPropagateNotifications(output, component.InputCollection[0]);
                        }
                        foreach (var s in settings) wrapper.SetComponentProperty(s.Key, s.Value);
                    }
                    componentUI.Initialize(component, services);
                    Console.WriteLine("Editor closed: " + componentUI.Edit(null, package.Variables, package.Connections));
                    foreach (IDTSCustomProperty100 p in component.CustomPropertyCollection) Console.WriteLine("  " + p.Name + " = " + p.Value);
                    foreach (IDTSOutput100 o in component.OutputCollection)
                        Console.WriteLine("  " + o.Name + ": " + string.Join(", ", o.OutputColumnCollection.Cast<IDTSOutputColumn100>().Select(c => c.Name + " " + c.DataType)));
                    return 0;
                case IDtsConnectionManagerUI connectionUI:
                    var cm = package.Connections.Add(target.AssemblyQualifiedName);
                    foreach (var s in settings) cm.Properties[s.Key].SetValue(cm, s.Value);
                    connectionUI.Initialize(cm, services);
                    Console.WriteLine("Editor closed: " + connectionUI.New(null, package.Connections, null));
                    Console.WriteLine("  ConnectionString = " + cm.ConnectionString);
                    return 0;
                default:
                    throw new ArgumentException(editor.GetType().FullName + " is no IDtsTaskUI, IDtsComponentUI or IDtsConnectionManagerUI.");
            }
        }

        private static void ReportOpenForms(object sender, EventArgs e)
        {
            if (System.Windows.Forms.Application.OpenForms.Count == 0) return;
            System.Windows.Forms.Application.Idle -= ReportOpenForms;
            foreach (Form f in System.Windows.Forms.Application.OpenForms) Console.WriteLine("Editor open: " + f.GetType().FullName + " \"" + f.Text + "\"");
        }

        /// <summary>
        /// Plays the user on the editor, the first form that opens: prints and closes any other box (a message, an error),
        /// then sets the controls' texts and clicks the buttons the steps name, in order; closes the editor if the steps left it open.
        /// </summary>
        private static IDisposable PlayUser(List<string> steps)
        {
            Form editor = null;
            int ticks = 0, acted = -1;
            var timer = new System.Windows.Forms.Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                ticks++;
                bool boxOpen = false;
                foreach (Form f in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
                {
                    // A form that was shown and hidden before the dialog (a loading window) is not the editor.
                    if (editor == null) { if (f.Visible && f.Modal) editor = f; else continue; }
                    else if (f != editor && f.Visible)
                    {
                        // Mono draws a message box's text: it holds it in a field of its own.
                        var message = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(f);
                        Console.WriteLine("Box \"" + f.Text + "\": " + (message ?? TextOf(f)));
                        f.Close();
                        boxOpen = true;
                    }
                }
                if (editor == null || boxOpen) return;
                if (acted < 0)
                {
                    acted = ticks;
                    editor.BeginInvoke(new MethodInvoker(() => Act(editor, steps)));
                }
                else if (ticks - acted > 25 && editor.Visible)
                {
                    Console.WriteLine("Editor left open: closed");
                    editor.Close();
                }
            };
            timer.Start();
            return timer;
        }

        private static void Act(Form editor, List<string> steps)
        {
            foreach (var step in steps)
            {
                int eq = step.IndexOf('=');
                string name = eq < 0 ? step : step.Substring(0, eq);
                var control = editor.Controls.Find(name, true).FirstOrDefault();
                if (control == null) { Console.WriteLine("No control " + name); return; }
                if (eq >= 0) control.Text = step.Substring(eq + 1);
                else if (control is IButtonControl button) button.PerformClick();
                Console.WriteLine((eq < 0 ? "Clicked " : "Set ") + name + (eq < 0 ? string.Empty : " = " + control.Text));
            }
        }

        private static string TextOf(Control control) =>
            string.Join(" ", new[] { control is Form ? null : control.Text }.Concat(control.Controls.Cast<Control>().Select(TextOf)).Where(t => !string.IsNullOrWhiteSpace(t)));

        /// <summary>The designer services the editors ask for: connections and variables of the package.</summary>
        private sealed class Services : IServiceProvider
        {
            private readonly Dictionary<Type, object> _services;
            public Services(Package package)
            {
                _services = new Dictionary<Type, object>
                {
                    { typeof(IDtsConnectionService), new DtsConnectionService(package.Connections) },
                    { typeof(IDtsVariableService), new DtsVariableService() },
                };
            }
            public TaskHost DataFlow { get; set; }
            public object GetService(Type serviceType) =>
                serviceType == typeof(Microsoft.SqlServer.Dts.Design.IDtsPipelineEnvironmentService) && DataFlow != null ? new PipelineEnvironment { PipelineTaskHost = DataFlow }
                : _services.TryGetValue(serviceType, out var s) ? s : null;
        }

        private sealed class PipelineEnvironment : Microsoft.SqlServer.Dts.Design.IDtsPipelineEnvironmentService
        {
            public TaskHost PipelineTaskHost { get; set; }
        }
    }

    /// <summary>Prints what the package's tasks and the data flow's components report.</summary>
    internal sealed class ConsoleEvents : IDTSEvents, IDTSComponentEvents100, IDTSInfoEvents
    {
        private static void Print(string kind, string subComponent, string description) => Console.WriteLine("[" + kind + "] " + subComponent + ": " + description);

        public bool OnError(DtsObject source, int errorCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError)
        {
            Print("Error", subComponent, description);
            return false;
        }
        public void OnWarning(DtsObject source, int warningCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError) => Print("Warning", subComponent, description);
        public void OnInformation(DtsObject source, int informationCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError, ref bool fireAgain) => Print("Information", subComponent, description);
        public void OnProgress(TaskHost taskHost, string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool fireAgain) => Print("Progress " + percentComplete + "%", subComponent, progressDescription);
        public void OnTaskFailed(TaskHost taskHost) => Console.WriteLine("[Task failed] " + taskHost.Name);
        public void OnCustomEvent(TaskHost taskHost, string eventName, string eventText, ref object[] arguments, string subComponent, ref bool fireAgain) => Print("Custom " + eventName, subComponent, eventText);
        public void OnPreValidate(Executable exec, ref bool fireAgain) { }
        public void OnPostValidate(Executable exec, ref bool fireAgain) { }
        public void OnPreExecute(Executable exec, ref bool fireAgain) { }
        public void OnPostExecute(Executable exec, ref bool fireAgain) { }
        public bool OnQueryCancel() => false;
        public void OnExecutionStatusChanged(Executable exec, DTSExecStatus newStatus, ref bool fireAgain) { }
        public void OnVariableValueChanged(DtsContainer DtsContainer, Variable variable, ref bool fireAgain) { }
        public void OnBreakpointHit(IDTSBreakpointSite breakpointSite, BreakpointTarget breakpointTarget) { }

        public void FireError(int errorCode, string subComponent, string description, string helpFile, int helpContext, out bool pbCancel)
        {
            Print("Error", subComponent, description);
            pbCancel = false;
        }
        bool IDTSInfoEvents.FireError(int errorCode, string subComponent, string description, string helpFile, int helpContext)
        {
            Print("Error", subComponent, description);
            return false;
        }
        public void FireWarning(int warningCode, string subComponent, string description, string helpFile, int helpContext) => Print("Warning", subComponent, description);
        public void FireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool pbFireAgain) => Print("Information", subComponent, description);
        public void FireProgress(string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool pbFireAgain) => Print("Progress " + percentComplete + "%", subComponent, progressDescription);
        public void FireCustomEvent(string eventName, string eventText, ref object[] arguments, string subComponent, ref bool pbFireAgain) => Print("Custom " + eventName, subComponent, eventText);
    }
}
