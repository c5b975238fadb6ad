using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Data.SqlClient;
using System.Linq;
using System.IO;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Management.IntegrationServices;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.Common.Providers.Ssis2017.Models;
using GarbeNix.Common.Sql.Exceptions;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Sql.Models;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Sql.Properties;

namespace GarbeNix.Common.Providers.Ssis2017
{
    /// <summary>
    /// Exported through MEF as the SSIS 2017 implementation of ISsisCatalogWrapper. It builds a
    /// tree of catalog, folder, project and package nodes whose FullPath parts are joined by
    /// CatalogPathSeparator.
    /// </summary>
    [Export(typeof(ISsisCatalogWrapper))]
    public sealed class SsisCatalogWrapper : ISsisCatalogWrapper
    {
        #region Constants

        /// <summary>
        /// Example: server "SRV", catalog "SSISDB", folder "F", project "P" and package "a.dtsx"
        /// give the path "SRV|||SSISDB|||F|||P|||a.dtsx". A name containing "|||" would therefore
        /// split into extra parts.
        /// </summary>
        public const string CatalogPathSeparator = "|||";
        private const string CommonCatalogName = "SSISDB";
        /// <summary>
        /// This is the protection level recorded on every browse-tree node. It is independent of
        /// the runtime level below.
        /// </summary>
        private const GarbeNix.Common.Enums.SsisPackageProtectionLevel CommonSsisPackageProtectionLevel = GarbeNix.Common.Enums.SsisPackageProtectionLevel.EncryptSensitiveWithPassword;
        /// <summary>
        /// This is applied to every package and project opened here before they are saved or
        /// returned.
        /// </summary>
        private const Microsoft.SqlServer.Dts.Runtime.DTSProtectionLevel CommonProtectionLevel = Microsoft.SqlServer.Dts.Runtime.DTSProtectionLevel.EncryptSensitiveWithUserKey;

        #endregion

        #region Public Properties

        /// <summary>
        /// A probe that swallows every exception. Each read calls DependencyManager.Initialize
        /// again.
        /// </summary>
        public bool IsSupported
        {
            get
            {
                try
                {
                    // Attempt to initialize the dependencies required for SSIS
                    DependencyManager.Initialize();

                    // If we are able to initialize dependencies, the wrapper is supported
                    return true;
                }
                catch
                {
                    // Initialization failed, the wrapper will not function
                    return false;
                }
            }
        }

        public SqlServerVersion ProviderSqlServerVersion
        {
            get
            {
                return SqlServerVersion.Sql2017;
            }
        }

        #endregion

        #region Public Methods

        public IEnumerable<FileSystemObject> LoadSsisCatalogContents(string catalogServerName)
        {
            return LoadSsisCatalogContents(catalogServerName, 0);
        }

        /// <summary>
        /// A timeout of 0 or less keeps the SqlConnectionStringBuilder default. The connection uses
        /// Windows integrated security, and the connection string is copied onto every node.
        /// </summary>
        public IEnumerable<FileSystemObject> LoadSsisCatalogContents(string catalogServerName, int connectTimeoutInSeconds)
        {
            if (string.IsNullOrWhiteSpace(catalogServerName)) { throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName"); }

            // Build the connection string
            var builder = new SqlConnectionStringBuilder
            {
                DataSource = catalogServerName,
                InitialCatalog = CommonCatalogName,
                IntegratedSecurity = true
            };

            // If the timeout has been specified, use it
            if (connectTimeoutInSeconds > 0)
            {
                builder.ConnectTimeout = connectTimeoutInSeconds;
            }

            // Get the complete connection string
            var connectionString = builder.ConnectionString;

            // Using a temporary connection
            using (var connection = new SqlConnection(connectionString))
            {
                // Create our ssis wrapper object
                var ssis = new IntegrationServices(connection);

                // If there are zero catalogs, return an empty result
                if (ssis.Catalogs == null || ssis.Catalogs.Count < 1) { return Enumerable.Empty<FileSystemObject>(); }

                // Get the version
                var version = GetSsisCatalogVersion(ssis);

                // For each catalog
                var results = new List<FileSystemObject>();
                // A catalog that throws while it is being built is left out, and the remaining
                // catalogs are still returned.
                foreach (var catalog in ssis.Catalogs.ToList())
                {
                    try
                    {
                        // Create our object
                        var catalogObject = new FileSystemObject(
                            ssis.Name + CatalogPathSeparator + catalog.Name,
                            catalog.Name,
                            0,
                            FileSystemObjectType.SsisCatalog,
                            DateTime.MinValue,
                            DateTime.MinValue,
                            true,
                            Enumerable.Empty<FileSystemObject>(),
                            PackageLocation.SsisCatalog)
                        {
                            ConnectionString = connectionString,
                            SqlServerVersion = version,
                            IsSqlServerVersionKnown = true,
                            PackageProtectionLevel = CommonSsisPackageProtectionLevel,
                        };

                        // Populate the folders in this catalog
                        PopulateCatalogFolders(catalog, catalogObject, version, connectionString);

                        // Add this catalog to the results
                        results.Add(catalogObject);
                    }
                    catch (Exception)
                    {
                        // An error occurred
                    }
                }

                // Return the catalogs
                return results;
            }
        }

        /// <summary>
        /// An empty catalogName falls back to SSISDB, but a whitespace-only name is passed through
        /// unchanged. No connect timeout is set here.
        /// </summary>
        public SqlServerVersion GetSsisCatalogVersion(string catalogServerName, string catalogName)
        {
            // Verify we have a value for the server.
            if (string.IsNullOrWhiteSpace(catalogServerName))
                throw new ArgumentException("Value cannot be null or whitespace.", "catalogServerName");

            // Verify we have a value for the catalog name.  Use the default if we don't.
            if (string.IsNullOrEmpty(catalogName))
                catalogName = CommonCatalogName;

            // Build the connection string
            var builder = new SqlConnectionStringBuilder
            {
                DataSource = catalogServerName,
                InitialCatalog = catalogName,
                IntegratedSecurity = true,
            };

            // Create a temporary connection
            using (var connection = new SqlConnection(builder.ConnectionString))
            {
                // Get the version
                return GetSsisCatalogVersion(new IntegrationServices(connection));
            }
        }

        /// <summary>
        /// The major version number is mapped through ToSqlServerVersion. A missing connection or
        /// version gives Unknown instead of throwing.
        /// </summary>
        private static SqlServerVersion GetSsisCatalogVersion(IntegrationServices integrationServices)
        {
            // Verify our object is valid
            if (integrationServices == null) { throw new ArgumentNullException("integrationServices"); }

            // Get the version
            return integrationServices.Connection?.ServerVersion?.Major.ToSqlServerVersion() ?? SqlServerVersion.Unknown;
        }

        /// <summary>
        /// Each folder is added only after its projects are filled in. A folder whose population
        /// throws is dropped entirely, not added half-filled.
        /// </summary>
        private void PopulateCatalogFolders(Catalog catalog, FileSystemObject catalogObject, SqlServerVersion sqlServerVersion,
            string integrationServicesConnectionString)
        {
            // For each folder in the catalog
            foreach (var folder in catalog.Folders.ToList())
            {
                try
                {
                    // Create our object
                    var folderObject = new FileSystemObject(
                        catalogObject.FullPath + CatalogPathSeparator + folder.Name,
                        folder.Name,
                        0,
                        FileSystemObjectType.SsisCatalogFolder,
                        DateTime.MinValue,
                        DateTime.MinValue,
                        true,
                        Enumerable.Empty<FileSystemObject>(),
                        PackageLocation.SsisCatalog)
                    {
                        ConnectionString = integrationServicesConnectionString,
                        SqlServerVersion = sqlServerVersion,
                        IsSqlServerVersionKnown = true,
                        PackageProtectionLevel = CommonSsisPackageProtectionLevel,
                    };

                    // Send these folders to get the packages within
                    PopulateFolderProjects(folder, folderObject, sqlServerVersion, integrationServicesConnectionString);

                    // Add this folder as a child node in the result file system entry
                    catalogObject.Children.Add(folderObject);
                }
                catch (Exception)
                {
                    // Failed to retrieve projects
                }
            }
        }

        /// <summary>
        /// Project nodes take the project's LastDeployedTime, converted to local time, as their
        /// modified time.
        /// </summary>
        private static void PopulateFolderProjects(CatalogFolder catalogFolder, FileSystemObject catalogFolderObject, SqlServerVersion sqlServerVersion,
            string integrationServicesConnectionString)
        {
            // For each project in the folder
            foreach (var project in catalogFolder.Projects.ToList())
            {
                try
                {
                    // Create our object
                    var projectObject = new FileSystemObject(
                        catalogFolderObject.FullPath + CatalogPathSeparator + project.Name,
                        project.Name,
                        0,
                        FileSystemObjectType.SsisCatalogProject,
                        DateTime.MinValue,
                        project.LastDeployedTime.LocalDateTime,
                        true,
                        Enumerable.Empty<FileSystemObject>(),
                        PackageLocation.SsisCatalog)
                    {
                        ConnectionString = integrationServicesConnectionString,
                        SqlServerVersion = sqlServerVersion,
                        IsSqlServerVersionKnown = true,
                        PackageProtectionLevel = CommonSsisPackageProtectionLevel,
                    };

                    // Send these projects to get the packages within
                    PopulateProjectPackages(project, projectObject, sqlServerVersion, integrationServicesConnectionString);

                    // Add this project as a child node in the result file system entry
                    catalogFolderObject.Children.Add(projectObject);
                }
                catch (Exception)
                {
                    // Failed to retrieve packages
                }
            }
        }

        /// <summary>
        /// Package nodes reuse the project's deployment time, since a package has no time of its
        /// own here. The false argument sets the node's flag differently from the container nodes,
        /// which pass true.
        /// </summary>
        private static void PopulateProjectPackages(ProjectInfo projectInfo, FileSystemObject projectInfoObject, SqlServerVersion sqlServerVersion,
            string integrationServicesConnectionString)
        {
            // For each package within the project
            foreach (var packageInfo in projectInfo.Packages.ToList())
            {
                // Entries are created only from the names already listed, so no package content is
                // loaded while the tree is browsed.
                try
                {
                    // Create our object
                    var package = new FileSystemObject(
                        projectInfoObject.FullPath + CatalogPathSeparator + packageInfo.Name,
                        packageInfo.Name,
                        0,
                        FileSystemObjectType.SsisPackageInCatalog,
                        DateTime.MinValue,
                        projectInfo.LastDeployedTime.LocalDateTime,
                        false,
                        Enumerable.Empty<FileSystemObject>(),
                        PackageLocation.SsisCatalog)
                    {
                        ConnectionString = integrationServicesConnectionString,
                        SqlServerVersion = sqlServerVersion,
                        IsSqlServerVersionKnown = true,
                        PackageProtectionLevel = CommonSsisPackageProtectionLevel,
                    };

                    // Add this package as a child node in the result file system entry
                    projectInfoObject.Children.Add(package);
                }
                catch (Exception)
                {
                    // Failed to create the package entry
                }
            }
        }

        public string LoadPackageXmlFromSsisCatalog(
            string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string packageName, string projectPassword)
        {
            return LoadPackageXmlFromSsisCatalog(catalogServerName, catalogName, catalogFolderName, catalogProjectName, packageName, projectPassword, 0);
        }

        public string LoadPackageXmlFromSsisCatalog(
            string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string packageName, string projectPassword, int connectTimeoutInSeconds)
        {
            // Verify we have values
            if (string.IsNullOrWhiteSpace(catalogServerName)) { throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName"); }
            if (string.IsNullOrWhiteSpace(catalogName)) { throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName"); }
            if (string.IsNullOrWhiteSpace(catalogFolderName)) { throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName"); }
            if (string.IsNullOrWhiteSpace(catalogProjectName)) { throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName"); }
            if (string.IsNullOrWhiteSpace(packageName)) { throw new ArgumentException("The package name must not be null, empty, or whitespace.", "packageName"); }

            // Retrieve the package information
            var packageResult = LoadPackageObjectFromSsisCatalog(catalogServerName, catalogName, catalogFolderName, catalogProjectName, packageName, projectPassword, connectTimeoutInSeconds, null);

            // Set the protection level so sensitive contents are encrypted with the user key.
            packageResult.Package.ProtectionLevel = CommonProtectionLevel;

            // Save the package to xml
            string packageXml;
            // The null argument means no IDTSEvents sink receives save events.
            packageResult.Package.SaveToXML(out packageXml, null);

            // Return the package XML
            return packageXml;
        }

        public object LoadPackageFromSsisCatalog(
            string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string packageName, string projectPassword)
        {
            return LoadPackageFromSsisCatalog(catalogServerName, catalogName, catalogFolderName, catalogProjectName, packageName, projectPassword, 0);
        }

        public object LoadPackageFromSsisCatalog(
            string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string packageName, string projectPassword, int connectTimeoutInSeconds)
        {
            // Verify we have values
            if (string.IsNullOrWhiteSpace(catalogServerName)) { throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName"); }
            if (string.IsNullOrWhiteSpace(catalogName)) { throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName"); }
            if (string.IsNullOrWhiteSpace(catalogFolderName)) { throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName"); }
            if (string.IsNullOrWhiteSpace(catalogProjectName)) { throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName"); }
            if (string.IsNullOrWhiteSpace(packageName)) { throw new ArgumentException("The package name must not be null, empty, or whitespace.", "packageName"); }

            // Retrieve the package
            var packageResult = LoadPackageObjectFromSsisCatalog(catalogServerName, catalogName, catalogFolderName, catalogProjectName, packageName, projectPassword, connectTimeoutInSeconds, null);

            // Return the result
            return packageResult.Package;
        }

        /// <summary>
        /// Returns the same package as the overload above, and the caller also receives the open
        /// project. The caller must dispose that project.
        /// </summary>
        public object LoadPackageFromSsisCatalog(
            string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string packageName, string projectPassword, int connectTimeoutInSeconds, out object associatedProject)
        {
            // Assigned first so the out parameter has a value even when validation throws.
            associatedProject = null;

            // Verify we have values
            if (string.IsNullOrWhiteSpace(catalogServerName)) { throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName"); }
            if (string.IsNullOrWhiteSpace(catalogName)) { throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName"); }
            if (string.IsNullOrWhiteSpace(catalogFolderName)) { throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName"); }
            if (string.IsNullOrWhiteSpace(catalogProjectName)) { throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName"); }
            if (string.IsNullOrWhiteSpace(packageName)) { throw new ArgumentException("The package name must not be null, empty, or whitespace.", "packageName"); }

            // Retrieve the package
            var packageResult = LoadPackageObjectFromSsisCatalog(catalogServerName, catalogName, catalogFolderName, catalogProjectName, packageName, projectPassword, connectTimeoutInSeconds, null, out associatedProject);

            // Return the result
            return packageResult.Package;
        }

        public IEnumerable<string> LoadProjectConnectionManagerNames(string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName,
            string projectPassword, int timeoutInSeconds)
        {
            // Verify we have values
            if (string.IsNullOrWhiteSpace(catalogServerName)) { throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName"); }
            if (string.IsNullOrWhiteSpace(catalogName)) { throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName"); }
            if (string.IsNullOrWhiteSpace(catalogFolderName)) { throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName"); }
            if (string.IsNullOrWhiteSpace(catalogProjectName)) { throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName"); }

            // Retrieve the package information
            var connectionManagerNames = new List<string>();
            // The project must be disposed after use. The using block owns it, and the names are
            // copied out first. These are ConnectionManager.Name values, whereas
            // LoadPackageObjectFromSsisCatalog collects StreamName.
            using (var project = LoadProject(catalogServerName, catalogName, catalogFolderName, catalogProjectName, projectPassword, timeoutInSeconds) as Microsoft.SqlServer.Dts.Runtime.Project)
            {
                // Retrieve the names
                connectionManagerNames.AddRange(project.ConnectionManagerItems.Select(x => x.ConnectionManager.Name));
            }

            // Return the names
            return connectionManagerNames;
        }

        public void LoadCatalogChildren(FileSystemObject fileSystemObject, int connectionTimeoutInSeconds)
        {
            // Verify our object exists
            if (fileSystemObject == null) { throw new ArgumentNullException("fileSystemObject"); }

            // Create a wrapper around the catalog path
            var wrapper = SsisCatalogPackageLocationWrapper.Create(fileSystemObject);
            // The lookup always returns the first catalog on the server. Folder and project
            // lookups then use the names carried by the wrapper.
            var catalog = FindCatalog(wrapper, connectionTimeoutInSeconds);

            // Get the version
            var currentVersion = GetSsisCatalogVersion(catalog.Parent);

            // Depending on the location type
            switch (fileSystemObject.SsisLocationType)
            {
                // For a catalog node, the FileSystemObject's own connection string is reused for
                // every child that is added.
                case FileSystemObjectType.SsisCatalog:
                    // Populate the folders in this catalog
                    PopulateCatalogFolders(catalog, fileSystemObject, currentVersion, fileSystemObject.ConnectionString);
                    break;
                case FileSystemObjectType.SsisCatalogFolder:
                    // Populate the projects in this folder
                    PopulateFolderProjects(FindFolder(catalog, wrapper), fileSystemObject, currentVersion, fileSystemObject.ConnectionString);
                    break;
                // Folder first, then project: each step throws its own not-found exception, naming
                // the missing level.
                case FileSystemObjectType.SsisCatalogProject:
                    // Populate the packages in this project
                    PopulateProjectPackages(FindProject(FindFolder(catalog, wrapper), wrapper), fileSystemObject, currentVersion, fileSystemObject.ConnectionString);
                    break;
            }
        }

        #endregion

        #region Static Wrapper Methods

        public static Catalog FindCatalog(SsisCatalogPackageLocationWrapper locationWrapper, int timeoutInSeconds = 0)
        {
            // Verify our object exists
            if (locationWrapper == null) { throw new ArgumentNullException("locationWrapper"); }

            // Find the catalog
            return FindCatalog(locationWrapper.SsisInstance, locationWrapper.CatalogName, timeoutInSeconds);
        }

        /// <summary>
        /// The connection string's InitialCatalog is catalogName. The catalog returned is the first
        /// one the server lists, not one matched by name. catalogName shapes the connection and the
        /// messages, not the pick.
        /// </summary>
        private static Catalog FindCatalog(string catalogServerName, string catalogName, int timeoutInSeconds)
        {
            // Build the connection string
            var builder = new SqlConnectionStringBuilder
            {
                DataSource = catalogServerName,
                InitialCatalog = catalogName,
                IntegratedSecurity = true
            };

            // If the timeout has been specified, use it
            if (timeoutInSeconds > 0)
            {
                builder.ConnectTimeout = timeoutInSeconds;
            }

            // Using a temporary connection
            using (var connection = new SqlConnection(builder.ConnectionString))
            {
                // Create our ssis wrapper object
                var ssis = new IntegrationServices(connection);

                // Find the desired catalog
                var catalog = ssis.Catalogs.FirstOrDefault();

                // If there are zero catalogs, throw a friendly error
                if (catalog == null) { throw new SsisCatalogNotFoundException(string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_There_weren_t_any_SSIS_Catalogs_found_for_the_server___0__, catalogServerName)); }

                // Return the value
                return catalog;
            }
        }

        public static CatalogFolder FindFolder(Catalog catalog, SsisCatalogPackageLocationWrapper locationWrapper)
        {
            // Verify our object exists
            if (locationWrapper == null) { throw new ArgumentNullException("locationWrapper"); }

            // Find the folder
            return FindFolder(catalog, locationWrapper.CatalogName, locationWrapper.FolderName);
        }

        /// <summary>
        /// Folder names are compared ordinal and case-insensitive, so "Sales" and "SALES" resolve
        /// to the same folder. The first match wins.
        /// </summary>
        private static CatalogFolder FindFolder(Catalog catalog, string catalogName, string folderName)
        {
            // Find the folder
            var folder = catalog.Folders.FirstOrDefault(x => string.Equals(x.Name, folderName, StringComparison.OrdinalIgnoreCase));

            // Verify the folder was found
            if (folder == null) { throw new SsisCatalogFolderNotFoundException(string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_The_folder___0___was_not_found_for_catalog___1___, folderName, catalogName)); }

            // Return the folder
            return folder;
        }

        /// <summary>
        /// Passes CatalogName into the parameter named catalogFolderName. That parameter is used
        /// only in the not-found message.
        /// </summary>
        private static ProjectInfo FindProject(CatalogFolder ssisFolder, SsisCatalogPackageLocationWrapper locationWrapper)
        {
            return FindProject(ssisFolder, locationWrapper.SsisInstance, locationWrapper.CatalogName, locationWrapper.ProjectName);
        }

        /// <summary>
        /// Project names are compared ordinal and case-insensitive, and the first match wins. The
        /// two name parameters only feed the exception message.
        /// </summary>
        private static ProjectInfo FindProject(CatalogFolder ssisFolder, string catalogServerName, string catalogFolderName, string catalogProjectName)
        {
            var project = ssisFolder.Projects.FirstOrDefault(x => string.Compare(x.Name, catalogProjectName, StringComparison.OrdinalIgnoreCase) == 0);
            if (project == null) { throw new SsisCatalogProjectNotFoundException(string.Format(
                System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_The_project___0___could_not_be_found_in_folder___1___on_server___2___, catalogProjectName, catalogFolderName, catalogServerName)); }
            return project;
        }

        #endregion

        /// <summary>
        /// Opens the project, finds the package whose stream name matches packageName ignoring
        /// case, and loads it if it is not yet loaded. The project is left open so that the package
        /// in the returned result stays usable. The result also carries
        /// the stream names of the project's connection managers, not their display names.
        /// </summary>
        internal SsisCatalogPackageResult LoadPackageObjectFromSsisCatalog(
            string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string packageName, string projectPassword, int timeoutInSeconds, IDTSEvents dtsEvents)
        {
            // Verify we have values
            if (string.IsNullOrWhiteSpace(packageName)) { throw new ArgumentException("The package name must not be null, empty, or whitespace.", "packageName"); }

            // Retrieve the project information
            var project = LoadProject(catalogServerName, catalogName, catalogFolderName, catalogProjectName, projectPassword, timeoutInSeconds) as Microsoft.SqlServer.Dts.Runtime.Project;
            {
                // Search for the package
                var packageItem = project?.PackageItems?.FirstOrDefault(x => string.Compare(x.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0);
                // The lookup uses StreamName, the package's file name inside the project, so
                // packageName must match that form.
                if (packageItem == null) { throw new SsisCatalogPackageNotFoundException(string.Format(
                    System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_The_package___0___could_not_be_found_within_project___1____folder___2____server___3___, packageName, catalogProjectName, catalogFolderName, catalogServerName)); }

                // Verify we need to load the package
                if (packageItem.State != PackageItemState.PackageLoaded)
                {
                    // Load the package without the password, since we don't know it, but it's not needed to load it.
                    packageItem.LoadPackage(dtsEvents);
                }

                // Retrieve our package
                var package = packageItem.Package;
                // LoadPackage can leave Package unset without throwing, so an empty result is
                // reported the same way as an unknown name.
                if (package == null) { throw new SsisCatalogPackageNotFoundException(string.Format(
                    System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_The_package___0___could_not_be_found_within_project___1____folder___2____server___3___, packageName, catalogProjectName, catalogFolderName, catalogServerName)); }

                // These names are captured while the project is open.
                List<string> projectConnectionManagerNames = new List<string>();
                projectConnectionManagerNames.AddRange(project.ConnectionManagerItems.Select(x => x.StreamName));

                // Parameters & Connection Managers are included as a part of the package not the project!
                return new SsisCatalogPackageResult(package, projectConnectionManagerNames);
            }
        }

        /// <summary>
        /// Variant that does not dispose the project. It hands the project back through
        /// associatedProject, and the caller takes ownership of it. associatedProject is assigned
        /// only when the package is found and loaded. Any exception leaves it unassigned.
        /// </summary>
        internal SsisCatalogPackageResult LoadPackageObjectFromSsisCatalog(
            string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string packageName, string projectPassword, int timeoutInSeconds, IDTSEvents dtsEvents, out object associatedProject)
        {
            // Verify we have values
            if (string.IsNullOrWhiteSpace(packageName)) { throw new ArgumentException("The package name must not be null, empty, or whitespace.", "packageName"); }

            // Retrieve the project information
            var project = LoadProject(catalogServerName, catalogName, catalogFolderName, catalogProjectName, projectPassword, timeoutInSeconds) as Microsoft.SqlServer.Dts.Runtime.Project;

            List<ConnectionManager> projectConnectionManagers = new List<ConnectionManager>();
            List<string> projectConnectionManagerNames = new List<string>();
            // Each comes from GarbeNix.Common.Helper. Stream names are collected here while the
            // project is open.
            project.ConnectionManagerItems.Each(x =>
            {
                projectConnectionManagers.Add(x.ConnectionManager);
                projectConnectionManagerNames.Add(x.StreamName);
            });
            projectConnectionManagers.Clear();

            // Search for the package
            var packageItem = project.PackageItems.FirstOrDefault(x => string.Compare(x.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0);
            // Unlike the overload above, project and PackageItems are not null-checked here. A
            // null result from the cast in LoadProject would throw NullReferenceException earlier,
            // at ConnectionManagerItems.
            if (packageItem == null) { throw new SsisCatalogPackageNotFoundException(string.Format(
                System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_The_package___0___could_not_be_found_within_project___1____folder___2____server___3___, packageName, catalogProjectName, catalogFolderName, catalogServerName)); }

            // Verify we need to load the package
            if (packageItem.State != PackageItemState.PackageLoaded)
            {
                // Load the package without the password, since we don't know it, but it's not needed to load it.
                packageItem.LoadPackage(dtsEvents);
            }

            // Retrieve our package
            var package = packageItem.Package;
            if (package == null) { throw new SsisCatalogPackageNotFoundException(string.Format(
                System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_The_package___0___could_not_be_found_within_project___1____folder___2____server___3___, packageName, catalogProjectName, catalogFolderName, catalogServerName)); }

            // Set the project output
            associatedProject = project;

            // Parameters & Connection Managers are included as a part of the package not the project!
            return new SsisCatalogPackageResult(package, projectConnectionManagerNames);
        }

        #region Public Project Methods (non-interface)

        /// <summary>
        /// Returns a Microsoft.SqlServer.Dts.Runtime.Project typed as object. The caller owns it
        /// and must dispose it, as LoadProjectConnectionManagerNames does with its using block.
        /// projectPassword is passed straight to OpenProject and may be null.
        /// </summary>
        public object LoadProject(string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string projectPassword, int timeoutInSeconds = 0)
        {
            // Verify we have values
            if (string.IsNullOrWhiteSpace(catalogServerName)) { throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName"); }
            if (string.IsNullOrWhiteSpace(catalogName)) { throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName"); }
            if (string.IsNullOrWhiteSpace(catalogFolderName)) { throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName"); }
            if (string.IsNullOrWhiteSpace(catalogProjectName)) { throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName"); }

            // Find the project
            var project = FindFolder(FindCatalog(catalogServerName, catalogName, timeoutInSeconds), catalogName, catalogFolderName).Projects.FirstOrDefault(x => string.Compare(x.Name, catalogProjectName, StringComparison.OrdinalIgnoreCase) == 0);
            if (project == null) { throw new SsisCatalogProjectNotFoundException(string.Format(
                System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_The_project___0___could_not_be_found_in_folder___1___on_server___2___, catalogProjectName, catalogFolderName, catalogServerName)); }

            // Get the project bytes
            var projectBytes = project.GetProjectBytes();
            // An empty byte array is treated as a missing project, so callers see one exception
            // type for both cases.
            if (projectBytes == null || projectBytes.LongLength < 1) { throw new SsisCatalogProjectNotFoundException(string.Format(
                System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_The_project___0___could_not_be_found_in_folder___1___on_server___2___, catalogProjectName, catalogFolderName, catalogServerName)); }

            // Open the project
            var projectContents = Project.OpenProject(new MemoryStream(projectBytes), Project.AccessMode.Default, projectPassword, null);

            // Set the protection level so sensitive contents are encrypted with the user key.
            projectContents.ProtectionLevel = CommonProtectionLevel;

            // Return the contents
            return projectContents;
        }

        /// <summary>
        /// Loads the project parameters from an SSIS Project
        /// </summary>
        /// <param name="catalogServerName">The catalog server name.</param>
        /// <param name="catalogName">The catalog name.</param>
        /// <param name="catalogFolderName">The catalog folder name.</param>
        /// <param name="catalogProjectName">The catalog project name.</param>
        /// <param name="projectPassword">The project password.</param>
        /// <param name="timeoutInSeconds">The timeout in seconds.</param>
        /// <exception cref="System.ArgumentException">The catalog server name must not be null, empty, or whitespace. - catalogServerName
        /// or
        /// The catalog name must not be null, empty, or whitespace. - catalogName
        /// or
        /// The catalog folder name must not be null, empty, or whitespace. - catalogFolderName
        /// or
        /// The catalog project name must not be null, empty, or whitespace. - catalogProjectName</exception>
        public IEnumerable<SsisParameter> LoadProjectParameters(string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName,
            string projectPassword, int timeoutInSeconds)
        {
            // Verify we have values
            if (string.IsNullOrWhiteSpace(catalogServerName)) { throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName"); }
            if (string.IsNullOrWhiteSpace(catalogName)) { throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName"); }
            if (string.IsNullOrWhiteSpace(catalogFolderName)) { throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName"); }
            if (string.IsNullOrWhiteSpace(catalogProjectName)) { throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName"); }

            // Find the project
            var project = FindFolder(FindCatalog(catalogServerName, catalogName, timeoutInSeconds), catalogName, catalogFolderName).Projects.FirstOrDefault(x => string.Compare(x.Name, catalogProjectName, StringComparison.OrdinalIgnoreCase) == 0);
            if (project == null) { throw new SsisCatalogProjectNotFoundException(string.Format(
                System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_The_project___0___could_not_be_found_in_folder___1___on_server___2___, catalogProjectName, catalogFolderName, catalogServerName)); }

            // Get the project bytes
            var projectBytes = project.GetProjectBytes();
            if (projectBytes == null || projectBytes.LongLength < 1) { throw new SsisCatalogProjectNotFoundException(string.Format(
                System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_The_project___0___could_not_be_found_in_folder___1___on_server___2___, catalogProjectName, catalogFolderName, catalogServerName)); }

            // Open the project
            using (var projectContents = Project.OpenProject(new MemoryStream(projectBytes), Project.AccessMode.Default, projectPassword, null))
            {
                // We need to force the offline mode for the project
                if (!projectContents.OfflineMode) { projectContents.OfflineMode = true; }

                // Set the protection level so sensitive contents are encrypted with the user key.
                projectContents.ProtectionLevel = CommonProtectionLevel;

                // Verify the parameters exist
                if (projectContents.Parameters == null) { return Enumerable.Empty<SsisParameter>(); }

                // Grab the parameters and convert them into the wrapper
                return projectContents.Parameters.OfType<Microsoft.SqlServer.Dts.Runtime.Parameter>().Select(x => new SsisParameter
                {
                    ParameterType = Enums.SsisParameterType.Project,
                    ParameterName = x.Name,
                    IsSensitive = x.Sensitive,
                    IsRequired = x.Required,
                    CreationName = x.CreationName,
                    DataType = x.DataType,
                    Description = x.Description,
                    Id = x.ID,
                    IsIncludeInDebugDump = x.IncludeInDebugDump,
                    Value = x.Value,
                }).ToList();
            }
        }

        /// <summary>
        /// Loads the package parameters within a project.
        /// </summary>
        /// <param name="catalogServerName">The catalog server name.</param>
        /// <param name="catalogName">The catalog name.</param>
        /// <param name="catalogFolderName">The catalog folder name.</param>
        /// <param name="catalogProjectName">The catalog project name.</param>
        /// <param name="projectPassword">The project password.</param>
        /// <param name="packageName">Name of the package.</param>
        /// <param name="timeoutInSeconds">The timeout in seconds.</param>
        /// <exception cref="System.ArgumentException">The catalog server name must not be null, empty, or whitespace. - catalogServerName
        /// or
        /// The catalog name must not be null, empty, or whitespace. - catalogName
        /// or
        /// The catalog folder name must not be null, empty, or whitespace. - catalogFolderName
        /// or
        /// The catalog project name must not be null, empty, or whitespace. - catalogProjectName
        /// or
        /// The package name must not be null, empty, or whitespace - packageName</exception>
        public IEnumerable<SsisParameter> LoadPackageParametersInProject(string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName,
            string projectPassword, string packageName, int timeoutInSeconds)
        {
            // Verify we have values
            if (string.IsNullOrWhiteSpace(catalogServerName)) { throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName"); }
            if (string.IsNullOrWhiteSpace(catalogName)) { throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName"); }
            if (string.IsNullOrWhiteSpace(catalogFolderName)) { throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName"); }
            if (string.IsNullOrWhiteSpace(catalogProjectName)) { throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName"); }
            if (string.IsNullOrWhiteSpace(packageName)) { throw new ArgumentException("The package name must not be null, empty, or whitespace.", "packageName"); }

            // Find the project
            var project = FindFolder(FindCatalog(catalogServerName, catalogName, timeoutInSeconds), catalogName, catalogFolderName).Projects.FirstOrDefault(x => string.Compare(x.Name, catalogProjectName, StringComparison.OrdinalIgnoreCase) == 0);
            if (project == null) { throw new SsisCatalogProjectNotFoundException(string.Format(
                System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_The_project___0___could_not_be_found_in_folder___1___on_server___2___, catalogProjectName, catalogFolderName, catalogServerName)); }

            // Get the project bytes
            var projectBytes = project.GetProjectBytes();
            if (projectBytes == null || projectBytes.LongLength < 1) { throw new SsisCatalogProjectNotFoundException(string.Format(
                System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_The_project___0___could_not_be_found_in_folder___1___on_server___2___, catalogProjectName, catalogFolderName, catalogServerName)); }

            // Open the project
            var projectStream = new MemoryStream(projectBytes);
            // An empty or null password picks the overload without a password. Otherwise the
            // password overload is used.
            using (var projectContents = string.IsNullOrEmpty(projectPassword) ? Project.OpenProject(projectStream) : Project.OpenProject(projectStream, projectPassword))
            {
                // We need to force the offline mode for the project
                if (!projectContents.OfflineMode) { projectContents.OfflineMode = true; }

                // Set the protection level so sensitive contents are encrypted with the user key.
                projectContents.ProtectionLevel = CommonProtectionLevel;

                // Verify the package items exist
                if (projectContents.PackageItems == null) { return Enumerable.Empty<SsisParameter>(); }

                // Find our desired package
                var packageItem = projectContents.PackageItems.FirstOrDefault(x => x.StreamName != null && string.Compare(x.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0);

                // Verify the package has parameters
                if (packageItem == null || packageItem.Package == null || packageItem.Package.Parameters == null) { return Enumerable.Empty<SsisParameter>(); }

                // Grab the parameters and convert them into the wrapper
                return packageItem.Package.Parameters.OfType<Microsoft.SqlServer.Dts.Runtime.Parameter>().Select(x => new SsisParameter
                {
                    ParameterType = Enums.SsisParameterType.Package,
                    ParameterName = x.Name,
                    IsSensitive = x.Sensitive,
                    IsRequired = x.Required,
                    CreationName = x.CreationName,
                    DataType = x.DataType,
                    Description = x.Description,
                    Id = x.ID,
                    IsIncludeInDebugDump = x.IncludeInDebugDump,
                    Value = x.Value,
                }).ToList();
            }
        }
        #endregion
    }
}
