namespace GarbeNix.Common.Sql
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Reflection;
    using GarbeNix.Common.Enums;
    using ZENMEFEN.Common;

    /// <summary>
    ///   Module to load the SSIS Package Manager Framework and Tools.
    /// </summary>
    public static class SsisPackageManagerFrameworkAndToolsLocator
    {
        private const string PackageManagerName = "PackageManager";

        /// <summary>
        /// Each prefix ends in a dot so it serves both as a root namespace prefix and, with "dll"
        /// appended, as the file name.
        /// </summary>
        private const string FrameworkAssemblies100Name = "ZENMEFEN.SSISCommon100.";

        private const string FrameworkAssemblies100NameDll = FrameworkAssemblies100Name + "dll";

        private const string FrameworkAssemblies110Name = "ZENMEFEN.SSISCommon110.";

        private const string FrameworkAssemblies110NameDll = FrameworkAssemblies110Name + "dll";

        private const string FrameworkAssemblies120Name = "ZENMEFEN.SSISCommon120.";

        private const string FrameworkAssemblies120NameDll = FrameworkAssemblies120Name + "dll";

        private const string FrameworkAssemblies130Name = "ZENMEFEN.SSISCommon130.";

        private const string FrameworkAssemblies130NameDll = FrameworkAssemblies130Name + "dll";

        private const string FrameworkAssemblies140Name = "ZENMEFEN.SSISCommon140.";

        private const string FrameworkAssemblies140NameDll = FrameworkAssemblies140Name + "dll";

        /// <summary>
        /// The 90 prefix is the one used for Sql2005.
        /// </summary>
        private const string FrameworkAssembliesName = "ZENMEFEN.SSISCommon90.";

        private const string FrameworkAssembliesNameDll = FrameworkAssembliesName + "dll";

        private const string SsisToolsName = "SSISTools";

        /// <summary>
        /// Initializes the SSIS package manager framework and tools at the specified SQL Server version
        /// contained in the specified assembly directory.
        /// </summary>
        /// <param name="sqlServerVersion">The SQL server version.</param>
        /// <returns>The package manager.</returns>
        public static IPackageManagerFrameworkBase InitializeSsisPackageManagerFrameworkAndTools(SqlServerVersion sqlServerVersion)
        {
            return InitializeSsisPackageManagerFrameworkAndTools(sqlServerVersion, null);
        }

        /// <summary>
        /// Initializes the SSIS package manager framework and tools at the specified SQL Server version
        /// contained in the specified assembly directory.
        /// </summary>
        /// <param name="sqlServerVersion">The SQL server version.</param>
        /// <param name="assemblyDirectory">The directory where the SSIS tools assemblies reside.</param>
        /// <returns>The package manager.</returns>
        public static IPackageManagerFrameworkBase InitializeSsisPackageManagerFrameworkAndTools(SqlServerVersion sqlServerVersion, string assemblyDirectory)
        {
            // The package manager type name is the version prefix followed by PackageManager; a
            // failed load or cast yields null.
            var mgr = GetSsisTool(sqlServerVersion, PackageManagerName, assemblyDirectory) as IPackageManagerFrameworkBase;
            if (mgr != null)
            {
                // A tools object already supplied by the package manager is kept; the separate
                // SSISTools type is loaded only when none is set.
                if (mgr.SsisToolsBase == null)
                {
                    mgr.SsisToolsBase = GetSsisTool(sqlServerVersion, SsisToolsName, assemblyDirectory) as ISsisToolsBase;
                }
            }

            // Initialize is called only when both the manager and its tools are present; otherwise
            // the caller gets null.
            if (mgr?.SsisToolsBase == null)
            {
                return null;
            }

            mgr.Initialize();
            return mgr;
        }

        /// <summary>
        /// Gets a SSIS tool by namespace name referenced in the specified SQL Server version
        /// contained in the specified assembly directory.
        /// </summary>
        /// <param name="sqlServerVersion">The SQL server version.</param>
        /// <param name="nameSpaceName">The namespace name.</param>
        /// <param name="assemblyDirectory">The directory where the SSIS tools assemblies reside.</param>
        /// <returns>The SSIS tool.</returns>
        [SuppressMessage("Microsoft.Reliability", "CA2001:AvoidCallingProblematicMethods", MessageId = "System.Reflection.Assembly.LoadFrom", Justification = "Necessary")]
        private static object GetSsisTool(SqlServerVersion sqlServerVersion, string nameSpaceName, string assemblyDirectory)
        {
            string path;
            // With no directory given, assemblies are looked up beside the entry assembly, or
            // beside this assembly when there is no entry assembly.
            if (string.IsNullOrWhiteSpace(assemblyDirectory))
            {
                Assembly entry = Assembly.GetEntryAssembly();
                path = Path.GetDirectoryName(entry != null ? entry.Location : Assembly.GetExecutingAssembly().Location);
            }
            else
            {
                // A trailing backslash is removed so Path.Combine gets a plain directory.
                path = assemblyDirectory.Trim().TrimEnd('\\');
            }

            if (string.IsNullOrEmpty(path))
            {
                // No usable directory could be determined, so loading cannot proceed.
                throw new InvalidOperationException();
            }

            switch (sqlServerVersion)
            {
                case SqlServerVersion.Sql2016:
                    // CreateInstance ignores case here and returns null when the type is not in
                    // the assembly; LoadFrom throws if the file is missing.
                    return Assembly.LoadFrom(Path.Combine(path, FrameworkAssemblies130NameDll)).CreateInstance(FrameworkAssemblies130Name + nameSpaceName, true);
                case SqlServerVersion.Sql2014:
                    return Assembly.LoadFrom(Path.Combine(path, FrameworkAssemblies120NameDll)).CreateInstance(FrameworkAssemblies120Name + nameSpaceName, true);
                case SqlServerVersion.Sql2017:
                    return Assembly.LoadFrom(Path.Combine(path, FrameworkAssemblies140NameDll)).CreateInstance(FrameworkAssemblies140Name + nameSpaceName, true);
                case SqlServerVersion.Sql2012:
                    return Assembly.LoadFrom(Path.Combine(path, FrameworkAssemblies110NameDll)).CreateInstance(FrameworkAssemblies110Name + nameSpaceName, true);
                case SqlServerVersion.Sql2008:
                    return Assembly.LoadFrom(Path.Combine(path, FrameworkAssemblies100NameDll)).CreateInstance(FrameworkAssemblies100Name + nameSpaceName, true);
                case SqlServerVersion.Sql2005:
                    return Assembly.LoadFrom(Path.Combine(path, FrameworkAssembliesNameDll)).CreateInstance(FrameworkAssembliesName + nameSpaceName, true);
                default:
                    // Versions without a matching helper assembly are rejected.
                    throw new ArgumentOutOfRangeException("sqlServerVersion");
            }
        }
    }
}
