/*
 * Builds and refreshes a tree of SSIS objects by loading each node's children and giving each node
 * a SQL Server version and, when asked, a package protection level. These objects include server
 * instances, catalog entries, folders, solutions, projects and packages. LoadChildren first
 * versions the starting node, then lets EvaluateLocationType stop at leaves or fill catalog
 * containers. It then reuses existing children on a refresh or fetches new ones through
 * GetChildren, and recurses through ProcessChildren. AssignSqlServerVersion chooses the version
 * source by location type: the root server instance, the catalog or project wrapper,
 * PackageHelper, or the package file read from disk. Subclasses supply server instance children
 * and package content, which is read only when the package's version is in AllowedVersions.
 * PackagesToCheckProtectionLevel limits which paths get versioned; when it is empty, every path
 * does.
 */
#region Namespaces

using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Objects;
using GarbeNix.Common.Sql.Exceptions;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Wrappers;
using log4net;
using GarbeNix.Common.Helper;

#endregion

namespace GarbeNix.Common.Sql.Helper
{
    /// <summary>
    /// Base class for SSIS source providers.
    /// 
    /// This class employs the template method pattern where <see cref="LoadChildren"/>
    /// defines the skeleton of an operation algorithm in its base class.
    /// </summary>
    public abstract class SsisSourceProviderBase : ISsisSourceProvider
    {
        #region Private members

        /// <summary>
        /// Catalog wrapper used to list catalog contents by server name, to fill catalog projects,
        /// folders and environments with children, and as the version source for every catalog
        /// object; the constructor rejects null.
        /// </summary>
        private readonly ISsisCatalogWrapper _catalogWrapper;
        /// <summary>
        /// Project wrapper that opens compiled project deployment files and supplies the SQL Server
        /// version for them; the constructor rejects null.
        /// </summary>
        private readonly ISsisProjectWrapper _projectWrapper;

        /// <summary>
        /// File extensions matched case-insensitively by the name tests at the end of the class and
        /// by the package and deployment checks in GetChildren and EvaluateLocationType.
        /// </summary>
        private const string PackageExtension = ".dtsx";
        private const string ExecutableTemplateExtension = ".dtsxp";
        private const string ProjectFileExtension = ".dtproj";
        private const string ProjectDeploymentExtension = ".ispac";

        #endregion

        #region Public members

        /// <summary>
        /// Shared logger; each load and assignment step logs its path at Info level, and
        /// AssignSqlServerVersion logs failures before swallowing or rethrowing them.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(SsisSourceProviderBase).FullName);

        /// <summary>
        /// SQL Server versions that are allowed to be connected to by this source
        /// </summary>
        public IList<SqlServerVersion> AllowedVersions { get; private set; }

        /// <summary>
        /// An action to call when the source wants to have filtering invoked.
        /// </summary>
        public Action EditFilter { get; set; }

        /// <summary>
        /// Returns true if this source provider requires sensitive passwords to be encrypted.
        /// The sensitive password cannot be read back otherwise.
        /// </summary>
        public bool RequiresEncryptSensitivePasswords { get; protected set; }

        /// <summary>
        /// Instructs the provider to load the available catalog items from a SQL Server instance.
        /// </summary>
        /// <param name="connectionString">Connection to a SQL Server instance, maybe should restrict this to just a server name.</param>
        public IEnumerable<string> LoadCatalogItems(string connectionString)
        {
            // Each of these conditions yields an empty sequence rather than an exception, so a
            // caller can list a server without checking catalog support first.
            if (_catalogWrapper == null || !_catalogWrapper.IsSupported || string.IsNullOrEmpty(connectionString))
            {
                return Enumerable.Empty<string>();
            }

            // Only the DataSource part of the connection string reaches the wrapper, so "Data
            // Source=srv1;Initial Catalog=x" lists the catalog of srv1 alone; ToList runs the
            // query once here rather than on every enumeration.
            return
                _catalogWrapper.LoadSsisCatalogContents(
                    new SqlConnectionStringBuilder(connectionString).DataSource).Select(c => c.Name).ToList();
        }

        /// <summary>
        /// Paths to packages that should have their protection level checked when loading children,
        /// or an empty collection if all packages should be assigned protection levels.
        /// 
        /// Should be a case-insensitive collection.
        /// </summary>
        public ISet<string> PackagesToCheckProtectionLevel { get; private set; }

        #endregion

        #region Constructors

        /// <summary>
        /// Each inheriting class should expose their allowed version as a constant.
        /// This constant should be passed into this constructor.
        /// </summary>
        /// <param name="allowedVersion"><see cref="AllowedVersions"/></param>
        /// <seealso cref="Ssis2005Source.AllowedVersion"/>
        /// <seealso cref="Ssis2008Source.AllowedVersion"/>
        protected SsisSourceProviderBase(SqlServerVersion allowedVersion, ISsisCatalogWrapper catalogWrapper, ISsisProjectWrapper projectWrapper)
            : this(new[] { allowedVersion }, catalogWrapper, projectWrapper)
        { }

        /// <summary>
        /// Each inheriting class should expose their allowed versions as a constant.
        /// This constant should be passed into this constructor.
        /// </summary>
        /// <param name="allowedVersions"><see cref="AllowedVersions"/></param>
        /// <seealso cref="Ssis2005Source.AllowedVersion"/>
        /// <seealso cref="Ssis2008Source.AllowedVersion"/>
        protected SsisSourceProviderBase(IEnumerable<SqlServerVersion> allowedVersions, ISsisCatalogWrapper catalogWrapper, ISsisProjectWrapper projectWrapper)
        {
            // After these checks both wrappers are non-null for the object's lifetime.
            if (allowedVersions == null)
                throw new ArgumentNullException("allowedVersions");
            if (catalogWrapper == null)
                throw new ArgumentNullException("catalogWrapper");
            if (projectWrapper == null)
                throw new ArgumentNullException("projectWrapper");

            // The versions are copied into a new list, so later changes to the caller's sequence
            // do not change what this source accepts.
            AllowedVersions = new List<SqlServerVersion>(allowedVersions);
            // OrdinalIgnoreCase makes the filter ignore case, so "C:\Pkg\A.DTSX" matches
            // "c:\pkg\a.dtsx"; while the set stays empty, every object passes the filter checks
            // below.
            PackagesToCheckProtectionLevel = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            _catalogWrapper = catalogWrapper;
            _projectWrapper = projectWrapper;
        }

        #endregion

        /// <summary>
        /// Loads packages and child folders recursively
        /// </summary>
        public void LoadChildren(FileSystemObject fileSystemObject)
        {
            // Same traversal without reading protection levels; versions are still assigned where
            // the filter allows.
            LoadChildren(fileSystemObject, false);
        }

        /// <summary>
        /// Loads packages and child folders recursively, including their SQL Server version and protection level
        /// </summary>
        public void LoadChildrenWithVersionAndProtectionLevel(FileSystemObject fileSystemObject)
        {
            LoadChildren(fileSystemObject, true);
        }

        /// <summary>
        /// A failure anywhere below is wrapped in an InvalidOperationException naming this node's
        /// path. Because every recursive level does the same, an error three levels down arrives
        /// inside three nested wrappers, and the outermost names the starting node.
        /// </summary>
        private void LoadChildren(FileSystemObject fileSystemObject, bool assignProtectionLevels)
        {
            if (fileSystemObject == null)
            {
                throw new ArgumentNullException("fileSystemObject");
            }

            log.InfoFormat("Loading children for '{0}'", fileSystemObject.FullPath);

            IEnumerable<FileSystemObject> childSequence;
            // True when children come fresh from GetChildren and must be added to this node; set
            // to false on a refresh, where the node's existing Children are walked again.
            var addingToFolder = true;

            // Assign root version first so that recursed calls have a previous version.
            CheckRootVersionAssignment(fileSystemObject, assignProtectionLevels);

            // Leaves such as packages and invalid entries end the recursion here after any version
            // work. Catalog containers are filled from the catalog and fall through, so the test
            // below finds them with children.
            if (EvaluateLocationType(fileSystemObject, assignProtectionLevels))
            {
                return;
            }

            // For a refresh operation we want to use the existing tree and not load anything fresh from disk
            if (fileSystemObject.Children.Count > 0)
            {
                childSequence = fileSystemObject.Children;
                // Existing children are already in the tree, so ProcessChildren must not add them
                // a second time.
                addingToFolder = false;
            }
            else
            {
                // Load children differently depending on the current location type
                childSequence = GetChildren(fileSystemObject);
                // If nothing is returned, stop loading
                if (childSequence == null)
                    return;
            }

            try
            {
                // ToList runs a lazy sequence from GetChildren, such as the filtered project
                // query, inside the try, so read errors are wrapped too; it also gives a fixed
                // list to iterate while the tree is changed.
                foreach (var child in childSequence.ToList())
                {
                    ProcessChildren(fileSystemObject, addingToFolder, child, assignProtectionLevels);
                }
            }
            catch (Exception e)
            {
                // The inner message is copied into the new message and the original exception kept
                // as InnerException.
                throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, Resources.SsisSourceProviderBase_While_processing___0_____1_, fileSystemObject.FullPath, e.Message), e);
            }
        }

        /// <summary>
        /// Chooses the child source from the location type and, for folders, from the storage
        /// location. Any combination not handled returns null, which LoadChildren treats as nothing
        /// to load.
        /// </summary>
        private IEnumerable<FileSystemObject> GetChildren(FileSystemObject fileSystemObject)
        {
            switch (fileSystemObject.SsisLocationType)
            {
                case FileSystemObjectType.Folder:
                case FileSystemObjectType.FileSystem:
                {
                    switch (fileSystemObject.Location)
                    {
                        // Server and msdb folders get their children from the subclass, the same
                        // as a server instance.
                        case PackageLocation.SqlServer:
                        case PackageLocation.SqlServerMsdb:
                        {
                            // Load packages and folders from a SQL Server instance
                            return LoadSqlServerInstanceChildren(fileSystemObject);
                        }
                        case PackageLocation.FileSystem:
                        {
                            // Load packages and folders from the disk
                            return FileSystemHelper.LoadChildrenOfFolder(fileSystemObject.FullPath);
                        }
                    }
                    // A folder with any other location, such as ProjectDeployment, falls out of
                    // the switch and gets null.
                    break;
                }
                case FileSystemObjectType.OfflinePackage:
                {
                    if (fileSystemObject.Location == PackageLocation.ProjectDeployment)
                    {
                        // The deployment file node takes the project wrapper's version before
                        // loading, so it keeps that version even if the load fails.
                        fileSystemObject.SqlServerVersion = _projectWrapper.SqlServerVersion;
                        try
                        {
                            return _projectWrapper.LoadPackagesFromCompiledSsisProject(fileSystemObject.FullPath, fileSystemObject.Password);
                        }
                        catch (PackageEncryptedException)
                        {
                            // An encrypted deployment is marked as encrypted with the user key and
                            // shown with no children, instead of failing the whole tree load.
                            fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.EncryptSensitiveWithUserKey;
                            return Enumerable.Empty<FileSystemObject>();
                        }
                        
                    }
                    // An offline package outside a project deployment has no children.
                    break;
                }
                case FileSystemObjectType.OfflineProject:
                {
                    // Only project items whose path ends in .dtsx count as packages, while
                    // templates need only a non-null path; both queries are lazy and run when
                    // LoadChildren calls ToList.
                    var packages = PackageHelper.LoadPackagesFromSsisProject(fileSystemObject.FullPath).Where(x => x.FullPath != null && x.FullPath.EndsWith(PackageExtension, StringComparison.OrdinalIgnoreCase));
                    var templates = PackageHelper.LoadTemplatesFromSsisProject(fileSystemObject.FullPath).Where(x => x.FullPath != null);
                    return packages.Concat(templates);
                }
                case FileSystemObjectType.OfflineSolution:
                {
                    return PackageHelper.LoadProjectsFromSsisSolution(fileSystemObject.FullPath);
                }
                case FileSystemObjectType.SqlServerInstance:
                {
                    return LoadSqlServerInstanceChildren(fileSystemObject);
                }
            }
            return null;
        }

        /// <summary>
        /// Runs before any recursion, so a root instance has its version by the time
        /// GetImplicitSqlServerVersion looks it up for descendants.
        /// </summary>
        private void CheckRootVersionAssignment(FileSystemObject fileSystemObject, bool assignProtectionLevels)
        {
            // Detection runs only while IsSqlServerVersionKnown is false for the instance.
            if (fileSystemObject.SsisLocationType == FileSystemObjectType.SqlServerInstance && !fileSystemObject.IsSqlServerVersionKnown)
            {
                AssignSqlServerVersion(fileSystemObject, assignProtectionLevels);

                // An instance whose detected version is not in AllowedVersions is rejected before
                // any of its children are read.
                if (!AllowedVersions.Contains(fileSystemObject.SqlServerVersion))
                {
                    throw new InvalidOperationException(Resources.SsisSourceProviderBase_The_selected_data_store_can_only_be_accessed_with_the_correct_version__Please_choose_the_relevant_source_version_to_read_data_from_this_store_);
                }
            }

            if (fileSystemObject.SsisLocationType == FileSystemObjectType.OfflineProject || fileSystemObject.SsisLocationType == FileSystemObjectType.OfflinePackage)
            {
                // Offline projects and packages get their version here only when the filter is
                // empty or lists their full path.
                if (PackagesToCheckProtectionLevel.Count == 0 || PackagesToCheckProtectionLevel.Contains(fileSystemObject.FullPath))
                {
                    AssignSqlServerVersion(fileSystemObject, assignProtectionLevels);
                }
            }
        }

        /// <summary>
        /// Returns true when LoadChildren must stop at this node; invalid entries always stop, and
        /// catalog containers never do.
        /// </summary>
        private bool EvaluateLocationType(FileSystemObject fileSystemObject, bool assignProtectionLevels)
        {
            switch (fileSystemObject.SsisLocationType)
            {
                case FileSystemObjectType.Invalid:
                {
                    return true;
                }
                case FileSystemObjectType.OfflinePackage:
                case FileSystemObjectType.CatalogPackage:
                {
                    if (assignProtectionLevels)
                    {
                        if (PackagesToCheckProtectionLevel.Count == 0 || PackagesToCheckProtectionLevel.Contains(fileSystemObject.FullPath))
                        {
                            AssignSqlServerVersion(fileSystemObject, assignProtectionLevels);
                            // The known flag comes from comparing the enum value against
                            // SqlServer2000 by its order.
                            fileSystemObject.IsSqlServerVersionKnown = fileSystemObject.SqlServerVersion >= SqlServerVersion.SqlServer2000;
                        }
                    }
                    // A package is a leaf unless it is an .ispac file in a project deployment. For
                    // "x.ispac" with location ProjectDeployment this returns false and GetChildren
                    // opens the file; for "a.dtsx" it returns true.
                    return !(fileSystemObject.Location == PackageLocation.ProjectDeployment && fileSystemObject.FullPath.EndsWith(ProjectDeploymentExtension, StringComparison.OrdinalIgnoreCase));
                }
                case FileSystemObjectType.CatalogProject:
                case FileSystemObjectType.CatalogFolder:
                case FileSystemObjectType.CatalogEnvironment:
                {
                    // Catalog containers are filled only while they have no children, passing 0 as
                    // the second argument; a refresh with existing children skips the catalog
                    // call.
                    if (_catalogWrapper != null && _catalogWrapper.IsSupported &&
                        fileSystemObject.Children.Count == 0)
                    {
                        _catalogWrapper.LoadCatalogChildren(fileSystemObject, 0);
                    }
                    break;
                }
            }
            return false;
        }

        /// <summary>
        /// Adds a freshly loaded child to its parent and versions it when protection levels are
        /// requested and the filter allows, then recurses. On a refresh the child is already in the
        /// tree and only the recursion runs.
        /// </summary>
        private void ProcessChildren(FileSystemObject fileSystemObject, bool adding, FileSystemObject child, bool assignProtectionLevels)
        {
            if (adding)
            {
                fileSystemObject.Children.Add(child);
                if (assignProtectionLevels)
                {
                    // The filter is checked against the parent's path, so listing a project's path
                    // versions each of its direct children as they are added.
                    if (PackagesToCheckProtectionLevel.Count == 0 || PackagesToCheckProtectionLevel.Contains(fileSystemObject.FullPath))
                    {
                        AssignSqlServerVersion(child, assignProtectionLevels);
                        fileSystemObject.IsSqlServerVersionKnown = fileSystemObject.SqlServerVersion >= SqlServerVersion.SqlServer2000;
                    }
                }
            }
            // Recurse
            LoadChildren(child, assignProtectionLevels);
        }

        /// <summary>
        /// Walks Parent links from the object's parent to the topmost ancestor and returns that
        /// root's version only if the root is a SQL Server instance. For package, then folder, then
        /// instance, the loop moves from the folder to the instance and returns its version; an
        /// object with no parent yields null.
        /// </summary>
        private static SqlServerVersion? GetImplicitSqlServerVersion(FileSystemObject fileSystemObject)
        {
            // Find the root object for this sub-tree
            var parentRoot = fileSystemObject.Parent;
            while (parentRoot != null && parentRoot.Parent != null)
            {
                parentRoot = parentRoot.Parent;
            }
            if (parentRoot != null && parentRoot.SsisLocationType == FileSystemObjectType.SqlServerInstance)
            {
                return parentRoot.SqlServerVersion;
            }
            return null;
        }

        #region Helper methods

        /// <summary>
        /// Public so callers can version a single node outside a tree load; it switches on the
        /// location type to pick the version source.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "TODO: Clean this up")]
        public void AssignSqlServerVersion(FileSystemObject fileSystemObject, bool assignProtectionLevels)
        {
            if (fileSystemObject == null)
                throw new ArgumentNullException("fileSystemObject");

            log.InfoFormat("Assigning SQL Server version for '{0}'", fileSystemObject.FullPath);

            try
            {
                switch (fileSystemObject.SsisLocationType)
                {
                    case FileSystemObjectType.Folder:
                    case FileSystemObjectType.FileSystem:
                    {
                        // Folders take the version of their root server instance, or Unknown when
                        // the tree has no instance at its root; folders never carry a protection
                        // level.
                        var version = GetImplicitSqlServerVersion(fileSystemObject);
                        fileSystemObject.SqlServerVersion = version.HasValue ? version.Value : SqlServerVersion.Unknown;
                        fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                        break;
                    }
                    case FileSystemObjectType.SqlServerInstance:
                    {
                        // The version is detected from the instance's own connection string.
                        fileSystemObject.SqlServerVersion = SqlServerVersionDetector.GetSqlServerVersion(fileSystemObject.ConnectionString);
                        fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                        break;
                    }
                    case FileSystemObjectType.CatalogFolder:
                    case FileSystemObjectType.CatalogEnvironment:
                    {
                        // Catalog folders and environments share the catalog's version and have no
                        // protection level of their own.
                        fileSystemObject.SqlServerVersion = _catalogWrapper.ProviderSqlServerVersion;
                        fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                        break;
                    }
                    case FileSystemObjectType.CatalogProject:
                    case FileSystemObjectType.CatalogPackage:
                    {
                        fileSystemObject.SqlServerVersion = _catalogWrapper.ProviderSqlServerVersion;
                        // Catalog projects and packages read their protection level through the
                        // subclass's content only when levels are requested.
                        if (assignProtectionLevels)
                        {
                            AssignPackageProtectionLevel(fileSystemObject);
                        }
                        break;
                    }
                    case FileSystemObjectType.OfflineProject:
                    {
                        // Offline projects read both values through PackageHelper; the protection
                        // level is read only when requested.
                        fileSystemObject.SqlServerVersion = PackageHelper.GetProjectVersion(fileSystemObject);
                        if (assignProtectionLevels)
                        {
                            fileSystemObject.PackageProtectionLevel = PackageHelper.GetProjectProtectionLevel(fileSystemObject);
                        }
                        break;
                    }
                    case FileSystemObjectType.OfflineSolution:
                    {
                        // A solution takes its version from PackageHelper and never has a
                        // protection level.
                        fileSystemObject.SqlServerVersion = PackageHelper.GetSolutionVersion(fileSystemObject);
                        fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                        break;
                    }
                    // Remaining types, such as offline packages, first inherit from a root server
                    // instance and otherwise read the package file.
                    default:
                    {
                        var version = GetImplicitSqlServerVersion(fileSystemObject);
                        // A package under a server instance inherits that instance's version and
                        // gets its protection level from subclass content, without touching the
                        // disk.
                        if (version.HasValue)
                        {
                            fileSystemObject.SqlServerVersion = version.Value;
                            if (assignProtectionLevels)
                            {
                                AssignPackageProtectionLevel(fileSystemObject);
                            }
                            break;
                        }
                        if (fileSystemObject.Location == PackageLocation.ProjectDeployment)
                        {
                            // offline compiled project
                            fileSystemObject.SqlServerVersion = _projectWrapper.SqlServerVersion;
                            fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                        }
                        // Any failure reading the file is caught here and leaves both values
                        // Unknown, so one unreadable file does not stop the tree load.
                        try
                        {
                            AssignPackageFileSsisVersion(fileSystemObject);
                        }
                        catch
                        {
                            // The file is not there or unable to be read, so the version stays unknown
                            fileSystemObject.SqlServerVersion = SqlServerVersion.Unknown;
                            fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                        }
                        break;
                    }
                }
            }
            catch (InvalidDataException e)
            {
                // Package file version not detected - mark the SQL Server version as unknown.
                log.Error("Error while assigning SQL Server version", e);
                fileSystemObject.SqlServerVersion = SqlServerVersion.Unknown;
                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
            }
            catch (Exception e)
            {
                log.Error("Error while assigning SQL Server version", e);
                // Any other exception is logged and rethrown unchanged; during LoadChildren it is
                // then wrapped with the node's path.
                throw;
            }
        }

        /// <summary>
        /// Reads version and protection level straight from a package file on disk. A null or
        /// whitespace path leaves both values Unknown without any file access.
        /// </summary>
        private static void AssignPackageFileSsisVersion(FileSystemObject fileSystemObject)
        {
            log.InfoFormat("Assigning package file SSIS version to '{0}'", fileSystemObject.FullPath);

            if( string.IsNullOrWhiteSpace(fileSystemObject.FullPath))
            {
                fileSystemObject.SqlServerVersion = SqlServerVersion.Unknown;
                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                return;
            }

            // The whole file is read into memory once, null characters are stripped, and the same
            // text feeds both the version and the protection detection.
            var packageContents = File.ReadAllText(fileSystemObject.FullPath).RemoveNullCharacters();

            fileSystemObject.SqlServerVersion = PackageHelper.GetPackageSsisVersion(packageContents);
            AssignPackageProtectionLevel(fileSystemObject, packageContents);
        }

        /// <summary>
        /// Finds the protection level of a package whose content the subclass supplies, such as
        /// server and catalog packages.
        /// </summary>
        private void AssignPackageProtectionLevel(FileSystemObject fileSystemObject)
        {
            log.InfoFormat("Assigning protection level to '{0}'", fileSystemObject.FullPath);
            // DenaliCtp3 packages are marked as encrypted with the user key without reading any
            // content.
            if (fileSystemObject.SqlServerVersion == SqlServerVersion.DenaliCtp3)
            {
                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.EncryptSensitiveWithUserKey;
                return;
            }

            string packageContents;
            try
            {
                // Content is fetched only when the package's version is allowed. Otherwise null
                // reaches the overload below, which records Unknown.
                packageContents = GetAllowedVersionedPackageContent(fileSystemObject);
            }
            catch (PackageEncryptedException)
            {
                // The two exceptions caught here become protection levels; any other exception
                // from the subclass propagates.
                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.EncryptSensitiveWithUserKey;
                return;
            }
            catch (PackageProtectedWithServerStorageException)
            {
                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.ServerStorage;
                return;
            }

            AssignPackageProtectionLevel(fileSystemObject, packageContents);
        }

        /// <summary>
        /// Null or empty content means the level cannot be read and is set to Unknown; otherwise
        /// PackageHelper parses the text.
        /// </summary>
        private static void AssignPackageProtectionLevel(FileSystemObject fileSystemObject, string packageFileContents)
        {
            if (String.IsNullOrEmpty(packageFileContents))
            {
                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                return;
            }

            PackageHelper.AssignPackageProtectionLevel(fileSystemObject, packageFileContents);
        }

        /// <summary>
        /// Gets the package contents if its <see cref="SqlServerVersion"/> is allowed by this source.
        /// </summary>
        private string GetAllowedVersionedPackageContent(FileSystemObject fileSystemObject)
        {
            // With AllowedVersions holding only one version, a package reporting another version
            // returns null without calling the subclass.
            return AllowedVersions.Contains(fileSystemObject.SqlServerVersion) ? GetVersionedPackageContent(fileSystemObject) : null;
        }

        /// <summary>
        /// Loads packages and child folders in an sql server instance.
        /// </summary>
        protected abstract IEnumerable<FileSystemObject> LoadSqlServerInstanceChildren(FileSystemObject fileSystemObject);

        /// <summary>
        /// Loads the contents of the package file
        /// </summary>
        protected abstract string GetVersionedPackageContent(FileSystemObject fileSystemObject);

        #endregion

        #region Abstract methods

        /// <summary>
        /// Returns true if there is an available SSIS Catalog, for example, with SQL SErver 2012 SSIS.
        /// </summary>
        public abstract bool IsCatalogAvailable { get; }

        /// <summary>
        /// Loading packages, checking passwords and reading or writing properties on loaded objects
        /// are left to subclasses, which receive and return plain objects.
        /// </summary>
        public abstract object LoadPackage(FileSystemObject fileSystemObject);
        public abstract object LoadPackage(FileSystemObject fileSystemObject, out object associatedProject);
        public abstract PasswordValidationState CheckPasswordFor(FileSystemObject fileSystemObject);
        public abstract void SetProperty(object project, object dtsObject, string propertyPath, object value);
        public abstract object GetProperty(object project, object dtsObject, string propertyPath);
        public abstract object GetObject(object project, object dtsObject, string objectPath);
        #endregion

        #region Static Methods for detecting types

        /// <summary>
        /// True only for a non-empty name whose extension equals .dtsx, ignoring case; a name that
        /// makes Path.GetExtension throw ArgumentException, such as one with invalid path
        /// characters, gives false.
        /// </summary>
        private static bool IsPackageName(string name)
        {
            try
            {
                return !string.IsNullOrEmpty(name) &&
                       string.Equals(Path.GetExtension(name), PackageExtension,
                           StringComparison.OrdinalIgnoreCase);
            }
            catch (ArgumentException)
            {
                // probably a File System URI, Path.GetExtension does not support this as of .NET 4.0
                return false;
            }
        }

        /// <summary>
        /// Same test as IsPackageName, for the .dtsxp template extension.
        /// </summary>
        private static bool IsExecutableTemplateName(string name)
        {
            try
            {
                return !string.IsNullOrEmpty(name) &&
                       string.Equals(Path.GetExtension(name), ExecutableTemplateExtension,
                           StringComparison.OrdinalIgnoreCase);
            }
            catch (ArgumentException)
            {
                // probably a File System URI, Path.GetExtension does not support this as of .NET 4.0
                return false;
            }
        }

        /// <summary>
        /// Same test as IsPackageName, for the .dtproj project extension.
        /// </summary>
        private static bool IsProjectName(string name)
        {
            try
            {
                return !string.IsNullOrEmpty(name) &&
                       string.Equals(Path.GetExtension(name), ProjectFileExtension,
                           StringComparison.OrdinalIgnoreCase);
            }
            catch (ArgumentException)
            {
                // probably a File System URI, Path.GetExtension does not support this as of .NET 4.0
                return false;
            }
        }

        /// <summary>
        /// Same test as IsPackageName, for the .ispac deployment extension.
        /// </summary>
        private static bool IsCompiledProjectName(string name)
        {
            try
            {
                return !string.IsNullOrEmpty(name) &&
                       string.Equals(Path.GetExtension(name), ProjectDeploymentExtension,
                           StringComparison.OrdinalIgnoreCase);
            }
            catch (ArgumentException)
            {
                // probably a File System URI, Path.GetExtension does not support this as of .NET 4.0
                return false;
            }
        }

        #endregion

        #region instance methods for detecting types

        /// <summary>
        /// Returns true if this file system object is an executable template.
        /// </summary>
        public static bool IsExecutableTemplate(FileSystemObject fileSystemObject)
        {
            // Either the display name or the full path may carry the extension, so a node named
            // "Load" whose path ends in ".dtsxp" counts; null gives false.
            return fileSystemObject == null ? false : IsExecutableTemplateName(fileSystemObject.Name) || IsExecutableTemplateName(fileSystemObject.FullPath);
        }

        /// <summary>
        /// Returns true if this file system object is a package.
        /// </summary>
        public static bool IsPackage(FileSystemObject fileSystemObject)
        {
            // Any object stored on SQL Server or in msdb counts as a package regardless of its
            // name; other objects need .dtsx on the name or the path.
            return fileSystemObject == null ? false :
                                                  (fileSystemObject.Location == PackageLocation.SqlServer || fileSystemObject.Location == PackageLocation.SqlServerMsdb) ||
                                                  IsPackageName(fileSystemObject.Name) || IsPackageName(fileSystemObject.FullPath);
        }

        /// <summary>
        /// Returns true if this file system object is a package or an executable template.
        /// </summary>
        public static bool IsPackageOrExecutableTemplate(FileSystemObject fileSystemObject)
        {
            // True when either IsPackage or IsExecutableTemplate holds for the object; null gives
            // false.
            return fileSystemObject == null ? false :
                                                  (fileSystemObject.Location == PackageLocation.SqlServer || fileSystemObject.Location == PackageLocation.SqlServerMsdb) ||
                                                  IsPackage(fileSystemObject) || IsExecutableTemplate(fileSystemObject);
        }

        /// <summary>
        /// Returns true if this file system object is an SSIS project.
        /// </summary>
        public static bool IsProject(FileSystemObject fileSystemObject)
        {
            // Objects stored on SQL Server or in msdb are never projects, even if the name ends in
            // .dtproj.
            return fileSystemObject != null &&
                       fileSystemObject.Location != PackageLocation.SqlServer &&
                       fileSystemObject.Location != PackageLocation.SqlServerMsdb &&
                   (IsProjectName(fileSystemObject.Name) || IsProjectName(fileSystemObject.FullPath));
        }

        /// <summary>
        /// Returns true if this file system object is a compiled SSIS project.
        /// </summary>
        public static bool IsCompiledProject(FileSystemObject fileSystemObject)
        {
            // Objects stored on SQL Server or in msdb are never compiled projects, even if the
            // name ends in .ispac.
            return fileSystemObject != null &&
                       fileSystemObject.Location != PackageLocation.SqlServer &&
                       fileSystemObject.Location != PackageLocation.SqlServerMsdb &&
                   (IsCompiledProjectName(fileSystemObject.Name) || IsCompiledProjectName(fileSystemObject.FullPath));
        }

        #endregion
    }
}
