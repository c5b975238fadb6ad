/*
 * Resolves SQL Server 2017 tool assemblies that the runtime cannot find by itself, through a
 * handler on the current app domain's AssemblyResolve event. A static table maps assembly simple
 * names to DLL file names. The resolver loads each matched file from the SQL Server 140
 * ManagementStudio folder, which it finds through the 32-bit registry view. Initialize must run
 * before any mapped assembly is first needed. Calling it also triggers the static constructor, so
 * the table is filled before the handler can fire.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.Win32;
using GarbeNix.CarbonFramework.Providers;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Management.IntegrationServices;

namespace GarbeNix.Common.Providers.Ssis2017
{
    internal sealed class DependencyManager
    {
        /// <summary>
        /// Keys are assembly simple names and values are the DLL file names looked for on disk;
        /// both lookup paths below search this table.
        /// </summary>
        [Localizable(false)]
        private static readonly Dictionary<string, string> Assemblies;

        [Localizable(false)]
        static DependencyManager()
        {
            Assemblies = new Dictionary<string, string>
                {
                    { "Microsoft.AnalysisServices.Project", "Microsoft.AnalysisServices.Project.dll" },
                    { "Microsoft.DataTransformationServices.VsIntegration", "Microsoft.DataTransformationServices.VsIntegration.dll" },
                    { "Microsoft.DataWarehouse.VsIntegration", "Microsoft.DataWarehouse.VsIntegration.dll" },
                    { "Microsoft.SqlServer.IntegrationServices.Graph", "Microsoft.SqlServer.IntegrationServices.Graph.dll" }
                };

            // Constructing a Package and an IntegrationServices object makes the runtime load
            // their assemblies when this class is first used, before the handler is attached; the
            // finally disposes the package even if the second construction throws.
            Package package = null;
            try
            {
                package = new Package();
                var application = new IntegrationServices();
            }
            finally
            {
                if (package != null)
                    package.Dispose();
            }
        }

        public static void Initialize()
        {
            AppDomain.CurrentDomain.AssemblyResolve += ResolveEventHandler;
        }

        private static Assembly ResolveEventHandler(object sender, ResolveEventArgs args)
        {
            // Appending a comma to the key ties it to the simple name inside a full display name,
            // so "Microsoft.DataWarehouse.VsIntegration, Version=..., Culture=..." maps to
            // Microsoft.DataWarehouse.VsIntegration.dll; with no match, FirstOrDefault yields a
            // default pair whose Value is null.
            var assemblyFileName = Assemblies.FirstOrDefault(item => args.Name.StartsWith(item.Key + ",", StringComparison.OrdinalIgnoreCase)).Value;
            try
            {
                if (string.IsNullOrEmpty(assemblyFileName))
                {
                    //  May not always be installed with the SSIS add-in, so load it from the GAC
                    //  if we're running inside a VS SSIS designer
                    if (args.Name.StartsWith("Microsoft.VisualStudio.Tools.Applications, ", StringComparison.OrdinalIgnoreCase)
                        && args.Name.IndexOf("14.0.0.0", StringComparison.OrdinalIgnoreCase) < 0)
                        return Assembly.Load(@"Microsoft.VisualStudio.Tools.Applications, Version=14.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a");

                    return null;
                }

                return SqlServerDllHelper.GetAssembly(assemblyFileName);
            }
            catch (FileNotFoundException) { }
            catch (FileLoadException) { }
            catch (BadImageFormatException) { }

            // Missing, unloadable or wrong-format files are swallowed, so the handler answers "not
            // found" instead of throwing inside the runtime's load.
            return null;
        }

        public static Assembly RetrieveVisualStudioPrivateAssembly(string assemblyShortName, Version version)
        {
            // Unlike the resolver, this matches a bare short name by prefix with no comma;
            // unmatched names give null, otherwise the load goes to VisualStudioDllHelper with the
            // one requested version.
            var assemblyFileName = Assemblies.FirstOrDefault(item => assemblyShortName.StartsWith(item.Key, StringComparison.OrdinalIgnoreCase)).Value;

            if (assemblyFileName == null)
                return null;

            return VisualStudioDllHelper.GetAssembly(assemblyFileName, new[] { version });
        }

        private static class SqlServerDllHelper
        {
            private const string KeyRoot = @"SOFTWARE\Microsoft\Microsoft SQL Server\140";
            private const string SubDirectory = @"Tools\Binn\ManagementStudio";
            public static Assembly GetAssembly(string assemblyFileName)
            {
                string assemblyPath = GetAssemblyPath(assemblyFileName);

                if (string.IsNullOrEmpty(assemblyPath))
                    return null;

                return Assembly.LoadFrom(assemblyPath);
            }

            private static string GetAssemblyPath(string assemblyFileName)
            {
                if (string.IsNullOrEmpty(assemblyFileName))
                    throw new ArgumentNullException("assemblyFileName");

                using (RegistryKey localmachine = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
                using (var registry = localmachine.OpenSubKey(KeyRoot))
                {
                    if (registry != null)
                    {
                        // A missing VerSpecificRootDir value becomes an empty string, which leaves
                        // a relative path; any path is returned only if the file exists, and
                        // otherwise the empty string makes GetAssembly return null.
                        var path = Path.Combine(registry.GetValue("VerSpecificRootDir", string.Empty).ToString(), SubDirectory, assemblyFileName);
                        if (File.Exists(path))
                            return path;
                    }
                }

                return string.Empty;
            }
        }
    }
}
