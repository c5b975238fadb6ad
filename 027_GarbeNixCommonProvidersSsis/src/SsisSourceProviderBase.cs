namespace GarbeNix.Common.Providers.Ssis
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Linq;
    using Common.Enums;
    using Common.Helper;
    using Common.Sql;
    using Common.Sql.Interface;
    using Common.Wrappers;
    using Helper;
    using Interfaces;
    using log4net;

    /// <summary>
    ///     Defines the base functionality for an SSIS source provider from which all providers should inherit.</summary>
    public abstract class SsisSourceProviderBase : ISsisSourceProvider
    {
        private static readonly ILog Logger = LogManager.GetLogger(typeof(SsisSourceProviderBase).FullName);
        private readonly ISsisCatalogWrapper _catalogWrapper;
        private readonly ISsisProjectWrapper _projectWrapper;
        private readonly IPackageHelper _packageHelper;
        private const string PackageExtension = ".dtsx";
        private const string TemplateExtension = ".dtsxp";
        private const string ProjectExtension = ".dtproj";
        private const string CompiledProjectExtension = ".ispac";

        /// <summary>
        /// Initializes a new instance of the <see cref="SsisSourceProviderBase" /> class.
        /// </summary>
        /// <param name="allowedVersion">The allowed version.</param>
        /// <param name="catalogWrapper">The catalog wrapper.</param>
        /// <param name="projectWrapper">The project wrapper.</param>
        /// <param name="packageHelper">The package helper.</param>
        protected SsisSourceProviderBase(
            SqlServerVersion allowedVersion,
            ISsisCatalogWrapper catalogWrapper,
            ISsisProjectWrapper projectWrapper,
            IPackageHelper packageHelper)
            : this(
                new[]
                {
                    allowedVersion
                },
                catalogWrapper,
                projectWrapper,
                packageHelper)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SsisSourceProviderBase" /> class.
        /// </summary>
        /// <param name="allowedVersions">The allowed versions.</param>
        /// <param name="catalogWrapper">The catalog wrapper.</param>
        /// <param name="projectWrapper">The project wrapper.</param>
        /// <param name="packageHelper">The package helper.</param>
        /// <exception cref="System.ArgumentNullException">
        ///     allowedVersions <br />Or<br />
        ///     catalogWrapper <br />Or<br />
        ///     projectWrapper <br />Or<br />
        ///     packageHelper
        /// </exception>
        protected SsisSourceProviderBase(
            IEnumerable<SqlServerVersion> allowedVersions,
            ISsisCatalogWrapper catalogWrapper,
            ISsisProjectWrapper projectWrapper,
            IPackageHelper packageHelper)
        {
            if (allowedVersions == null)
            {
                throw new ArgumentNullException("allowedVersions");
            }

            if (catalogWrapper == null)
            {
                throw new ArgumentNullException("catalogWrapper");
            }

            if (projectWrapper == null)
            {
                throw new ArgumentNullException("projectWrapper");
            }

            if (packageHelper == null)
            {
                throw new ArgumentNullException("packageHelper");
            }

            // The versions are copied into a new list, so later changes to the caller's sequence
            // do not affect this provider.
            AllowedVersions = new List<SqlServerVersion>(allowedVersions);
            // Package paths are compared case-insensitively, matching Windows file paths.
            PackagesToCheckProtectionLevel = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

            _catalogWrapper = catalogWrapper;
            _projectWrapper = projectWrapper;
            _packageHelper = packageHelper;
        }

        /// <summary>
        ///     Determines that a catalog is available based on the current source path.</summary>
        /// <value>
        ///     <c>true</c> if this instance is catalog available; otherwise, <c>false</c>.</value>
        public abstract bool IsCatalogAvailable { get; }

        /// <summary>
        ///     Gets a list of allowed database versions for this provider.</summary>
        /// <value>
        ///     The allowed versions.</value>
        public IList<SqlServerVersion> AllowedVersions { get; private set; }

        /// <summary>
        ///     Gets or sets the edit filter.</summary>
        /// <value>
        ///     The edit filter.</value>
        public Action EditFilter { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether requires encrypt sensitive passwords.</summary>
        /// <value>
        ///     <see langword="true" /> if requires encrypt sensitive passwords; otherwise, <see langword="false" />.</value>
        public bool RequiresEncryptSensitivePasswords { get; protected set; }

        /// <summary>
        ///     Loads the catalog items.</summary>
        /// <param name="connectionString">
        ///     The connection string.</param>
        /// <returns>
        ///     All catalog items.</returns>
        public IEnumerable<string> LoadCatalogItems(string connectionString)
        {
            // A missing or unsupported catalog, or an empty connection string, yields an empty
            // list rather than an error.
            if (_catalogWrapper == null || !_catalogWrapper.IsSupported || string.IsNullOrEmpty(connectionString))
            {
                return Enumerable.Empty<string>();
            }

            // Only the server name (DataSource) from the connection string is passed on;
            // credentials and other settings in it are not used here. The result is materialized
            // into a list.
            return
                _catalogWrapper.LoadSsisCatalogContents(new SqlConnectionStringBuilder(connectionString).DataSource)
                    .Select(x => x.Name)
                    .ToList();
        }

        /// <summary>
        ///     Gets the packages to check protection level.</summary>
        /// <value>
        ///     The packages to check protection level.</value>
        public ISet<string> PackagesToCheckProtectionLevel { get; private set; }

        /// <summary>
        ///     Loads the package.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object.</param>
        /// <returns>
        ///     The <see cref="object" /> value.</returns>
        public abstract object LoadPackage(FileSystemObject fileSystemObject);

        /// <summary>
        ///     Loads the package.</summary>
        /// <param name="fileSystemObject">The file system object.</param>
        /// <param name="associatedProject">The associated project.</param>
        /// <returns>The package object.</returns>
        public abstract object LoadPackage(FileSystemObject fileSystemObject, out object associatedProject);

        /// <summary>
        ///     Checks the password for the specified file system object.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object to evaluate.</param>
        /// <returns>
        ///     The <see cref="PasswordValidationState" /> result.</returns>
        public abstract PasswordValidationState CheckPasswordFor(FileSystemObject fileSystemObject);

        /// <summary>
        ///     Determines whether the specified file system object represents an executable template.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object in question.</param>
        /// <returns>
        ///     <c>true</c> if the specified file system object is executable template; otherwise, <c>false</c>.</returns>
        public static bool IsExecutableTemplate(FileSystemObject fileSystemObject)
        {
            if (fileSystemObject == null)
            {
                return false;
            }

            // Both the display name and the full path are tested, so a match in either one is
            // enough.
            return IsExecutableTemplateName(fileSystemObject.Name) || IsExecutableTemplateName(fileSystemObject.FullPath);
        }

        /// <summary>
        ///     Determines whether the specified file system object represents a package.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object in question.</param>
        /// <returns>
        ///     <c>true</c> if the specified file system object is package; otherwise, <c>false</c>.</returns>
        public static bool IsPackage(FileSystemObject fileSystemObject)
        {
            if (fileSystemObject == null)
            {
                return false;
            }

            // Items held on a server or in a catalog count as packages whatever their name, since
            // they have no file extension to test.
            if (fileSystemObject.Location == PackageLocation.SqlServer
                || fileSystemObject.Location == PackageLocation.SsisCatalog)
            {
                return true;
            }

            return IsPackageName(fileSystemObject.Name) || IsPackageName(fileSystemObject.FullPath);
        }

        /// <summary>
        ///     Determines whether the specified file system object represents a package or an executable template.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object in question.</param>
        /// <returns>
        ///     <c>true</c> if the specified file system object is package or executable template; otherwise, <c>false</c>.</returns>
        public static bool IsPackageOrExecutableTemplate(FileSystemObject fileSystemObject)
        {
            if (fileSystemObject == null)
            {
                return false;
            }

            // This repeats the location test so server and catalog items succeed without the
            // extension checks.
            if (fileSystemObject.Location == PackageLocation.SqlServer
                || fileSystemObject.Location == PackageLocation.SsisCatalog)
            {
                return true;
            }

            return IsPackage(fileSystemObject) || IsExecutableTemplate(fileSystemObject);
        }

        /// <summary>
        ///     Determines whether the specified file system object represents a project.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object in question.</param>
        /// <returns>
        ///     <c>true</c> if [is project] [the specified file system object]; otherwise, <c>false</c>.</returns>
        public static bool IsProject(FileSystemObject fileSystemObject)
        {
            // Projects exist only as files, so server and catalog items are never projects,
            // whatever their name.
            if (fileSystemObject == null || fileSystemObject.Location == PackageLocation.SqlServer
                || fileSystemObject.Location == PackageLocation.SsisCatalog)
            {
                return false;
            }

            return IsProjectName(fileSystemObject.Name) || IsProjectName(fileSystemObject.FullPath);
        }

        /// <summary>
        ///     Determines whether the specified file system object represents a compiled project file.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object in question.</param>
        /// <returns>
        ///     <c>true</c> if [is compiled project] [the specified file system object]; otherwise, <c>false</c>.</returns>
        public static bool IsCompiledProject(FileSystemObject fileSystemObject)
        {
            // Compiled projects are only recognised as files; server and catalog entries never
            // qualify.
            if (fileSystemObject == null || fileSystemObject.Location == PackageLocation.SqlServer
                || fileSystemObject.Location == PackageLocation.SsisCatalog)
            {
                return false;
            }

            return IsCompiledProjectName(fileSystemObject.Name) || IsCompiledProjectName(fileSystemObject.FullPath);
        }

        /// <summary>
        ///     Gets the object specified.</summary>
        /// <param name="project">The project.</param>
        /// <param name="dtsObject">The dts object.</param>
        /// <param name="objectPath">The object path.</param>
        /// <returns>
        ///     The object.</returns>
        public abstract object GetObject(object project, object dtsObject, string objectPath);

        /// <summary>
        ///     Loads the children.</summary>
        /// <param name="fileSystemObject">The file system object.</param>
        public void LoadChildren(FileSystemObject fileSystemObject)
        {
            LoadChildren(fileSystemObject, false);
        }

        /// <summary>
        ///     Loads the children with version and protection level.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object.</param>
        public void LoadChildrenWithVersionAndProtectionLevel(FileSystemObject fileSystemObject)
        {
            LoadChildren(fileSystemObject, true);
        }

        /// <summary>
        ///     Gets the child loader.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object.</param>
        /// <returns>
        ///     The <see cref="IEnumerable{T}" /> of <see cref="FileSystemObject" />.</returns>
        private IEnumerable<FileSystemObject> GetChildLoader(FileSystemObject fileSystemObject)
        {
            switch (fileSystemObject.SsisLocationType)
            {
                case FileSystemObjectType.Folder:
                case FileSystemObjectType.Directory:
                    {
                        switch (fileSystemObject.Location)
                        {
                            // File-system folders are listed from disk; server and catalog folders
                            // are listed by the derived provider. Any other location falls through
                            // to null.
                            case PackageLocation.FileSystem:
                                return FileSystemHelper.LoadChildrenOfFolder(fileSystemObject.FullPath);
                            case PackageLocation.SqlServer:
                            case PackageLocation.SsisCatalog:
                                {
                                    return LoadSqlServerInstanceChildren(fileSystemObject);
                                }
                        }

                        break;
                    }

                case FileSystemObjectType.File:
                    {
                        if (fileSystemObject.Location == PackageLocation.CompiledProject)
                        {
                            // The version is set before loading so the item keeps it even when the
                            // load fails on encryption.
                            fileSystemObject.SqlServerVersion = _projectWrapper.SqlServerVersion;

                            try
                            {
                                return _projectWrapper.LoadPackagesFromCompiledSsisProject(
                                    fileSystemObject.FullPath,
                                    fileSystemObject.Password);
                            }
                            catch (Common.Sql.Exceptions.PackageEncryptedException)
                            {
                                // An encrypted compiled project, opened without the right
                                // password, is marked EncryptAllWithPassword and shown with no
                                // children instead of failing the walk.
                                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.EncryptAllWithPassword;
                                return Enumerable.Empty<FileSystemObject>();
                            }
                        }

                        // Packages outside a compiled project have no children, so this returns
                        // null.
                        break;
                    }

                case FileSystemObjectType.SsisProject:
                    {
                        // Only entries with a path ending in .dtsx are kept as packages; other
                        // project items and entries without a path are dropped.
                        var packages = _packageHelper.LoadPackagesFromSsisProject(fileSystemObject.FullPath)
                            .Where(
                                x =>
                                    x.FullPath != null && x.FullPath.EndsWith(PackageExtension, StringComparison.OrdinalIgnoreCase));
                        // Templates are kept regardless of extension as long as they have a path,
                        // and they follow the packages in the child order.
                        var templates =
                            _packageHelper.LoadTemplatesFromSsisProject(fileSystemObject.FullPath).Where(x => x.FullPath != null);
                        return packages.Concat(templates);
                    }

                case FileSystemObjectType.SsisSolution:
                    return _packageHelper.LoadProjectsFromSsisSolution(fileSystemObject.FullPath);

                case FileSystemObjectType.SqlServerInstance:
                    {
                        return LoadSqlServerInstanceChildren(fileSystemObject);
                    }
            }

            return null;
        }

        /// <summary>
        ///     Checks the root version assignment.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object.</param>
        /// <param name="assignProtectionLevels">
        ///     if set to <c>true</c> [assign protection levels].</param>
        private void CheckRootVersionAssignment(FileSystemObject fileSystemObject, bool assignProtectionLevels)
        {
            // Server instances are probed only once. After a successful load,
            // IsSqlServerVersionKnown is expected to stop further detection round trips.
            if (fileSystemObject.SsisLocationType == FileSystemObjectType.SqlServerInstance
                && !fileSystemObject.IsSqlServerVersionKnown)
            {
                AssignSqlServerVersion(fileSystemObject, assignProtectionLevels);
                // The detected server version has to be one this provider accepts. Otherwise
                // browsing stops with a message asking the user to pick a matching source version.
                if (!AllowedVersions.Contains(fileSystemObject.SqlServerVersion))
                {
                    throw new InvalidOperationException(
                        Properties.Strings.SsisSourceProviderBase_The_selected_data_store_can_only_be_accessed_with_the_correct_version__Please_choose_the_relevant_source_version_to_read_data_from_this_store_);
                }
            }

            // Past this point, only projects and packages get their own version assigned at root
            // level.
            if (fileSystemObject.SsisLocationType != FileSystemObjectType.SsisProject
                && fileSystemObject.SsisLocationType != FileSystemObjectType.File)
            {
                return;
            }

            // An empty set means every project and package is checked; a non-empty set limits
            // version and protection-level work to the listed full paths, compared
            // case-insensitively.
            if (PackagesToCheckProtectionLevel.Count == 0
                || PackagesToCheckProtectionLevel.Contains(fileSystemObject.FullPath))
            {
                AssignSqlServerVersion(fileSystemObject, assignProtectionLevels);
            }
        }

        /// <summary>
        ///     Evaluates the type of the location.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object.</param>
        /// <param name="assignProtectionLevels">
        ///     if set to <c>true</c> [assign protection levels].</param>
        /// <returns>
        ///     The <see cref="bool" /> value.</returns>
        private bool EvaluateLocationType(FileSystemObject fileSystemObject, bool assignProtectionLevels)
        {
            switch (fileSystemObject.SsisLocationType)
            {
                // Unknown items are never expanded.
                case FileSystemObjectType.Unknown:
                    return true;

                case FileSystemObjectType.File:
                    if (assignProtectionLevels)
                    {
                        if (PackagesToCheckProtectionLevel.Count == 0
                            || PackagesToCheckProtectionLevel.Contains(fileSystemObject.FullPath))
                        {
                            AssignSqlServerVersion(fileSystemObject, assignProtectionLevels);
                            // The item counts as having a known version only when the enum's
                            // integer value is 2000 or more; lower values, including the unknown
                            // fallback, leave it unknown.
                            fileSystemObject.IsSqlServerVersionKnown = (int)fileSystemObject.SqlServerVersion >= (int)SqlServerVersion.Sql2000;
                        }
                    }

                    // A true result ends LoadChildren with no children loaded. Packages and
                    // templates are leaves, except a compiled project file (.ispac) opened as a
                    // package, which goes on to expand the packages inside it.
                    return
                        !(fileSystemObject.Location == PackageLocation.CompiledProject
                          && fileSystemObject.FullPath.EndsWith(
                              CompiledProjectExtension,
                              StringComparison.OrdinalIgnoreCase));

                case FileSystemObjectType.SsisCatalog:
                case FileSystemObjectType.SsisCatalogFolder:
                case FileSystemObjectType.SsisCatalogProject:
                    {
                        // Catalog children are fetched only when the catalog is supported and
                        // nothing is loaded yet, starting at depth 0. The method then reports
                        // false so the loaded children are walked.
                        if (_catalogWrapper != null && _catalogWrapper.IsSupported
                            && fileSystemObject.Children.Count == 0)
                        {
                            _catalogWrapper.LoadCatalogChildren(fileSystemObject, 0);
                        }

                        break;
                    }
            }

            return false;
        }

        /// <summary>
        ///     Loads the children.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object.</param>
        /// <param name="assignProtectionLevels">
        ///     if set to <c>true</c> [assign protection levels].</param>
        private void LoadChildren(FileSystemObject fileSystemObject, bool assignProtectionLevels)
        {
            if (fileSystemObject == null)
            {
                throw new ArgumentNullException("fileSystemObject");
            }

            Logger.InfoFormat("Loading children for '{0}'", fileSystemObject.FullPath);

            IEnumerable<FileSystemObject> childLoader;
            var adding = true;

            // The root check runs before the type is evaluated. For an unversioned server instance
            // it detects the version and can throw before any children are touched.
            CheckRootVersionAssignment(fileSystemObject, assignProtectionLevels);
            // A true result means the item has no children to expand, so the tree walk stops at
            // this node.
            if (EvaluateLocationType(fileSystemObject, assignProtectionLevels))
            {
                return;
            }

            // Children that are already present are walked again without being re-added. This
            // keeps repeated loads from duplicating nodes while still refreshing versions further
            // down the tree.
            if (fileSystemObject.Children.Count > 0)
            {
                childLoader = fileSystemObject.Children;
                adding = false;
            }
            else
            {
                childLoader = GetChildLoader(fileSystemObject);
                // A null loader means the item type or location has no way to list children, which
                // is different from an empty list.
                if (childLoader == null)
                {
                    return;
                }
            }

            try
            {
                // The sequence is copied to a list first because ProcessChildren adds to Children
                // and recurses. Enumerating the live collection while it changes would throw.
                foreach (FileSystemObject child in childLoader.ToList())
                {
                    ProcessChildren(fileSystemObject, adding, child, assignProtectionLevels);
                }
            }
            catch (Exception ex)
            {
                // Each level of recursion wraps the inner error again, so a failure deep in the
                // tree arrives as nested exceptions, one per ancestor, each carrying its path.
                throw new InvalidOperationException(
                    string.Format(
                        System.Globalization.CultureInfo.CurrentCulture,
                        Properties.Strings.SsisSourceProviderBase_While_processing___0_____1_,
                        fileSystemObject.FullPath,
                        ex.Message),
                    ex);
            }
        }

        /// <summary>
        ///     Gets the implicit SQL server version.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object.</param>
        /// <returns>
        ///     The <see cref="SqlServerVersion" /> value if found; <c>null</c> if not found.</returns>
        private static SqlServerVersion? GetImplicitSqlServerVersion(FileSystemObject fileSystemObject)
        {
            // This walks to the topmost ancestor, not including the item itself. A folder or
            // package inherits a version only when that topmost node is a server instance; a
            // parentless item gives null.
            var allowedObject = fileSystemObject.Parent;
            while (allowedObject != null && allowedObject.Parent != null)
            {
                allowedObject = allowedObject.Parent;
            }

            if (allowedObject != null && allowedObject.SsisLocationType == FileSystemObjectType.SqlServerInstance)
            {
                return allowedObject.SqlServerVersion;
            }

            return null;
        }

        /// <summary>
        ///     Processes the children.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object.</param>
        /// <param name="adding">
        ///     if set to <c>true</c> [add].</param>
        /// <param name="child">
        ///     The child.</param>
        /// <param name="assignProtectionLevels">
        ///     if set to <c>true</c> [assign protection levels].</param>
        private void ProcessChildren(
            FileSystemObject fileSystemObject,
            bool adding,
            FileSystemObject child,
            bool assignProtectionLevels)
        {
            if (adding)
            {
                fileSystemObject.Children.Add(child);

                if (assignProtectionLevels)
                {
                    // The filter is tested against the parent's path, so listing a project or
                    // folder path enables assignment for every direct child added under it.
                    if (PackagesToCheckProtectionLevel.Count == 0
                        || PackagesToCheckProtectionLevel.Contains(fileSystemObject.FullPath))
                    {
                        AssignSqlServerVersion(child, assignProtectionLevels);
                        // This flag is set on the parent from the parent's own version, while the
                        // version just assigned belongs to the child.
                        fileSystemObject.IsSqlServerVersionKnown = (int)fileSystemObject.SqlServerVersion >= (int)SqlServerVersion.Sql2000;
                    }
                }
            }

            LoadChildren(child, assignProtectionLevels);
        }

        /// <summary>
        ///     Assigns the SQL server version.</summary>
        /// <param name="fileSystemObject">The file system object.</param>
        /// <param name="assignProtectionLevels">If set to <c>true</c> [assign protection levels].</param>
        /// <exception cref="System.ArgumentNullException">fileSystemObject</exception>
        [SuppressMessage(
            "Microsoft.Design",
            "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "TODO: Clean this up")]
        public void AssignSqlServerVersion(FileSystemObject fileSystemObject, bool assignProtectionLevels)
        {
            if (fileSystemObject == null)
            {
                throw new ArgumentNullException("fileSystemObject");
            }

            Logger.InfoFormat("Assigning SQL Server version for '{0}'", fileSystemObject.FullPath);

            try
            {
                switch (fileSystemObject.SsisLocationType)
                {
                    case FileSystemObjectType.Folder:
                    case FileSystemObjectType.Directory:
                        {
                            // Folders carry no version of their own, so they take the server's
                            // version when it exists and otherwise fall back to unknown.
                            var allowedVersion = GetImplicitSqlServerVersion(fileSystemObject);
                            fileSystemObject.SqlServerVersion = allowedVersion.HasValue
                                ? allowedVersion.Value
                                : SqlServerVersion.Unknown;
                            fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                            break;
                        }

                    case FileSystemObjectType.SqlServerInstance:
                        {
                            // This queries the server over its connection string, so it can fail
                            // on network or login errors, which are rethrown after logging.
                            fileSystemObject.SqlServerVersion =
                                SqlServerVersionDetector.GetSqlServerVersion(fileSystemObject.ConnectionString);
                            fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                            break;
                        }

                    case FileSystemObjectType.SsisCatalog:
                    case FileSystemObjectType.SsisCatalogFolder:
                        {
                            // Root and folder-list nodes take the catalog provider's version, not
                            // a detected server version.
                            fileSystemObject.SqlServerVersion = _catalogWrapper.ProviderSqlServerVersion;
                            fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                            break;
                        }

                    case FileSystemObjectType.SsisCatalogProject:
                    case FileSystemObjectType.File:
                        {
                            fileSystemObject.SqlServerVersion = _catalogWrapper.ProviderSqlServerVersion;

                            if (assignProtectionLevels)
                            {
                                AssignPackageProtectionLevel(fileSystemObject);
                            }

                            break;
                        }

                    case FileSystemObjectType.SsisProject:
                        {
                            // Project version and protection level both come from the project file
                            // via the package helper.
                            fileSystemObject.SqlServerVersion = _packageHelper.GetProjectVersion(fileSystemObject);

                            if (assignProtectionLevels)
                            {
                                fileSystemObject.PackageProtectionLevel = _packageHelper.GetProjectProtectionLevel(fileSystemObject);
                            }

                            break;
                        }

                    case FileSystemObjectType.SsisSolution:
                        {
                            fileSystemObject.SqlServerVersion = _packageHelper.GetSolutionVersion(fileSystemObject);
                            fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                            break;
                        }

                    default:
                        {
                            // Packages under a server instance take the server's version, and
                            // their protection level comes from the derived provider instead of
                            // from file contents.
                            var allowedVersion = GetImplicitSqlServerVersion(fileSystemObject);
                            if (allowedVersion.HasValue)
                            {
                                fileSystemObject.SqlServerVersion = allowedVersion.Value;
                                if (assignProtectionLevels)
                                {
                                    AssignPackageProtectionLevel(fileSystemObject);
                                }

                                break;
                            }

                            // A compiled-project item first takes the project wrapper's version.
                            // The file read below still runs, and when it succeeds it replaces
                            // both values.
                            if (fileSystemObject.Location == PackageLocation.CompiledProject)
                            {
                                fileSystemObject.SqlServerVersion = _projectWrapper.SqlServerVersion;
                                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                            }

                            // Any failure reading or parsing the package file degrades to unknown
                            // version and protection level instead of aborting the walk.
                            try
                            {
                                AssignPackageFileSsisVersion(fileSystemObject);
                            }
                            catch
                            {
                                fileSystemObject.SqlServerVersion = SqlServerVersion.Unknown;
                                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                            }

                            break;
                        }
                }
            }
            catch (InvalidDataException ex)
            {
                Logger.Error("Error while assigning SQL Server version", ex);
                fileSystemObject.SqlServerVersion = SqlServerVersion.Unknown;
                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
            }
            catch (Exception ex)
            {
                Logger.Error("Error while assigning SQL Server version", ex);
                throw;
            }
        }

        /// <summary>
        ///     Assigns the package file SSIS version.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object.</param>
        /// <remarks>
        ///     This will open the package file and work with it as if it were pure XML to pull out the SSIS version using either SSIS or DTS attributes.</remarks>
        private void AssignPackageFileSsisVersion(FileSystemObject fileSystemObject)
        {
            Logger.InfoFormat("Assigning package file SSIS version to '{0}'", fileSystemObject.FullPath);

            // Items without a path, such as server-held packages, cannot be read from disk and get
            // unknown values.
            if (string.IsNullOrWhiteSpace(fileSystemObject.FullPath))
            {
                fileSystemObject.SqlServerVersion = SqlServerVersion.Unknown;
                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                return;
            }

            // Null characters are removed before the text goes to the version and protection
            // parsers; the whole file is read into memory.
            var fileContents = File.ReadAllText(fileSystemObject.FullPath).RemoveNullCharacters();

            fileSystemObject.SqlServerVersion = _packageHelper.GetPackageSsisVersion(fileContents);
            AssignPackageProtectionLevel(fileSystemObject, fileContents);
        }

        /// <summary>
        ///     Assigns the package protection level.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object.</param>
        private void AssignPackageProtectionLevel(FileSystemObject fileSystemObject)
        {
            Logger.InfoFormat("Assigning protection level to '{0}'", fileSystemObject.FullPath);

            // Packages at the 2005 level are always treated as EncryptAllWithPassword without
            // further inspection. Other versions defer to the derived provider.
            if (fileSystemObject.SqlServerVersion == SqlServerVersion.Sql2005)
            {
                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.EncryptAllWithPassword;
                return;
            }

            AssignVersionedPackageProtectionLevel(fileSystemObject);
        }

        /// <summary>
        ///     Assigns the package protection level.</summary>
        /// <param name="fileSystemObject">The file system object.</param>
        /// <param name="packageFileContents">The package file contents.</param>
        private void AssignPackageProtectionLevel(FileSystemObject fileSystemObject, string packageFileContents)
        {
            // Empty or null contents give an unknown protection level rather than reaching the
            // package helper.
            if (string.IsNullOrEmpty(packageFileContents))
            {
                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                return;
            }

            _packageHelper.AssignPackageProtectionLevel(fileSystemObject, packageFileContents);
        }

        /// <summary>
        ///     Assigns the versioned package protection level.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object.</param>
        protected abstract void AssignVersionedPackageProtectionLevel(FileSystemObject fileSystemObject);

        /// <summary>
        ///     Loads the SQL server instance children.</summary>
        /// <param name="fileSystemObject">
        ///     The file system object.</param>
        /// <returns>
        ///     The <see cref="IEnumerable{T}" /> of <see cref="FileSystemObject" />.</returns>
        protected abstract IEnumerable<FileSystemObject> LoadSqlServerInstanceChildren(FileSystemObject fileSystemObject);

        /// <summary>
        ///     Sets the property of the provide path the the specified value.</summary>
        /// <param name="project">The project.</param>
        /// <param name="dtsObject">The dts object.</param>
        /// <param name="propertyPath">The property path.</param>
        /// <param name="value">The value.</param>
        public abstract void SetProperty(object project, object dtsObject, string propertyPath, object value);

        /// <summary>
        ///     Gets the value of the property at the provided path.</summary>
        /// <param name="project">The project.</param>
        /// <param name="dtsObject">The dts object.</param>
        /// <param name="propertyPath">The property path.</param>
        /// <returns>The property value.</returns>
        public abstract object GetProperty(object project, object dtsObject, string propertyPath);

        /// <summary>
        ///     Determines whether the specified file system object represents a package name.</summary>
        /// <param name="name">
        ///     The name in question.</param>
        /// <returns>
        ///     <c>true</c> if [is package name] [the specified name]; otherwise, <c>false</c>.</returns>
        private static bool IsPackageName(string name)
        {
            try
            {
                // The extension comparison ignores case, so ".DTSX" also matches.
                // Path.GetExtension throws ArgumentException on invalid path characters, which
                // counts as "not a package".
                return !string.IsNullOrEmpty(name)
                       && string.Equals(Path.GetExtension(name), PackageExtension, StringComparison.OrdinalIgnoreCase);
            }
            catch (ArgumentException)
            {
                return false;
            }
        }

        /// <summary>
        ///     Determines whether the specified name is an executable template name.</summary>
        /// <param name="name">
        ///     The name in question.</param>
        /// <returns>
        ///     <c>true</c> if the specified name is executable template name; otherwise, <c>false</c>.</returns>
        private static bool IsExecutableTemplateName(string name)
        {
            try
            {
                // Matching is on the exact last extension, so ".dtsxp" is not mistaken for ".dtsx"
                // and the reverse.
                return !string.IsNullOrEmpty(name)
                       && string.Equals(Path.GetExtension(name), TemplateExtension, StringComparison.OrdinalIgnoreCase);
            }
            catch (ArgumentException)
            {
                return false;
            }
        }

        /// <summary>
        ///     Determines whether [is project name] [the specified name].</summary>
        /// <param name="name">
        ///     The name.</param>
        /// <returns>
        ///     <c>true</c> if [is project name] [the specified name]; otherwise, <c>false</c>.</returns>
        private static bool IsProjectName(string name)
        {
            try
            {
                return !string.IsNullOrEmpty(name)
                       && string.Equals(Path.GetExtension(name), ProjectExtension, StringComparison.OrdinalIgnoreCase);
            }
            catch (ArgumentException)
            {
                return false;
            }
        }

        /// <summary>
        ///     Determines whether the specified name is a compiled project name.</summary>
        /// <param name="name">
        ///     The name.</param>
        /// <returns>
        ///     <c>true</c> if the specified name is a compiled project name; otherwise, <c>false</c>.</returns>
        private static bool IsCompiledProjectName(string name)
        {
            try
            {
                // Invalid path characters cause Path.GetExtension to throw; that is reported as
                // false rather than propagated.
                return !string.IsNullOrEmpty(name)
                       && string.Equals(
                           Path.GetExtension(name),
                           CompiledProjectExtension,
                           StringComparison.OrdinalIgnoreCase);
            }
            catch (ArgumentException)
            {
                return false;
            }
        }
    }
}
