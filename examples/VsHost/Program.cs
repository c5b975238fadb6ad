// VsHost: does Visual Studio's part, and no more, for the product's packages. It loads a package by path and
// type name, sites it with a service provider (IVsPackage.SetSite, which runs the package's Initialize), finds a
// command by its command set and id in the package's menu command service, invokes it and prints what the
// command asked of the host (services, browser and DTE calls). Visual Studio itself is not rebuilt: the
// services it would offer are recording stand-ins. Its automation model holds one C# project, whose solution finds
// item templates in the package's template folder and runs a template's wizard when an item is added from it; its
// per-user configuration hive is built afresh for the run, and what the package's programs register there is
// printed at the end. The licence checks in the packages stay in force.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Xml.Linq;
using EnvDTE;
using EnvDTE80;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.Shell.Interop;
using Microsoft.VisualStudio.TemplateWizard;
using Microsoft.Win32;
using IOleServiceProvider = Microsoft.VisualStudio.OLE.Interop.IServiceProvider;

namespace VsHost
{
    public static class Program
    {
        private const string Usage =
            "VsHost <package assembly path> <package class> <command set guid> <command id (decimal or 0x hex)>\n" +
            "VsHost --elements <path of GarbeNix.LegiTest.Core.dll in the package's folder>";

        public static int Main(string[] args)
        {
            if (args.Length == 2 && args[0] == "--elements")
            {
                return ListElements(args[1]);
            }
            if (args.Length != 4)
            {
                Console.Error.WriteLine(Usage);
                return 1;
            }
            var host = new Host(Console.Out);
            return host.Run(args[0], args[1], new Guid(args[2]), ParseId(args[3])) ? 0 : 2;
        }

        private static int ParseId(string text)
        {
            return text.StartsWith("0x", StringComparison.OrdinalIgnoreCase)
                ? int.Parse(text.Substring(2), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
                : int.Parse(text, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// The LegiTest package's toolbox and designer list what Core's ElementManager composed from the assemblies
        /// beside it, behind the package's licence check; this runs the same ElementManager from the package's
        /// folder and prints its test steps, assertions, assets and test suite wizards by category.
        /// </summary>
        private static int ListElements(string coreAssemblyPath)
        {
            var core = Assembly.LoadFrom(Path.GetFullPath(coreAssemblyPath));
            var manager = core.GetType("GarbeNix.LegiTest.Core.Composition.ElementManager", true);
            Console.WriteLine("ElementManager of {0}", core.Location);
            foreach (var list in new[] { "TestSteps", "Assertions", "Assets", "TestSuiteWizards" })
            {
                var elements = ((IEnumerable)manager.GetProperty(list).GetValue(null)).Cast<object>()
                    .Select(x => string.Format(CultureInfo.InvariantCulture, "[{0}] {1}", Get(Get(x, "TestCategory"), "Name"), Get(x, "Name")))
                    .OrderBy(x => x, StringComparer.Ordinal)
                    .ToList();
                Console.WriteLine("{0} ({1}):", list, elements.Count);
                elements.ForEach(x => Console.WriteLine("  " + x));
            }
            return 0;
        }

        private static object Get(object item, string property)
        {
            return item.GetType().GetProperty(property).GetValue(item);
        }
    }

    /// <summary>
    /// The host: its service provider, the package it sites and the record of what was asked of it.
    /// </summary>
    public sealed class Host : IOleServiceProvider
    {
        private const int S_OK = 0;
        private const int E_NOINTERFACE = unchecked((int)0x80004002);

        // The host plays Visual Studio 2013 (12.0), the oldest version the packages know; its automation model
        // reports that version and its per-user configuration hive carries it in its name.
        private const string VisualStudioVersion = "12.0";
        private const string ConfigurationHive = @"Software\Microsoft\VisualStudio\" + VisualStudioVersion + "_Config";
        private const string CSharpProjectType = "{FAE04EC1-301F-11D3-BF4B-00C04F79EFBC}";

        private readonly TextWriter _out;
        private readonly Dictionary<Guid, object> _services = new Dictionary<Guid, object>();
        private readonly List<object> _projectItems = new List<object>();
        private readonly string _projectFile = Path.Combine(Path.GetTempPath(), "VsHostProject", "VsHostProject.csproj");
        private readonly object _dte;
        private readonly object _project;
        private string _templateFolder;

        public Host(TextWriter output)
        {
            _out = output;
            // The automation model (DTE: ItemOperations.Navigate, Version) with its solution, which holds one C#
            // project selected in Solution Explorer; the solution finds item templates and the project adds items
            // from them, running the template's wizard.
            var projectItems = RecordingProxy.Create(typeof(ProjectItems), "ProjectItems", this, new Dictionary<string, Func<object[], object>>
            {
                { "GetEnumerator", args => _projectItems.GetEnumerator() },
                { "AddFromTemplate", args => AddFromTemplate((string)args[0], (string)args[1]) }
            });
            _project = RecordingProxy.Create(typeof(Project), "Project", this, new Dictionary<string, Func<object[], object>>
            {
                { "FullName", args => _projectFile },
                { "FileName", args => _projectFile },
                { "ProjectItems", args => projectItems }
            });
            var solution = RecordingProxy.Create(typeof(Solution2), "Solution", this, new Dictionary<string, Func<object[], object>>
            {
                { "GetProjectItemTemplate", args => FindItemTemplate((string)args[0]) }
            }, typeof(Solution));
            _dte = RecordingProxy.Create(typeof(DTE), "DTE", this, new Dictionary<string, Func<object[], object>>
            {
                { "Version", args => VisualStudioVersion },
                { "ActiveSolutionProjects", args => new object[] { _project } },
                { "Solution", args => solution }
            });
            // The services the packages' commands and Initialize ask for: the document opener
            // (VsShellUtilities.OpenBrowser) and the automation model.
            _services[typeof(SVsUIShellOpenDocument).GUID] = RecordingProxy.Create(typeof(IVsUIShellOpenDocument), "SVsUIShellOpenDocument", this);
            _services[typeof(SVsUIShell).GUID] = RecordingProxy.Create(typeof(IVsUIShell), "SVsUIShell", this);
            _services[typeof(DTE).GUID] = _dte;
            // The editor registry (Package.RegisterEditorFactory) and the activity log, which the
            // SDK writes to while it sites a package.
            _services[typeof(SVsRegisterEditors).GUID] = RecordingProxy.Create(typeof(IVsRegisterEditors), "SVsRegisterEditors", this);
            _services[typeof(SVsActivityLog).GUID] = RecordingProxy.Create(typeof(IVsActivityLog), "SVsActivityLog", this);
        }

        /// <summary>Each call a package made on a host service, as "Service.Member(arguments)".</summary>
        public List<string> Calls { get; } = new List<string>();

        internal void Record(string call)
        {
            Calls.Add(call);
            _out.WriteLine("  host call: " + call);
            if (call.Contains(".OpenStandardPreviewer(") || call.Contains(".Navigate("))
            {
                _out.WriteLine("  => the package asked the host to open a web page");
            }
        }

        public bool Run(string assemblyPath, string packageClass, Guid commandSet, int commandId)
        {
            BuildConfigurationHive();
            try
            {
                return RunCommand(assemblyPath, packageClass, commandSet, commandId);
            }
            finally
            {
                ReportConfigurationHive();
            }
        }

        private bool RunCommand(string assemblyPath, string packageClass, Guid commandSet, int commandId)
        {
            Package package;
            try
            {
                var assembly = Assembly.LoadFrom(Path.GetFullPath(assemblyPath));
                var type = assembly.GetType(packageClass, true);
                _out.WriteLine("Loaded package {0} from {1}", type.FullName, assembly.Location);
                // Item templates are found in the folder that the package's editor registration names beside it.
                var editorExtension = type.GetCustomAttributes(typeof(ProvideEditorExtensionAttribute), false).Cast<ProvideEditorExtensionAttribute>().FirstOrDefault();
                if (editorExtension != null && !string.IsNullOrEmpty(editorExtension.TemplateDir))
                {
                    _templateFolder = Path.Combine(Path.GetDirectoryName(assembly.Location), editorExtension.TemplateDir);
                }
                // Visual Studio names its main thread the UI thread when it starts; the SDK asks
                // WPF's Application for it otherwise, which Mono does not have.
                typeof(ThreadHelper).GetMethod("SetUIThread", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, null);
                package = (Package)Activator.CreateInstance(type);
                _out.WriteLine("Siting the package (IVsPackage.SetSite runs its Initialize)...");
                var hr = ((IVsPackage)package).SetSite(this);
                _out.WriteLine("SetSite returned 0x{0:X8}", hr);
            }
            catch (Exception exc)
            {
                Report("Loading or siting the package", exc);
                return false;
            }

            var commands = ((System.IServiceProvider)package).GetService(typeof(IMenuCommandService)) as MenuCommandService;
            if (commands == null)
            {
                _out.WriteLine("The package offers no menu command service.");
                return false;
            }
            var command = commands.FindCommand(new CommandID(commandSet, commandId));
            if (command == null)
            {
                _out.WriteLine("No command {0} 0x{1:X4} is registered.", commandSet, commandId);
                return false;
            }
            _out.WriteLine("Invoking command {0} 0x{1:X4} ({2})", commandSet, commandId, command.GetType().Name);
            try
            {
                // Visual Studio queries the status before it runs a command; OleStatus raises
                // BeforeQueryStatus for an OleMenuCommand.
                var status = command.OleStatus;
                _out.WriteLine("  status: visible={0} enabled={1}", command.Visible, command.Enabled);
                command.Invoke();
                _out.WriteLine("The command returned; it made {0} host call(s).", Calls.Count);
                return true;
            }
            catch (Exception exc)
            {
                Report("The command", exc);
                return false;
            }
        }

        /// <summary>
        /// Visual Studio builds its per-user configuration hive afresh from the installed packages when it starts.
        /// </summary>
        private static void BuildConfigurationHive()
        {
            Registry.CurrentUser.DeleteSubKeyTree(ConfigurationHive, false);
            Registry.CurrentUser.CreateSubKey(ConfigurationHive + @"\CLSID").Close();
            Registry.CurrentUser.CreateSubKey(ConfigurationHive + @"\Generators\" + CSharpProjectType).Close();
        }

        /// <summary>
        /// Prints what the package's programs wrote into the configuration hive. Visual Studio outlives the programs
        /// a package starts; the host, which ends after one command, first waits (up to ten seconds) for them.
        /// </summary>
        private void ReportConfigurationHive()
        {
            var self = System.Diagnostics.Process.GetCurrentProcess().Id.ToString(CultureInfo.InvariantCulture);
            for (var i = 0; i < 100 && HasRunningChild(self); i++)
            {
                System.Threading.Thread.Sleep(100);
            }
            using (var hive = Registry.CurrentUser.OpenSubKey(ConfigurationHive))
            {
                if (hive != null)
                {
                    ReportKey(hive, string.Empty);
                }
            }
        }

        private void ReportKey(RegistryKey key, string path)
        {
            var values = key.GetValueNames().Select(x => string.Format(CultureInfo.InvariantCulture, "{0}={1}", x.Length == 0 ? "(default)" : x, key.GetValue(x))).ToList();
            if (values.Count > 0)
            {
                _out.WriteLine("  registered: HKCU\\{0}\\{1}: {2}", ConfigurationHive, path, string.Join(", ", values));
            }
            foreach (var name in key.GetSubKeyNames())
            {
                using (var subKey = key.OpenSubKey(name))
                {
                    ReportKey(subKey, path.Length == 0 ? name : path + "\\" + name);
                }
            }
        }

        /// <summary>Whether a process started by the given one still runs (Linux: /proc/[pid]/stat).</summary>
        private static bool HasRunningChild(string parentId)
        {
            if (!Directory.Exists("/proc"))
            {
                return false;
            }
            foreach (var folder in Directory.GetDirectories("/proc"))
            {
                string stat;
                try
                {
                    stat = File.ReadAllText(Path.Combine(folder, "stat"));
                }
                catch (IOException)
                {
                    continue;
                }
                catch (UnauthorizedAccessException)
                {
                    continue;
                }
                // After the program name in brackets come the state and the parent's id; an ended child (Z) is done.
                var fields = stat.Substring(stat.LastIndexOf(')') + 2).Split(' ');
                if (fields[1] == parentId && fields[0] != "Z")
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Solution2.GetProjectItemTemplate: the template of that name in the package's template folder, or an empty
        /// string when there is none.
        /// </summary>
        private string FindItemTemplate(string templateName)
        {
            var path = _templateFolder == null ? null : Path.Combine(_templateFolder, templateName);
            return path != null && File.Exists(path) ? path : string.Empty;
        }

        /// <summary>
        /// ProjectItems.AddFromTemplate: reads the .vstemplate in the template's zip file, starts the wizard that it
        /// names, and for each item that the wizard lets through writes the file into the project's folder, adds
        /// the item and tells the wizard; then it tells the wizard that the run has finished.
        /// </summary>
        private object AddFromTemplate(string templatePath, string name)
        {
            XNamespace ns = "http://schemas.microsoft.com/developer/vstemplate/2005";
            var folder = Path.GetDirectoryName(_projectFile);
            Directory.CreateDirectory(folder);
            var replacements = new Dictionary<string, string>
            {
                { "$rootname$", name },
                { "$fileinputname$", Path.GetFileNameWithoutExtension(name) },
                { "$safeitemname$", Path.GetFileNameWithoutExtension(name) }
            };
            object added = null;
            using (var zip = ZipFile.OpenRead(templatePath))
            {
                var template = XDocument.Load(zip.Entries.First(x => x.Name.EndsWith(".vstemplate", StringComparison.OrdinalIgnoreCase)).Open()).Root;
                var extension = template.Element(ns + "WizardExtension");
                var wizardType = Type.GetType(extension.Element(ns + "FullClassName").Value + ", " + extension.Element(ns + "Assembly").Value, true);
                _out.WriteLine("  template {0}: wizard {1}", Path.GetFileName(templatePath), wizardType.FullName);
                var wizard = (IWizard)Activator.CreateInstance(wizardType);
                _out.WriteLine("  wizard call: {0}.RunStarted(DTE, {1}, AsNewItem)", wizardType.Name, string.Join(" ", replacements));
                wizard.RunStarted(_dte, replacements, WizardRunKind.AsNewItem, new object[] { templatePath });
                foreach (var item in template.Element(ns + "TemplateContent").Elements(ns + "ProjectItem"))
                {
                    var target = (string)item.Attribute("TargetFileName");
                    var path = Path.Combine(folder, target == null ? name : Replace(target, replacements));
                    _out.WriteLine("  wizard call: {0}.ShouldAddProjectItem({1})", wizardType.Name, path);
                    if (!wizard.ShouldAddProjectItem(path))
                    {
                        continue;
                    }
                    using (var reader = new StreamReader(zip.GetEntry(item.Value).Open()))
                    {
                        var content = reader.ReadToEnd();
                        File.WriteAllText(path, (string)item.Attribute("ReplaceParameters") == "true" ? Replace(content, replacements) : content);
                    }
                    added = RecordingProxy.Create(typeof(ProjectItem), "ProjectItem", this, new Dictionary<string, Func<object[], object>>
                    {
                        { "Name", args => Path.GetFileName(path) },
                        { "FileCount", args => (short)1 },
                        { "FileNames", args => path },
                        { "ContainingProject", args => _project }
                    });
                    _projectItems.Add(added);
                    _out.WriteLine("  wizard call: {0}.ProjectItemFinishedGenerating({1})", wizardType.Name, Path.GetFileName(path));
                    wizard.ProjectItemFinishedGenerating((ProjectItem)added);
                }
                _out.WriteLine("  wizard call: {0}.RunFinished()", wizardType.Name);
                wizard.RunFinished();
            }
            return added;
        }

        private static string Replace(string text, Dictionary<string, string> replacements)
        {
            return replacements.Aggregate(text, (current, x) => current.Replace(x.Key, x.Value));
        }

        private void Report(string step, Exception exc)
        {
            var inner = exc is TargetInvocationException && exc.InnerException != null ? exc.InnerException : exc;
            _out.WriteLine("{0} stopped: {1}: {2}", step, inner.GetType().FullName, inner.Message);
            _out.WriteLine(inner.StackTrace);
        }

        private static string ServiceName(Guid guid)
        {
            // The service types of the SDK's interop assembly carry the service's GUID.
            foreach (var type in typeof(SVsShell).Assembly.GetExportedTypes())
            {
                if (type.IsInterface && type.GUID == guid)
                {
                    return type.Name;
                }
            }
            return guid.ToString();
        }

        int IOleServiceProvider.QueryService(ref Guid guidService, ref Guid riid, out IntPtr ppvObject)
        {
            object service;
            if (_services.TryGetValue(guidService, out service))
            {
                _out.WriteLine("  service asked: {0} (offered)", ServiceName(guidService));
                ppvObject = Marshal.GetIUnknownForObject(service);
                return S_OK;
            }
            _out.WriteLine("  service asked: {0} (not offered)", ServiceName(guidService));
            ppvObject = IntPtr.Zero;
            return E_NOINTERFACE;
        }
    }

    /// <summary>
    /// A host service of the given interface that records each call; interface-typed results are
    /// recording services too, strings are empty and other results are their defaults.
    /// </summary>
    internal sealed class RecordingProxy : RealProxy, IRemotingTypeInfo
    {
        private readonly string _name;
        private readonly Host _host;
        private readonly IDictionary<string, Func<object[], object>> _answers;
        private readonly Type[] _types;

        private RecordingProxy(Type type, string name, Host host, IDictionary<string, Func<object[], object>> answers, Type[] alsoTypes) : base(type)
        {
            _name = name;
            _host = host;
            _answers = answers ?? new Dictionary<string, Func<object[], object>>();
            _types = new[] { type }.Concat(alsoTypes).ToArray();
            TypeName = type.FullName;
        }

        public static object Create(Type type, string name, Host host)
        {
            return Create(type, name, host, null);
        }

        /// <summary>
        /// A recording service whose members named in <paramref name="answers"/> answer with what those give, and
        /// which also passes as each of <paramref name="alsoTypes"/> (as the automation model's Solution is also a
        /// Solution2).
        /// </summary>
        public static object Create(Type type, string name, Host host, IDictionary<string, Func<object[], object>> answers, params Type[] alsoTypes)
        {
            return new RecordingProxy(type, name, host, answers, alsoTypes).GetTransparentProxy();
        }

        public string TypeName { get; set; }

        public bool CanCastTo(Type fromType, object o)
        {
            return _types.Any(fromType.IsAssignableFrom);
        }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            var method = (MethodInfo)call.MethodBase;
            var args = new List<string>();
            for (var i = 0; i < call.InArgCount; i++)
            {
                args.Add(Convert.ToString(call.GetInArg(i), CultureInfo.InvariantCulture));
            }
            var member = method.Name.StartsWith("get_", StringComparison.Ordinal) ? method.Name.Substring(4) : method.Name;
            _host.Record(string.Format(CultureInfo.InvariantCulture, "{0}.{1}({2})", _name, member, string.Join(", ", args)));
            Func<object[], object> answer;
            if (_answers.TryGetValue(member, out answer))
            {
                return new ReturnMessage(answer(call.InArgs), null, 0, call.LogicalCallContext, call);
            }

            var parameters = method.GetParameters();
            var outArgs = new object[parameters.Length];
            for (var i = 0; i < parameters.Length; i++)
            {
                outArgs[i] = parameters[i].ParameterType.IsByRef ? Default(parameters[i].ParameterType.GetElementType(), member) : call.Args[i];
            }
            return new ReturnMessage(Default(method.ReturnType, _name + "." + member), outArgs, outArgs.Length, call.LogicalCallContext, call);
        }

        private object Default(Type type, string name)
        {
            if (type == typeof(void))
            {
                return null;
            }
            if (type == typeof(string))
            {
                return string.Empty;
            }
            if (type.IsInterface && type.IsImport)
            {
                return Create(type, name, _host);
            }
            return type.IsValueType ? Activator.CreateInstance(type) : null;
        }
    }
}
