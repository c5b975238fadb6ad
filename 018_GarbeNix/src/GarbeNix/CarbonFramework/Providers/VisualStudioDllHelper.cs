/*
 * Finds a file in the PrivateAssemblies folder of an installed Visual Studio, trying the given
 * versions in order. Each install folder is read from the 32-bit view of the local machine
 * registry. GetAssemblyPath does the search and returns an empty string when nothing matches.
 * AssemblyExists and GetAssembly build on it, and GetAssembly loads the found file with
 * Assembly.LoadFrom.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Reflection;
using Microsoft.Win32;

namespace GarbeNix.CarbonFramework.Providers
{
    public static class VisualStudioDllHelper
    {
        private const string RegistrySoftwareMicrosoftVisualStudioLogicalPath = @"SOFTWARE\Microsoft\VisualStudio\";

        public static bool AssemblyExists(string assemblyFileName, IEnumerable<Version> versions)
        {
            return !string.IsNullOrEmpty(GetAssemblyPath(assemblyFileName, versions));
        }

        [SuppressMessage("Microsoft.Reliability", "CA2001:AvoidCallingProblematicMethods", MessageId = "System.Reflection.Assembly.LoadFrom", Justification = "Reviewed.")]
        public static Assembly GetAssembly(string assemblyFileName, IEnumerable<Version> versions)
        {
            var path = GetAssemblyPath(assemblyFileName, versions);
            if (string.IsNullOrEmpty(path))
            {
                // No match yields null rather than an exception.
                return null;
            }
            
            return Assembly.LoadFrom(path);
        }

        public static string GetAssemblyPath(string assemblyFileName, IEnumerable<Version> versions)
        {
            if (string.IsNullOrEmpty(assemblyFileName))
            {
                throw new ArgumentNullException("assemblyFileName");
            }

            if (versions == null)
            {
                throw new ArgumentNullException("versions");
            }

            using (var registry = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, RegistryView.Registry32))
            {
                foreach (var version in versions)
                {
                    // Only Major and Minor are used, so version 10.0 opens
                    // SOFTWARE\Microsoft\VisualStudio\10.0, and versions that differ only in build
                    // share one key.
                    var key = registry.OpenSubKey(string.Format(CultureInfo.InvariantCulture, "{0}{1}.{2}", RegistrySoftwareMicrosoftVisualStudioLogicalPath, version.Major, version.Minor));
                    if (key != null)
                    {
                        // A missing InstallDir value gives an empty string, so the combined path
                        // becomes relative (PrivateAssemblies\ plus the file name) and is checked
                        // against the current directory.
                        var path = Path.Combine(key.GetValue("InstallDir", string.Empty).ToString(), @"PrivateAssemblies\", assemblyFileName);
                        if (File.Exists(path))
                        {
                            // The first version whose file exists wins, so the order of versions
                            // sets the preference.
                            return path;
                        }
                    }
                }
            }

            return string.Empty;
        }
    }
}
