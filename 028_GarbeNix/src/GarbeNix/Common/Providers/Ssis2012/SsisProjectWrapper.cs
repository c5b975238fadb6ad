/*
 * Opens compiled SSIS project files with the SQL Server 2012 Integration Services runtime and
 * returns a live package or project object, a listing of the project's packages, one package as
 * XML, project or package parameters, or a yes/no compatibility check. Each loading method reads
 * the whole file into a MemoryStream and opens the project from that stream. Most methods then
 * switch the project to offline mode, and all but the project loader force
 * EncryptSensitiveWithUserKey protection. Package items are found by stream name using a
 * case-insensitive ordinal comparison. Methods that hand back live Package or Project objects
 * leave the project open, while the rest open it in read mode inside a using block and dispose the
 * stream afterwards.
 */
namespace GarbeNix.Common.Providers.Ssis2012
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel.Composition;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Linq;
    using Microsoft.SqlServer.Dts.Runtime;
    using GarbeNix.Common.Enums;
    using GarbeNix.Common.Sql.Exceptions;
    using GarbeNix.Common.Sql.Interface;
    using GarbeNix.Common.Sql.Models;
    using GarbeNix.Common.Wrappers;

    /// <summary>
    /// MEF exports this class under the ISsisProjectWrapper contract, so importers of that
    /// interface receive this 2012 implementation.
    /// </summary>
    [Export(typeof(ISsisProjectWrapper))]
    public sealed class SsisProjectWrapper : ISsisProjectWrapper
    {
        #region Properties

        /// <summary>
        /// Always true, so this provider never reports itself as unavailable.
        /// </summary>
        public bool IsSupported
        {
            get { return true; }
        }

        /// <summary>
        /// Fixed at Sql2012; LoadPackagesFromCompiledSsisProject copies it onto every listed
        /// package, which makes their IsSqlServerVersionKnown come out true.
        /// </summary>
        public SqlServerVersion SqlServerVersion
        {
            get { return SqlServerVersion.Sql2012; }
        }

        #endregion Properties

        #region Functions

        /// <summary>
        /// To load the SSIS package from SSIS Project
        /// </summary>
        /// <param name="compiledSsisProjectFilePath"></param>
        /// <param name="projectPassword"></param>
        /// <param name="packageName"></param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "packageName", Justification = "Used in 2012+")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "associatedProject", Justification = "Used in 2012+")]
        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic", Justification = "Cannot be static in 2012+")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "compiledSsisProjectFilePath", Justification = "Used in 2012+")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "projectPassword", Justification = "Used in 2012+")]
        [SuppressMessage("Microsoft.Design", "CA1007:UseGenericsWhereAppropriate", Justification = "Cannot use the project type without requiring upstream code to have a hard IS reference")]
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Disposing causes problems with accessing the project object later.")]
        public Package LoadDtsPackageFromCompiledSsisProject(string compiledSsisProjectFilePath, string projectPassword, string packageName, out object associatedProject)
        {
            // Whitespace-only paths are rejected here, before any file access is attempted.
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("The compiled SSIS project filepath must be specified.", "compiledSsisProjectFilePath");
            }
            // A package name is required here, because the result is a single named package.
            if (string.IsNullOrWhiteSpace(packageName))
            {
                throw new ArgumentException("The package name must be specified.", "packageName");
            }

            // The file is read fully into memory and the project opens from the copy; neither the
            // stream nor the project is disposed in this method.
            var sourceAsBytes = File.ReadAllBytes(compiledSsisProjectFilePath);
            var sourceAsStreamForProject = new MemoryStream(sourceAsBytes);

            // A null or empty password selects the one-argument overload; any other string, even
            // whitespace, is passed through as the password.
            var project = string.IsNullOrEmpty(projectPassword)
                ? Project.OpenProject(sourceAsStreamForProject)
                : Project.OpenProject(sourceAsStreamForProject, projectPassword);
            // Unlike most of the other methods, this one does not switch the project to offline
            // mode before packages are loaded.
            project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithUserKey;

            // When the project exposes no package items, both the out project and the return value
            // are null.
            if (project.PackageItems == null)
            {
                associatedProject = null;
                return null;
            }

            project.ConnectionManagerItems.Select(x => x.ConnectionManager).ToList().Clear();
            // Matching ignores case, so a request for "load.dtsx" finds an item streamed as
            // "Load.dtsx"; if several names match, the first one in project order wins.
            var packageItem = project.PackageItems.FirstOrDefault(x => string.Compare(x.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0);

            // The project is handed back even when no item matched, so the caller can receive an
            // open project alongside a null package.
            associatedProject = project;

            // LoadPackage is given null for its events argument, so no load events are reported to
            // the caller.
            return packageItem != null ? packageItem.LoadPackage(null) : null;
        }

        /// <summary>
        /// To load the SSIS package from SSIS Project
        /// </summary>
        /// <param name="compiledSsisProjectFilePath"></param>
        /// <param name="projectPassword"></param>
        /// <param name="packageName"></param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Disposing causes problems with accessing the project object later.")]
        public object LoadDtsPackageFromCompiledSsisProject(string compiledSsisProjectFilePath, string projectPassword, string packageName)
        {
            // Same validation as the overload above, but this version returns only the package,
            // typed as object, and does not expose the project.
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("The compiled SSIS project filepath must be specified.", "compiledSsisProjectFilePath");
            }
            if (string.IsNullOrWhiteSpace(packageName))
            {
                throw new ArgumentException("The package name must be specified.", "packageName");
            }

            var sourceAsBytes = File.ReadAllBytes(compiledSsisProjectFilePath);
            var sourceAsStreamForProject = new MemoryStream(sourceAsBytes);

            // The project is left open on return, so the returned package stays usable with the
            // project it was loaded from.
            var project = string.IsNullOrEmpty(projectPassword)
                ? Project.OpenProject(sourceAsStreamForProject)
                : Project.OpenProject(sourceAsStreamForProject, projectPassword);
            {
                // Offline mode is turned on before the package is loaded, so the load below runs
                // against an offline project.
                if (!project.OfflineMode)
                {
                    project.OfflineMode = true;
                }

                project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithUserKey;

                // The null-conditional operator makes a missing PackageItems collection yield null
                // instead of throwing, just like a name with no match.
                var packageItem = project.PackageItems
                    ?.FirstOrDefault(x => string.Compare(x.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0);

                // The result is null whenever no item matched; otherwise the package is loaded
                // with no events sink.
                var package = packageItem?.LoadPackage(null);

                return package;
            }
        }

        /// <summary>
        /// To get the project object associated with SSIS Project file
        /// </summary>
        /// <param name="compiledSsisProjectFilePath"></param>
        /// <param name="projectPassword"></param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Disposing causes problems with accessing the project object later.")]
        public object LoadDtsProjectFromCompiledSsisProject(string compiledSsisProjectFilePath, string projectPassword)
        {
            // Only the path is validated; the password may be null or empty, which means no
            // password.
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("The compiled SSIS project filepath must be specified.", "compiledSsisProjectFilePath");
            }

            var sourceAsBytes = File.ReadAllBytes(compiledSsisProjectFilePath);
            var sourceAsStreamForProject = new MemoryStream(sourceAsBytes);

            // The opened Project is returned as object, so callers must cast it back. No offline
            // or protection-level changes are applied, and the caller ends up holding the open
            // project.
            return string.IsNullOrEmpty(projectPassword)
                ? Project.OpenProject(sourceAsStreamForProject)
                : Project.OpenProject(sourceAsStreamForProject, projectPassword);
        }

        /// <summary>
        /// Check is Compiled Project is Compatible with Current Version
        /// </summary>
        /// <param name="compiledSsisProjectFilePath"></param>
        /// <param name="projectPassword"></param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "False positive.")]
        public bool IsCompiledProjectCompatible(string compiledSsisProjectFilePath, string projectPassword)
        {
            // An empty path is a caller error and throws rather than returning false.
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("Invalid parameter value.", "compiledSsisProjectFilePath");
            }

            // Only DtsRuntimeException is turned into false; file-system errors such as a missing
            // file still propagate to the caller.
            try
            {
                MemoryStream ms = null;

                try
                {
                    ms = new MemoryStream(File.ReadAllBytes(compiledSsisProjectFilePath));

                    // Opened in read access mode, with an empty password mapped to null so that no
                    // password is supplied.
                    using (var project = Project.OpenProject(
                        ms,
                        Project.AccessMode.Read,
                        string.IsNullOrEmpty(projectPassword) ? null : projectPassword,
                        null))
                    {
                        if (!project.OfflineMode)
                        {
                            project.OfflineMode = true;
                        }

                        project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithUserKey;

                        // Only the first package item is tested, so a project whose first package
                        // loads counts as compatible regardless of the others.
                        var packageItem = project.PackageItems?.FirstOrDefault();

                        // A project with no package items, or a null item collection, is reported
                        // as incompatible.
                        if (packageItem == null)
                        {
                            return false;
                        }

                        // Loading is attempted only when the item is still unloaded; an item
                        // already loaded skips straight to the state check.
                        if (packageItem.State == PackageItemState.Unloaded)
                        {
                            packageItem.LoadPackage(null);
                        }

                        // Compatible means the item reached the Loaded state and actually produced
                        // a Package.
                        return packageItem.State == PackageItemState.Loaded && packageItem.Package != null;
                    }
                }
                finally
                {
                    // The stream is disposed after the using block has already disposed the
                    // project, and also on every exception path.
                    ms?.Dispose();
                }
            }
            catch (DtsRuntimeException)
            {
                return false;
            }
        }

        /// <summary>
        /// To load packages from the SSIS project
        /// </summary>
        /// <param name="compiledSsisProjectFilePath"></param>
        /// <param name="projectPassword"></param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Need to Review")]
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "False positive.")]
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Disposing causes problems with accessing the project object later.")]
        public IEnumerable<FileSystemObject> LoadPackagesFromCompiledSsisProject(string compiledSsisProjectFilePath, string projectPassword)
        {
            // Whitespace-only paths throw before the file is read.
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("Invalid parameter value.", "compiledSsisProjectFilePath");
            }

            MemoryStream ms = null;

            try
            {
                ms = new MemoryStream(File.ReadAllBytes(compiledSsisProjectFilePath));

                // Read-only open; an empty password string is passed as null.
                using (var project = Project.OpenProject(
                                        ms,
                                        Project.AccessMode.Read,
                                        string.IsNullOrEmpty(projectPassword) ? null : projectPassword,
                                        null))
                {
                    if (!project.OfflineMode)
                    {
                        project.OfflineMode = true;
                    }

                    project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithUserKey;

                    // A missing package collection yields an empty sequence rather than null.
                    if (project.PackageItems == null)
                    {
                        return Enumerable.Empty<FileSystemObject>();
                    }

                    // ToList runs the projection before the using block disposes the project; a
                    // deferred query would only read StreamName after the project was gone. Each
                    // item becomes a file entry named by its stream name, with size 0 and
                    // DateTime.MinValue timestamps.
                    return project.PackageItems
                        .Select(c =>
                            {
                                // A failure while building one entry drops just that package: the
                                // lambda returns null and the Where below filters it out.
                                try
                                {
                                    var fso = new FileSystemObject(
                                        c.StreamName,
                                        c.StreamName,
                                        0,
                                        FileSystemObjectType.File,
                                        DateTime.MinValue,
                                        DateTime.MinValue,
                                        false,
                                        Enumerable.Empty<FileSystemObject>(),
                                        PackageLocation.SsisProject)
                                        {
                                            SqlServerVersion = SqlServerVersion,
                                            IsSqlServerVersionKnown = SqlServerVersion != SqlServerVersion.Unknown,
                                            OriginalSource = compiledSsisProjectFilePath
                                        };

                                    return fso;
                                }
                                catch (Exception)
                                {
                                    // swallow exceptions
                                    return null;
                                }
                            })
                            .Where(x => x != null)
                            .ToList();
                }
            }
            catch (DtsInvalidProjectPasswordOrDataException)
            {
                // A wrong password or unreadable project data is reported as
                // PackageEncryptedException; other DTS exceptions propagate unchanged.
                throw new PackageEncryptedException();
            }
            finally
            {
                // Runs whether the listing succeeded or threw, so the memory stream is always
                // released.
                ms?.Dispose();
            }
        }

        /// <summary>
        /// To load package XML from the SSIS Project
        /// </summary>
        /// <param name="compiledSsisProjectFilePath"></param>
        /// <param name="packageName"></param>
        /// <param name="projectPassword"></param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "False positive.")]
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Disposing causes problems with accessing the project object later.")]
        public string LoadPackageXmlFromCompiledSsisProject(string compiledSsisProjectFilePath, string packageName, string projectPassword)
        {
            // The package name is not validated here. A null name matches no item, because the
            // comparison returns non-zero for any non-null stream name, so the method returns
            // null.
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("Invalid parameter value.", "compiledSsisProjectFilePath");
            }

            MemoryStream ms = null;

            try
            {
                ms = new MemoryStream(File.ReadAllBytes(compiledSsisProjectFilePath));

                // Read-only open, with an empty password passed as null.
                using (var project = Project.OpenProject(
                    ms,
                    Project.AccessMode.Read,
                    string.IsNullOrEmpty(projectPassword) ? null : projectPassword,
                    null))
                {
                    if (!project.OfflineMode)
                    {
                        project.OfflineMode = true;
                    }

                    project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithUserKey;

                    // Items with a null stream name are skipped explicitly before the
                    // case-insensitive comparison.
                    var packageItem = project.PackageItems
                        .FirstOrDefault(x => x.StreamName != null && string.Compare(x.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0);

                    // An unknown package name yields null rather than an exception.
                    if (packageItem == null)
                    {
                        return null;
                    }

                    // Loading fills packageItem.Package, which the next lines read; an item that
                    // is already loaded is used as it is.
                    if (packageItem.State == PackageItemState.Unloaded)
                    {
                        var packageXml = packageItem.LoadPackage(null);
                    }

                    // The package's own protection level is set before serialising, so sensitive
                    // values in the XML are encrypted with the current user's key.
                    packageItem.Package.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithUserKey;

                    // SaveToXML writes the whole package definition into the out string; null is
                    // passed for the events argument.
                    packageItem.Package.SaveToXML(out string packageXmlText, null);

                    return packageXmlText;
                }
            }
            finally
            {
                ms?.Dispose();
            }
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Disposing causes problems with accessing the project object later.")]
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "False positive.")]
        public IEnumerable<SsisParameter> LoadParametersFromCompiledProject(string compiledSsisProjectFilePath, string projectPassword)
        {
            // Only the path is checked; project-level parameters need no package name.
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("Invalid parameter value.", "compiledSsisProjectFilePath");
            }

            MemoryStream ms = null;

            try
            {
                ms = new MemoryStream(File.ReadAllBytes(compiledSsisProjectFilePath));

                // Read-only open, with an empty password passed as null.
                using (var project = Project.OpenProject(
                    ms,
                    Project.AccessMode.Read,
                    string.IsNullOrEmpty(projectPassword) ? null : projectPassword,
                    null))
                {
                    if (!project.OfflineMode)
                    {
                        project.OfflineMode = true;
                    }

                    project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithUserKey;

                    // OfType keeps only Parameter instances, and each one is mapped with
                    // ParameterType Project. ToList materialises the list while the project is
                    // still open, and the null-conditional turns a missing collection into null.
                    var parameters =
                        project.Parameters?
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
                            .ToList();

                    // A null result, meaning no parameter collection, becomes an empty sequence so
                    // callers never receive null.
                    return parameters ?? Enumerable.Empty<SsisParameter>();
                }
            }
            finally
            {
                ms?.Dispose();
            }
        }

        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "False positive.")]
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Disposing causes problems with accessing the project object later.")]
        public IEnumerable<SsisParameter> LoadParametersFromCompiledProjectPackage(string compiledSsisProjectFilePath, string packageName, string projectPassword)
        {
            // Both the path and the package name are required, because these are package-scoped
            // parameters.
            if (string.IsNullOrWhiteSpace(compiledSsisProjectFilePath))
            {
                throw new ArgumentException("Invalid parameter value.", "compiledSsisProjectFilePath");
            }
            if (string.IsNullOrWhiteSpace(packageName))
            {
                throw new ArgumentException("Invalid parameter value.", "packageName");
            }

            MemoryStream ms = null;

            try
            {
                ms = new MemoryStream(File.ReadAllBytes(compiledSsisProjectFilePath));
                // Unlike the other read paths, this one opens through the one- or two-argument
                // overloads instead of the read-access-mode overload.
                using (var project = string.IsNullOrEmpty(projectPassword)
                    ? Project.OpenProject(ms)
                    : Project.OpenProject(ms, projectPassword))
                {
                    if (!project.OfflineMode)
                    {
                        project.OfflineMode = true;
                    }

                    project.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithUserKey;

                    // A project with no package collection returns an empty result instead of
                    // failing.
                    if (project.PackageItems == null)
                    {
                        return Enumerable.Empty<SsisParameter>();
                    }

                    // Items with a null stream name are excluded before the name comparison, which
                    // ignores case.
                    var packageItem = project.PackageItems
                        .FirstOrDefault(x => x.StreamName != null && string.Compare(x.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0);

                    // The chain yields null when no item matches, when the item has no Package, or
                    // when that package has no parameters. Matches are tagged ParameterType
                    // Package and materialised before the project is disposed.
                    var parameters =
                        packageItem?.Package?.Parameters?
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
                            .ToList();

                    // All of the null outcomes above collapse into an empty sequence.
                    return parameters ?? Enumerable.Empty<SsisParameter>();
                }
            }
            finally
            {
                // The stream is released on both the success path and the exception path, after
                // the project itself has been disposed.
                ms?.Dispose();
            }
        }

        #endregion Functions
    }
}
