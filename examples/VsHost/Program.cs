// VsHost: does Visual Studio's part, and no more, for the product's packages. It loads a package by path and
// type name, sites it with a service provider (IVsPackage.SetSite, which runs the package's Initialize), finds a
// command by its command set and id in the package's menu command service, invokes it and prints what the
// command asked of the host (services, browser and DTE calls). Visual Studio itself is not rebuilt: the
// services it would offer are recording stand-ins. The licence checks in the packages stay in force.
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.Shell.Interop;
using IOleServiceProvider = Microsoft.VisualStudio.OLE.Interop.IServiceProvider;

namespace VsHost
{
    public static class Program
    {
        private const string Usage =
            "VsHost <package assembly path> <package class> <command set guid> <command id (decimal or 0x hex)>";

        public static int Main(string[] args)
        {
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
    }

    /// <summary>
    /// The host: its service provider, the package it sites and the record of what was asked of it.
    /// </summary>
    public sealed class Host : IOleServiceProvider
    {
        private const int S_OK = 0;
        private const int E_NOINTERFACE = unchecked((int)0x80004002);

        private readonly TextWriter _out;
        private readonly Dictionary<Guid, object> _services = new Dictionary<Guid, object>();

        public Host(TextWriter output)
        {
            _out = output;
            // The services the packages' commands and Initialize ask for: the document opener
            // (VsShellUtilities.OpenBrowser) and the automation model (DTE: ItemOperations.Navigate).
            _services[typeof(SVsUIShellOpenDocument).GUID] = RecordingProxy.Create(typeof(IVsUIShellOpenDocument), "SVsUIShellOpenDocument", this);
            _services[typeof(SVsUIShell).GUID] = RecordingProxy.Create(typeof(IVsUIShell), "SVsUIShell", this);
            _services[typeof(EnvDTE.DTE).GUID] = RecordingProxy.Create(typeof(EnvDTE.DTE), "DTE", this);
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
            Package package;
            try
            {
                var assembly = Assembly.LoadFrom(Path.GetFullPath(assemblyPath));
                var type = assembly.GetType(packageClass, true);
                _out.WriteLine("Loaded package {0} from {1}", type.FullName, assembly.Location);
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
    internal sealed class RecordingProxy : RealProxy
    {
        private readonly string _name;
        private readonly Host _host;

        private RecordingProxy(Type type, string name, Host host) : base(type)
        {
            _name = name;
            _host = host;
        }

        public static object Create(Type type, string name, Host host)
        {
            return new RecordingProxy(type, name, host).GetTransparentProxy();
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
