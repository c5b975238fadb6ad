using System;
using System.ComponentModel.Composition;
using System.IO;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Sql.Exceptions;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Sql.Models;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Providers.Ssis2017
{
    [Export(typeof(ISsisProjectWrapper))]
    public sealed class SsisProjectWrapper : ISsisProjectWrapper
    {
        /// <summary>
        ///     Gets whether this provider supports packages that have been compiled into an SSIS project container
        /// </summary>
        public bool IsSupported
        {
            get { return true; }
        }

        public SqlServerVersion SqlServerVersion => SqlServerVersion.Sql2017;

        /// <summary>
        ///     Loads a package that has been compiled into an SSIS project container
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">The compiled SSIS project filepath</param>
        /// <param name="projectPassword">Password to the project</param>
        /// <param name="packageName">The name of the package to load</param>
        /// <param name="associatedProject">
        ///     A reference to the associated project. Note: this parameter must be set to null and disposed
        ///     by the caller when done.
        /// </param>
        /// <returns>The associated associated SSIS package</returns>
        public Package LoadDtsPackageFromCompiledSsisProject(string compiledSsisProjectFilePath, string projectPassword, string packageName, out object associatedProject)
        {
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("The compiled SSIS project filepath must be specified.", "compiledSsisProjectFilePath");
            }

            if (string.IsNullOrWhiteSpace(packageName))
            {
                throw new ArgumentException("The package name must be specified.", "packageName");
            }

            // The whole file is copied into memory so the project is read from a buffer rather
            // than from the file on disk.
            var stream = new MemoryStream(File.ReadAllBytes(compiledSsisProjectFilePath));
            var project = string.IsNullOrEmpty(projectPassword) ? Project.OpenProject(stream) : Project.OpenProject(stream, projectPassword);

            // Set before any package is loaded, so that sensitive values are kept under the
            // project password rather than the user key.
            project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithPassword;

            if (project.PackageItems == null)
            {
                associatedProject = null;
                return null;
            }

            // This clears only a new list built from the connection managers, so the project's own
            // connection managers are left as they are.
            project.ConnectionManagerItems
                .Select(x => x.ConnectionManager).ToList().Clear();

            // Package names are matched against StreamName ignoring case, and the first match wins
            // when names differ only by case.
            var packageItem = project.PackageItems.FirstOrDefault(x => string.Compare(x.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0);

            // From here on the caller owns the project, even when no matching package is found and
            // null is returned.
            associatedProject = project;

            if (packageItem == null)
            {
                return null;
            }

            // The package comes from a project that stays open; disposing the project while the
            // package is still in use may leave the package unusable.
            return packageItem.LoadPackage(null);
        }

        /// <summary>
        ///     Loads a package that has been compiled into an SSIS project container
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">The compiled SSIS project filepath</param>
        /// <param name="projectPassword">Password to the project</param>
        /// <param name="packageName">The name of the package to load</param>
        /// <returns>The associated associated SSIS package</returns>
        public object LoadDtsPackageFromCompiledSsisProject(string compiledSsisProjectFilePath, string projectPassword, string packageName)
        {
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("The compiled SSIS project filepath must be specified.", "compiledSsisProjectFilePath");
            }

            if (string.IsNullOrWhiteSpace(packageName))
            {
                throw new ArgumentException("The package name must be specified.", "packageName");
            }

            var stream = new MemoryStream(File.ReadAllBytes(compiledSsisProjectFilePath));
            // The project is left open on return, so the returned package stays usable with the
            // project it was loaded from.
            var project = string.IsNullOrEmpty(projectPassword) ? Project.OpenProject(stream) : Project.OpenProject(stream, projectPassword);
            {
                
                // Offline mode is switched on before anything is read, so that loading does not
                // try to connect to the project's data sources.
                if (!project.OfflineMode)
                {
                    project.OfflineMode = true;
                }

                project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithPassword;
                var packageItem = project.PackageItems?.FirstOrDefault(x => string.Compare(x.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0);
                return packageItem?.LoadPackage(null);
            }
        }

        /// <summary>
        ///     Loads an associated project that has been compiled into an SSIS project container
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">The compiled SSIS project filepath</param>
        /// <param name="projectPassword">Password to the project</param>
        /// <returns>The associated associated SSIS package</returns>
        public object LoadDtsProjectFromCompiledSsisProject(string compiledSsisProjectFilePath, string projectPassword)
        {
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("The compiled SSIS project filepath must be specified.", "compiledSsisProjectFilePath");
            }

            var stream = new MemoryStream(File.ReadAllBytes(compiledSsisProjectFilePath));
            // The project is returned undisposed, so the caller must dispose it.
            return !string.IsNullOrEmpty(projectPassword) ? Project.OpenProject(stream, projectPassword) : Project.OpenProject(stream);
        }

        /// <summary>
        ///     Determines whether a specified compiled SSIS project is compatible with the current version of SQL Server
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">Path to the compiled SSIS project</param>
        /// <param name="projectPassword">Password to the project</param>
        /// <returns>True if compatible, otherwise false</returns>
        public bool IsCompiledProjectCompatible(string compiledSsisProjectFilePath, string projectPassword)
        {
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("Invalid parameter value.", "compiledSsisProjectFilePath");
            }

            try
            {
                MemoryStream stream = null;

                try
                {
                    stream = new MemoryStream(File.ReadAllBytes(compiledSsisProjectFilePath));
                    // An empty password is passed as null so that projects with no password still
                    // open.
                    using (var project = Project.OpenProject(stream, Project.AccessMode.Default, string.IsNullOrEmpty(projectPassword) ? null : projectPassword, null))
                    {
                        if (!project.OfflineMode)
                        {
                            project.OfflineMode = true;
                        }

                        project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithPassword;
                        // Only the first package item is checked; the project counts as compatible
                        // if that one package loads into a valid state.
                        var item = project.PackageItems?.FirstOrDefault();
                        if (item == null)
                        {
                            return false;
                        }

                        // A package whose state is Unknown has not been loaded yet; loading it
                        // here sets State to a known value for the check below.
                        if (item.State == PackageItemState.Unknown)
                        {
                            item.LoadPackage(null);
                        }

                        return item.State == PackageItemState.Valid && item.Package != null;
                    }
                }
                finally
                {
                    stream?.Dispose();
                }
            }
            catch (DtsRuntimeException)
            {
                // A runtime failure while opening or loading means the project is not compatible;
                // any other exception still reaches the caller.
                return false;
            }
        }

        /// <summary>
        ///     Loads the list of packages that have been compiled into an SSIS project container.
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">Path to the compiled SSIS project</param>
        /// <param name="projectPassword">Password to the project</param>
        /// <returns>List of packages</returns>
        public System.Collections.Generic.IEnumerable<FileSystemObject> LoadPackagesFromCompiledSsisProject(string compiledSsisProjectFilePath, string projectPassword)
        {
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("Invalid parameter value.", "compiledSsisProjectFilePath");
            }

            try
            {
                MemoryStream stream = null;

                try
                {
                    stream = new MemoryStream(File.ReadAllBytes(compiledSsisProjectFilePath));
                    using (var project = Project.OpenProject(stream, Project.AccessMode.Default, string.IsNullOrEmpty(projectPassword) ? null : projectPassword, null))
                    {
                        if (!project.OfflineMode)
                        {
                            project.OfflineMode = true;
                        }

                        project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithPassword;
                        // ToList runs the projection while the project is still open, since the
                        // lazy query would read PackageItems after disposal.
                        return project.PackageItems == null
                            ? Enumerable.Empty<FileSystemObject>()
                            : project.PackageItems.Select(x =>
                            {
                                try
                                {
                                    // Size is 0 and both times are DateTime.MinValue because a
                                    // package item in a project has no file of its own to read
                                    // them from.
                                    return new FileSystemObject(x.StreamName, x.StreamName, 0, FileSystemObjectType.File, DateTime.MinValue, DateTime.MinValue, false, Enumerable.Empty<FileSystemObject>(), PackageLocation.SqlServer)
                                    {
                                        SqlServerVersion = SqlServerVersion,
                                        IsSqlServerVersionKnown = SqlServerVersion != SqlServerVersion.Unknown,
                                        OriginalSource = compiledSsisProjectFilePath
                                    };
                                }
                                catch (Exception)
                                {
                                    // An item that cannot be described is dropped here and
                                    // filtered out below, rather than failing the whole list.
                                    return null;
                                }
                            }).Where(x => x != null).ToList();
                    }
                }
                finally
                {
                    stream?.Dispose();
                }
            }
            catch (DtsInvalidProjectPasswordOrDataException)
            {
                // A wrong or missing password is reported as an encrypted package, so callers can
                // ask the user for a password.
                throw new PackageEncryptedException();
            }
        }

        /// <summary>
        ///     Loads the XmlPackage in a SSIS package associated with a compiled SSIS project container
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">Path to the compiled SSIS project</param>
        /// <param name="packageName">Name of the package to load the XML from</param>
        /// <param name="projectPassword">Password to the project</param>
        /// <returns>The XML of the package</returns>
        public string LoadPackageXmlFromCompiledSsisProject(string compiledSsisProjectFilePath, string packageName, string projectPassword)
        {
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("Invalid parameter value.", "compiledSsisProjectFilePath");
            }

            MemoryStream stream = null;

            try
            {
                stream = new MemoryStream(File.ReadAllBytes(compiledSsisProjectFilePath));
                using (var project = Project.OpenProject(stream, Project.AccessMode.Default, string.IsNullOrEmpty(projectPassword) ? null : projectPassword, null))
                {
                    if (!project.OfflineMode)
                    {
                        project.OfflineMode = true;
                    }

                    project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithPassword;
                    // Items with a null StreamName are skipped here, so the comparison below never
                    // sees a null name.
                    var item = project.PackageItems.FirstOrDefault(x => x.StreamName != null && string.Compare(x.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0);
                    if (item == null)
                    {
                        return null;
                    }

                    // Loading is forced when the state is Unknown so that item.Package is set
                    // before its XML is saved.
                    if (item.State == PackageItemState.Unknown)
                    {
                        item.LoadPackage(null);
                    }

                    // The package's own protection level is set too, so the saved XML keeps
                    // sensitive values encrypted with a password instead of a user key.
                    item.Package.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithPassword;
                    string xml;
                    item.Package.SaveToXML(out xml, null);
                    return xml;
                }
            }
            finally
            {
                stream?.Dispose();
            }
        }

        /// <summary>
        ///     Gets a list of parameters contained within a project.
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">Path to the compiled SSIS project</param>
        /// <param name="projectPassword">Password to the project</param>
        /// <returns>List of parameters from the project</returns>
        public System.Collections.Generic.IEnumerable<SsisParameter> LoadParametersFromCompiledProject(string compiledSsisProjectFilePath, string projectPassword)
        {
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("Invalid parameter value.", "compiledSsisProjectFilePath");
            }

            MemoryStream stream = null;

            try
            {
                stream = new MemoryStream(File.ReadAllBytes(compiledSsisProjectFilePath));
                using (var project = Project.OpenProject(stream, Project.AccessMode.Default, string.IsNullOrEmpty(projectPassword) ? null : projectPassword, null))
                {
                    if (!project.OfflineMode)
                    {
                        project.OfflineMode = true;
                    }

                    project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithPassword;
                    // Parameters are copied into SsisParameter objects and ToList runs before the
                    // project is disposed; a null collection gives an empty list.
                    return project.Parameters?
                        .OfType<Parameter>()
                        .Select(x => new SsisParameter
                        {
                            ParameterType = SsisParameterType.Project,
                            ParameterName = x.Name,
                            IsSensitive = x.Sensitive,
                            IsRequired = x.Required,
                            CreationName = x.CreationName,
                            DataType = x.DataType,
                            Description = x.Description,
                            Id = x.ID,
                            IsIncludeInDebugDump = x.IncludeInDebugDump,
                            Value = x.Value
                        })
                        .ToList()
                        ?? Enumerable.Empty<SsisParameter>();
                }
            }
            finally
            {
                stream?.Dispose();
            }
        }

        /// <summary>
        ///     Gets a list of parameters contained within a package that is contained within a project.
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">Path to the compiled SSIS project</param>
        /// <param name="packageName">Name of the package to load the parameters from</param>
        /// <param name="projectPassword">Password to the project</param>
        /// <returns>List of parameters from the package</returns>
        public System.Collections.Generic.IEnumerable<SsisParameter> LoadParametersFromCompiledProjectPackage(string compiledSsisProjectFilePath, string packageName, string projectPassword)
        {
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("Invalid parameter value.", "compiledSsisProjectFilePath");
            }

            if (string.IsNullOrWhiteSpace(packageName))
            {
                throw new ArgumentException("Invalid parameter value.", "packageName");
            }

            MemoryStream stream = null;

            try
            {
                stream = new MemoryStream(File.ReadAllBytes(compiledSsisProjectFilePath));
                // This method uses the two-argument OpenProject overloads, unlike the other
                // readers, which call the AccessMode overload.
                using (var project = string.IsNullOrEmpty(projectPassword) ? Project.OpenProject(stream) : Project.OpenProject(stream, projectPassword))
                {
                    if (!project.OfflineMode)
                    {
                        project.OfflineMode = true;
                    }

                    project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithPassword;
                    if (project.PackageItems == null)
                    {
                        return Enumerable.Empty<SsisParameter>();
                    }

                    var packageItem = project.PackageItems.FirstOrDefault(x => x.StreamName != null && string.Compare(x.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0);
                    // Each step is null-guarded, so a missing package, unloaded package or missing
                    // parameter collection gives an empty list instead of an error.
                    return packageItem?.Package?.Parameters?
                        .OfType<Parameter>()
                        .Select(x => new SsisParameter
                        {
                            ParameterType = SsisParameterType.Package,
                            ParameterName = x.Name,
                            IsSensitive = x.Sensitive,
                            IsRequired = x.Required,
                            CreationName = x.CreationName,
                            DataType = x.DataType,
                            Description = x.Description,
                            Id = x.ID,
                            IsIncludeInDebugDump = x.IncludeInDebugDump,
                            Value = x.Value
                        })
                        .ToList()
                        ?? Enumerable.Empty<SsisParameter>();
                }
            }
            finally
            {
                stream?.Dispose();
            }
        }
    }
}
