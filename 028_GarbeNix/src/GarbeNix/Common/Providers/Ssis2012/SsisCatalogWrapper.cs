namespace GarbeNix.Common.Providers.Ssis2012
{
  using System;
  using System.Collections.Generic;
  using System.ComponentModel.Composition;
  using System.Data.SqlClient;
  using System.IO;
  using System.Linq;
  using App;
  using Enums;
  using Helper;
  using Microsoft.SqlServer.Dts.Runtime;
  using Microsoft.SqlServer.Management.IntegrationServices;
  using GarbeNix.Common.Sql.Exceptions;
  using GarbeNix.Common.Sql.Interface;
  using GarbeNix.Common.Sql.Models;
  using GarbeNix.UI.Sql.Properties;
  using GarbeNix.Common.Providers.Ssis.Helpers;
  using GarbeNix.Common.Providers.Ssis2017.Models;
  using Wrappers;

  /// <summary>
  /// The class that facilitates retrieving information from an SSIS Catalog
  /// </summary>
  [Export(typeof(ISsisCatalogWrapper))]
  public sealed class SsisCatalogWrapper : ISsisCatalogWrapper
  {
    /// <summary>
    /// The default name of the SSIS Catalog to use
    /// </summary>
    private const string DefaultSsisCatalogName = "SSISDB";

    /// <summary>
    /// The protection level expected from the package
    /// </summary>
    private const DTSProtectionLevel CommonProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithUserKey;

    /// <summary>
    /// The protection level expected from the package
    /// </summary>
    private const SsisPackageProtectionLevel
      CommonSsisPackageProtectionLevel = SsisPackageProtectionLevel.EncryptSensitiveWithUserKey;

    /// <summary>
    /// The separator to use for Catalog objects
    /// </summary>
    public const string CatalogPathSeparator = "|||";

    /// <summary>
    /// Gets a value indicating whether this instance is supported.
    /// </summary>
    /// <value>
    /// <c>true</c> if this instance is supported; otherwise, <c>false</c>.
    /// </value>
    public bool IsSupported
    {
      get
      {
        try
        {
          // Any exception thrown while setting up the assembly resolver counts as "not supported",
          // so this getter never throws.
          Ssis2017.DependencyManager.Initialize();
          return true;
        }
        catch
        {
          return false;
        }
      }
    }

    /// <summary>
    /// Gets the SQL Server version of the provider.
    /// </summary>
    public SqlServerVersion ProviderSqlServerVersion
    {
      get { return SqlServerVersion.Sql2012; }
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="GarbeNix.Common.Providers.Ssis2012.SsisCatalogWrapper" /> class from being created.
    /// </summary>
    public SsisCatalogWrapper() { }

    /// <summary>
    /// Finds all catalogs based on the server name and  returns the associated 
    /// folders, projects and packages all loaded as <see cref="FileSystemObject"/>
    /// </summary>
    /// <param name="catalogServerName">The catalog server name.</param>
    /// <returns>
    /// All objects found in the given Catalog Server loaded as <see cref="FileSystemObject" />
    /// </returns>
    public IEnumerable<FileSystemObject> LoadSsisCatalogContents(string catalogServerName)
    {
      return LoadSsisCatalogContents(catalogServerName, 0);
    }

    /// <summary>
    /// Finds all catalogs based on the server name and  returns the associated 
    /// folders, projects and packages all loaded as <see cref="FileSystemObject"/>
    /// </summary>
    /// <param name="catalogServerName">The catalog server name.</param>
    /// <param name="connectTimeoutInSeconds">The amount of seconds to allow for the connection timeout.</param>
    /// <returns>
    /// All objects found in the given Catalog Server loaded as <see cref="FileSystemObject" />
    /// </returns>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Read Only Operation")]
    public IEnumerable<FileSystemObject> LoadSsisCatalogContents(string catalogServerName, int connectTimeoutInSeconds)
    {
      if (string.IsNullOrWhiteSpace(catalogServerName))
      {
        throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName");
      }

      // Browsing always connects to the default catalog database with Windows authentication.
      // Every node built below keeps this exact connection string, so a later LoadCatalogChildren
      // call reconnects the same way.
      SqlConnectionStringBuilder sqlConnectionStringBuilder = new SqlConnectionStringBuilder()
      {
        DataSource = catalogServerName,
        InitialCatalog = DefaultSsisCatalogName,
        IntegratedSecurity = true
      };

      // A timeout of zero or less keeps the builder's default connect timeout instead of setting
      // zero.
      if (connectTimeoutInSeconds > 0)
      {
        sqlConnectionStringBuilder.ConnectTimeout = connectTimeoutInSeconds;
      }

      var integrationServicesConnectionString = sqlConnectionStringBuilder.ConnectionString;

      using (var sqlConnection = new SqlConnection(integrationServicesConnectionString))
      {
        var integrationServices = new IntegrationServices(sqlConnection);

        // No Catalogs found, no key points can be added
        if (integrationServices.Catalogs == null || integrationServices.Catalogs.Count < 1)
        {
          return Enumerable.Empty<FileSystemObject>();
        }

        // The server version is read once and stamped on every catalog, folder, project and
        // package node below it.
        var catalogVersion = GetSsisCatalogVersion(integrationServices);

        // Add all catalogs to the root
        var newRoot = new List<FileSystemObject>();

        // The catalogs are copied to a list before the loop. The try/catch wraps each catalog, so
        // one that fails to load, or whose folders fail, is dropped silently and the others are
        // still returned.
        foreach (var catalog in integrationServices.Catalogs.ToList())
        {
          try
          {
            // Structure the FileSystemObject to represent information suitable to treeview and listview
            var catalogObject = new FileSystemObject(
              integrationServices.Name + CatalogPathSeparator + catalog.Name,
              catalog.Name,
              0,
              FileSystemObjectType.SsisCatalog,
              DateTime.MinValue,
              DateTime.MinValue,
              true,
              Enumerable.Empty<FileSystemObject>(),
              PackageLocation.SsisCatalog)
            {
              ConnectionString = integrationServicesConnectionString,
              SqlServerVersion = catalogVersion,
              IsSqlServerVersionKnown = true,
              PackageProtectionLevel = CommonSsisPackageProtectionLevel,
            };

            // Folders are filled in before the catalog is added to the root. If filling them
            // throws, the catalog is left out completely rather than added half-filled.
            PopulateCatalogFolders(catalog, catalogObject, catalogVersion, integrationServicesConnectionString);

            // Add the catalog to the root
            newRoot.Add(catalogObject);
          }
          catch (Exception) { }
        }

        return newRoot;
      }
    }

    /// <summary>
    /// Gets the SQL Server version of the SSIS Catalog on the specified server.
    /// </summary>
    /// <param name="catalogServerName">The catalog server name.</param>
    /// <param name="catalogName">Name of the catalog. The default catalog is used when it is null or empty.</param>
    /// <returns>The SQL Server version.</returns>
    /// <exception cref="System.ArgumentException">Value cannot be null or whitespace.;catalogServerName</exception>
    public SqlServerVersion GetSsisCatalogVersion(string catalogServerName, string catalogName)
    {
      if (string.IsNullOrWhiteSpace(catalogServerName))
      {
        throw new ArgumentException("Value cannot be null or whitespace.", "catalogServerName");
      }

      // Only null or empty falls back to the default catalog name. A whitespace-only name is
      // passed through unchanged.
      if (string.IsNullOrEmpty(catalogName))
      {
        catalogName = DefaultSsisCatalogName;
      }

      var sqlConnectionStringBuilder = new SqlConnectionStringBuilder();
      sqlConnectionStringBuilder.DataSource = catalogServerName;
      sqlConnectionStringBuilder.InitialCatalog = catalogName;
      sqlConnectionStringBuilder.IntegratedSecurity = true;

      using (var sqlConnection = new SqlConnection(sqlConnectionStringBuilder.ConnectionString))
      {
        // The connection is disposed as soon as the version has been read.
        return GetSsisCatalogVersion(new IntegrationServices(sqlConnection));
      }
    }

    /// <summary>
    /// Populates the catalog folders.
    /// </summary>
    /// <param name="catalog">The catalog.</param>
    /// <param name="catalogObject">The catalog object.</param>
    /// <param name="sqlServerVersion">The SQL server version.</param>
    /// <param name="integrationServicesConnectionString">The integration services connection string.</param>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Need to review.")]
    private void PopulateCatalogFolders(Catalog catalog, FileSystemObject catalogObject, SqlServerVersion sqlServerVersion,
      string integrationServicesConnectionString)
    {
      // This appends to the catalog path. For example, "SRV|||SSISDB" plus folder "Finance" gives
      // "SRV|||SSISDB|||Finance". A folder that throws is skipped, and the rest are still added.
      foreach (var catalogFolder in catalog.Folders.ToList())
      {
        try
        {
          // Structure the FileSystemObject to represent information suitable to treeview and listview
          var folderObject = new FileSystemObject(
            catalogObject.FullPath + CatalogPathSeparator + catalogFolder.Name,
            catalogFolder.Name,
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

          // Projects are filled in before the folder is attached, so a folder whose projects fail
          // to load is not added at all.
          PopulateFolderProjects(catalogFolder, folderObject, sqlServerVersion, integrationServicesConnectionString);

          catalogObject.Children.Add(folderObject);
        }
        catch (Exception) { }
      } // foreach folder
    }

    /// <summary>
    /// Populates the folder projects.
    /// </summary>
    /// <param name="catalogFolder">The catalog folder.</param>
    /// <param name="catalogFolderObject">The catalog folder object.</param>
    /// <param name="sqlServerVersion">The SQL server version.</param>
    /// <param name="integrationServicesConnectionString">The integration services connection string.</param>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Need to review.")]
    private static void PopulateFolderProjects(CatalogFolder catalogFolder, FileSystemObject catalogFolderObject, SqlServerVersion sqlServerVersion,
      string integrationServicesConnectionString)
    {
      //Iterate through the Projects and add them into the folder
      foreach (var project in catalogFolder.Projects.ToList())
      {
        // The modified time is the project's last deployment, converted to local time. A project
        // that throws is skipped, and its siblings are still added.
        try
        {
          // Structure the FileSystemObject to represent information suitable to treeview and listview
          var projectObject = new FileSystemObject(
            catalogFolderObject.FullPath + CatalogPathSeparator + project.Name,
            project.Name,
            0,
            FileSystemObjectType.CatalogProject,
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

          // Packages are filled in before the project is attached. A failure in any package is
          // caught inside the call, so it does not drop the project.
          PopulateProjectPackages(project, projectObject, sqlServerVersion, integrationServicesConnectionString);

          catalogFolderObject.Children.Add(projectObject);
        }
        catch (Exception) { }
      } // foreach catalogProject
    }

    /// <summary>
    /// Populates the project packages.
    /// </summary>
    /// <param name="projectInfo">The project.</param>
    /// <param name="projectInfoObject">The project object.</param>
    /// <param name="sqlServerVersion">The SQL server version.</param>
    /// <param name="integrationServicesConnectionString">The integration services connection string.</param>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Need to review.")]
    private static void PopulateProjectPackages(ProjectInfo projectInfo, FileSystemObject projectInfoObject,
      SqlServerVersion sqlServerVersion, string integrationServicesConnectionString)
    {
      //Iterate through the packages and add them into the project
      foreach (var packageInfo in projectInfo.Packages.ToList())
      {
        // Packages take the deployment time of their parent project. The false flag marks them as
        // leaves, which have no children to expand.
        try
        {
          // Structure the FileSystemObject to represent information suitable to treeview and listview
          var packageObject = new FileSystemObject(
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

          projectInfoObject.Children.Add(packageObject);
        }
        catch (Exception) { }
      } // foreach catalogPackage
    }

    /// <summary>
    /// Loads the package XML from ssis catalog.
    /// </summary>
    /// <param name="catalogServerName">The catalog server name.</param>
    /// <param name="catalogName">Name of the catalog.</param>
    /// <param name="catalogFolderName">Name of the catalog folder.</param>
    /// <param name="catalogProjectName">Name of the catalog project.</param>
    /// <param name="packageName">Name of the package.</param>
    /// <param name="projectPassword">The password used to open a project that has the protection level.</param>
    /// <returns>The Xml string representing the package.</returns>
    /// <remarks>The source of the package will be an SSIS Catalog.</remarks>
    public string LoadPackageXmlFromSsisCatalog(string catalogServerName, string catalogName,
      string catalogFolderName, string catalogProjectName, string packageName, string projectPassword)
    {
      return LoadPackageXmlFromSsisCatalog(catalogServerName, catalogName, catalogFolderName, catalogProjectName, packageName, projectPassword, 0);
    }

    /// <summary>
    /// Loads the package XML from ssis catalog.
    /// </summary>
    /// <param name="catalogServerName">The catalog server name.</param>
    /// <param name="catalogName">Name of the catalog.</param>
    /// <param name="catalogFolderName">Name of the catalog folder.</param>
    /// <param name="catalogProjectName">Name of the catalog project.</param>
    /// <param name="packageName">Name of the package.</param>
    /// <param name="projectPassword">The password used to open a project that has the protection level.</param>
    /// <param name="connectTimeoutInSeconds">The amount of seconds to allow for the connection timeout.</param>
    /// <returns>
    /// The Xml string representing the package.
    /// </returns>
    /// <exception cref="System.ArgumentException">
    /// The catalog server name must not be null, empty, or whitespace.;catalogServerName
    /// or
    /// The catalog name must not be null, empty, or whitespace.;catalogName
    /// or
    /// The catalog folder name must not be null, empty, or whitespace.;catalogFolderName
    /// or
    /// The catalog project name must not be null, empty, or whitespace.;catalogProjectName
    /// or
    /// The package name must not be null, empty, or whitespace.;packageName
    /// </exception>
    public string LoadPackageXmlFromSsisCatalog(string catalogServerName, string catalogName,
      string catalogFolderName, string catalogProjectName, string packageName, string projectPassword, int connectTimeoutInSeconds)
    {
      // All five names are required here. The project password is not checked and may be null or
      // empty.
      if (string.IsNullOrWhiteSpace(catalogServerName))
      {
        throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName");
      }

      if (string.IsNullOrWhiteSpace(catalogName))
      {
        throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName");
      }

      if (string.IsNullOrWhiteSpace(catalogFolderName))
      {
        throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName");
      }

      if (string.IsNullOrWhiteSpace(catalogProjectName))
      {
        throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName");
      }

      if (string.IsNullOrWhiteSpace(packageName))
      {
        throw new ArgumentException("The package name must not be null, empty, or whitespace.", "packageName");
      }

      // No event listener is passed. The returned context's package is saved while its project is
      // still in memory.
      object associatedProject;
      var result = LoadPackageWithConnections(catalogServerName, catalogName, catalogFolderName, catalogProjectName,
        packageName, projectPassword, connectTimeoutInSeconds, null, out associatedProject);

      // Save the Package as an XML string
      string xml;
      using (associatedProject as Project)
      {
        // The protection level is set just before saving, so the exported XML always uses the
        // user-key protection level, whatever the deployed package had.
        result.Package.ProtectionLevel = CommonProtectionLevel;
        result.Package.SaveToXML(out xml, null);
      }
      return xml;
    }

    /// <summary>
    /// Loads the package from SSIS catalog.
    /// </summary>
    /// <param name="catalogServerName">The catalog server name.</param>
    /// <param name="catalogName">Name of the catalog.</param>
    /// <param name="catalogFolderName">Name of the catalog folder.</param>
    /// <param name="catalogProjectName">Name of the catalog project.</param>
    /// <param name="packageName">Name of the package.</param>
    /// <param name="projectPassword">The password used to open a project that has the protection level.</param>
    /// <returns>The package.</returns>
    public object LoadPackageFromSsisCatalog(string catalogServerName, string catalogName,
      string catalogFolderName, string catalogProjectName, string packageName, string projectPassword)
    {
      return LoadPackageFromSsisCatalog(catalogServerName, catalogName, catalogFolderName, catalogProjectName, packageName, projectPassword, 0);
    }

    /// <summary>
    /// Loads the package from SSIS catalog.
    /// </summary>
    /// <param name="catalogServerName">The catalog server name.</param>
    /// <param name="catalogName">Name of the catalog.</param>
    /// <param name="catalogFolderName">Name of the catalog folder.</param>
    /// <param name="catalogProjectName">Name of the catalog project.</param>
    /// <param name="packageName">Name of the package.</param>
    /// <param name="projectPassword">The password used to open a project that has the protection level.</param>
    /// <param name="connectTimeoutInSeconds">The amount of seconds to allow for the connection timeout.</param>
    /// <returns>
    /// The package.
    /// </returns>
    /// <exception cref="System.ArgumentException">
    /// The catalog server name must not be null, empty, or whitespace.;catalogServerName
    /// or
    /// The catalog name must not be null, empty, or whitespace.;catalogName
    /// or
    /// The catalog folder name must not be null, empty, or whitespace.;catalogFolderName
    /// or
    /// The catalog project name must not be null, empty, or whitespace.;catalogProjectName
    /// or
    /// The package name must not be null, empty, or whitespace.;packageName
    /// </exception>
    public object LoadPackageFromSsisCatalog(string catalogServerName, string catalogName,
      string catalogFolderName, string catalogProjectName, string packageName, string projectPassword, int connectTimeoutInSeconds)
    {
      // These checks repeat the ones in LoadProject so that an argument error is raised before any
      // connection is opened.
      if (string.IsNullOrWhiteSpace(catalogServerName))
      {
        throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName");
      }

      if (string.IsNullOrWhiteSpace(catalogName))
      {
        throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName");
      }

      if (string.IsNullOrWhiteSpace(catalogFolderName))
      {
        throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName");
      }

      if (string.IsNullOrWhiteSpace(catalogProjectName))
      {
        throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName");
      }

      if (string.IsNullOrWhiteSpace(packageName))
      {
        throw new ArgumentException("The package name must not be null, empty, or whitespace.", "packageName");
      }

      // The project is left open, so that the returned package stays usable.
      return LoadPackageWithConnections(
        catalogServerName,
        catalogName,
        catalogFolderName,
        catalogProjectName,
        packageName,
        projectPassword,
        connectTimeoutInSeconds,
        null,
        out _).Package;
    }

    /// <summary>
    /// Loads the package from an SSIS Catalog.
    /// </summary>
    /// <param name="catalogServerName">The catalog server name.</param>
    /// <param name="catalogName">Name of the catalog.</param>
    /// <param name="catalogFolderName">Name of the catalog folder.</param>
    /// <param name="catalogProjectName">Name of the catalog project.</param>
    /// <param name="packageName">Name of the package.</param>
    /// <param name="projectPassword">The password used to open a project that has the protection level.</param>
    /// <param name="connectTimeoutInSeconds">The amount of seconds to allow for the connection timeout.</param>
    /// <param name="associatedProject">The project the package is associated with.</param>
    /// <returns>
    /// The package.
    /// </returns>
    /// <exception cref="System.ArgumentException">
    /// The catalog server name must not be null, empty, or whitespace.;catalogServerName
    /// or
    /// The catalog name must not be null, empty, or whitespace.;catalogName
    /// or
    /// The catalog folder name must not be null, empty, or whitespace.;catalogFolderName
    /// or
    /// The catalog project name must not be null, empty, or whitespace.;catalogProjectName
    /// or
    /// The package name must not be null, empty, or whitespace.;packageName
    /// </exception>
    public object LoadPackageFromSsisCatalog(string catalogServerName, string catalogName,
      string catalogFolderName, string catalogProjectName, string packageName, string projectPassword, int connectTimeoutInSeconds, out object associatedProject)
    {
      // The out value is set first, so it stays null whenever validation or loading throws.
      associatedProject = null;
      if (string.IsNullOrWhiteSpace(catalogServerName))
      {
        throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName");
      }

      if (string.IsNullOrWhiteSpace(catalogName))
      {
        throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName");
      }

      if (string.IsNullOrWhiteSpace(catalogFolderName))
      {
        throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName");
      }

      if (string.IsNullOrWhiteSpace(catalogProjectName))
      {
        throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName");
      }

      if (string.IsNullOrWhiteSpace(packageName))
      {
        throw new ArgumentException("The package name must not be null, empty, or whitespace.", "packageName");
      }

      // The caller receives the still-open project through the out parameter. This overload does
      // not dispose it.
      return LoadPackageWithConnections(
        catalogServerName,
        catalogName,
        catalogFolderName,
        catalogProjectName,
        packageName,
        projectPassword,
        connectTimeoutInSeconds,
        null,
        out associatedProject).Package;
    }

    /// <summary>
    /// Loads the names of the connection managers contained within the project.
    /// </summary>
    /// <param name="catalogServerName">Name of the catalog server.</param>
    /// <param name="catalogName">Name of the catalog.</param>
    /// <param name="catalogFolderName">Name of the catalog folder.</param>
    /// <param name="catalogProjectName">Name of the catalog project.</param>
    /// <param name="projectPassword">The project password.</param>
    /// <param name="timeoutInSeconds">The timeout in seconds.</param>
    /// <returns>
    /// A collection of connection manager names.
    /// </returns>
    /// <exception cref="System.ArgumentException">
    /// The catalog server name must not be null, empty, or whitespace.;catalogServerName
    /// or
    /// The catalog name must not be null, empty, or whitespace.;catalogName
    /// or
    /// The catalog folder name must not be null, empty, or whitespace.;catalogFolderName
    /// or
    /// The catalog project name must not be null, empty, or whitespace.;catalogProjectName
    /// </exception>
    public IEnumerable<string> LoadProjectConnectionManagerNames(string catalogServerName, string catalogName,
      string catalogFolderName, string catalogProjectName, string projectPassword, int timeoutInSeconds)
    {
      // This lists the connection managers' display names. LoadPackageWithConnections lists their
      // stream names instead, and the two can differ.
      if (string.IsNullOrWhiteSpace(catalogServerName))
      {
        throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName");
      }

      if (string.IsNullOrWhiteSpace(catalogName))
      {
        throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName");
      }

      if (string.IsNullOrWhiteSpace(catalogFolderName))
      {
        throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName");
      }

      if (string.IsNullOrWhiteSpace(catalogProjectName))
      {
        throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName");
      }

      var names = new List<string>();

      // The project is disposed once the names have been copied into the list, so the returned
      // list does not depend on it.
      using (var package = LoadProject(
        catalogServerName,
        catalogName,
        catalogFolderName,
        catalogProjectName,
        projectPassword,
        timeoutInSeconds) as Project)
      {
        names.AddRange(package.ConnectionManagerItems.Select(item => item.ConnectionManager.Name));
      }

      return names;
    }

    /// <summary>
    /// Loads the file system catalog children.
    /// </summary>
    /// <param name="fileSystemObject">The file system object.</param>
    /// <param name="connectionTimeoutInSeconds">The connection timeout in seconds.</param>
    /// <exception cref="System.ArgumentNullException">fileSystemObject</exception>
    public void LoadCatalogChildren(FileSystemObject fileSystemObject, int connectionTimeoutInSeconds)
    {
      // The node's type and path decide which level is reloaded. The catalog is looked up again on
      // every call.
      if (fileSystemObject == null)
      {
        throw new ArgumentNullException("fileSystemObject");
      }

      var locationWrapper = SsisCatalogPackageLocationWrapper.Create(fileSystemObject);
      // FindCatalog throws if no catalog exists. In that case nothing is changed on the node.
      var catalog = FindCatalog(locationWrapper, connectionTimeoutInSeconds);
      // The version comes from the catalog's parent IntegrationServices object, which matches the
      // way LoadSsisCatalogContents reads it.
      var catalogVersion = GetSsisCatalogVersion(catalog.Parent);

      switch (fileSystemObject.SsisLocationType)
      {
        // Any other node type, such as a package, has no children, so the method returns without
        // touching the node.
        default:
          return;

        // Catalog Contents -> Catalog Folders
        // We just need Catalog to find the folders
        case FileSystemObjectType.SsisCatalog:
          // The node's own stored connection string is passed on, so new children inherit it
          // rather than the one FindCatalog built.
          PopulateCatalogFolders(catalog, fileSystemObject, catalogVersion, fileSystemObject.ConnectionString);
          return;

        // Catalog Folder Contents -> Catalog Projects
        // We could just need catalog.Folders.FirstOrDefault(), but if we need to find child projects the full path is really the only way to go
        case FileSystemObjectType.SsisCatalogFolder:
          PopulateFolderProjects(FindFolder(catalog, locationWrapper), fileSystemObject, catalogVersion, fileSystemObject.ConnectionString);
          return;

        case FileSystemObjectType.CatalogProject:
          // Both the folder and the project are resolved from the node's path. A missing one
          // throws the matching not-found exception.
          PopulateProjectPackages(FindProject(FindFolder(catalog, locationWrapper), locationWrapper), fileSystemObject, catalogVersion, fileSystemObject.ConnectionString);
          return;
      }
    }

    #region Internal

    /// <summary>
    /// Finds the catalog using the specified search criteria. 
    /// It throws a <see cref="SsisCatalogNotFoundException" /> if a match cannot be found.
    /// </summary>
    /// <param name="locationWrapper">The location wrapper.</param>
    /// <param name="timeoutInSeconds">The timeout in seconds.</param>
    /// <returns></returns>
    /// <exception cref="System.ArgumentNullException">locationWrapper</exception>
    /// <remarks>Note that this will ignore the passed in folder name. Kind of a faux-overload.</remarks>
    public static Catalog FindCatalog(SsisCatalogPackageLocationWrapper locationWrapper, int timeoutInSeconds = 0)
    {
      // The folder and project names in the wrapper are ignored. Only the instance and catalog
      // name are used.
      if (locationWrapper == null)
      {
        throw new ArgumentNullException("locationWrapper");
      }

      // this will throw a SsisCatalogNotFoundException if we don't find an actual catalog match
      return FindCatalog(locationWrapper.SsisInstance, locationWrapper.CatalogName, timeoutInSeconds);
    }

    /// <summary>
    /// Finds the folder within a folder using the specified search criteria.
    /// </summary>
    /// <param name="catalog">The catalog.</param>
    /// <param name="locationWrapper">The location wrapper.</param>
    /// <returns></returns>
    /// <exception cref="System.ArgumentNullException">locationWrapper</exception>
    public static CatalogFolder FindFolder(Catalog catalog, SsisCatalogPackageLocationWrapper locationWrapper)
    {
      if (locationWrapper == null)
      {
        throw new ArgumentNullException("locationWrapper");
      }

      // this will throw a SsisCatalogFolderNotFoundException if we don't find a folder match in the catalog
      return FindFolder(catalog, locationWrapper.CatalogName, locationWrapper.FolderName);
    }

    /// <summary>
    /// Finds the project within a folder using the specified search criteria.
    /// </summary>
    /// <param name="catalogFolder">The catalog folder.</param>
    /// <param name="locationWrapper">The location wrapper.</param>
    /// <returns></returns>
    private static ProjectInfo FindProject(CatalogFolder catalogFolder, SsisCatalogPackageLocationWrapper locationWrapper)
    {
      // this will throw a SsisCatalogProjectNotFoundException if we don't find a project match in the folder
      return FindProject(catalogFolder, locationWrapper.SsisInstance, locationWrapper.FolderName, locationWrapper.ProjectName);
    }

    #endregion // Internal

    #region Private

    /// <summary>
    /// Finds the catalog using the specified search criteria.
    /// It throws a <see cref="SsisCatalogNotFoundException"/> if a match cannot be found.
    /// </summary>
    /// <param name="ssisInstance">The SSIS instance.</param>
    /// <param name="catalogName">Name of the catalog.</param>
    /// <returns></returns>
    private static Catalog FindCatalog(string ssisInstance, string catalogName, int timeoutInSeconds)
    {
      // Connection String
      var sqlConnectionStringBuilder = new SqlConnectionStringBuilder
      {
        DataSource = ssisInstance,
        InitialCatalog = catalogName,
        IntegratedSecurity = true
      };

      // As in LoadSsisCatalogContents, a timeout of zero or less keeps the default.
      if (timeoutInSeconds > 0)
      {
        sqlConnectionStringBuilder.ConnectTimeout = timeoutInSeconds;
      }

      var cnString = sqlConnectionStringBuilder.ConnectionString;

      using (var cn = new SqlConnection(cnString))
      {
        var integrationServices = new IntegrationServices(cn);
        // The catalog name only selects the database through InitialCatalog. The first catalog
        // reported on that connection is returned without comparing names.
        var catalog = integrationServices.Catalogs.FirstOrDefault();

        // Finding no catalog is an error here, unlike browsing, which returns an empty result.
        if (catalog == null)
        {
          throw new SsisCatalogNotFoundException(string.Format(
            System.Globalization.CultureInfo.CurrentCulture, Strings.SsisCatalogWrapper_There_weren_t_any_SSIS_Catalogs_found_for_the_server___0__,
            ssisInstance));
        }

        return catalog;
      }
    }

    /// <summary>
    /// Finds the folder within a folder using the specified search criteria. 
    /// It throws a <see cref="SsisCatalogFolderNotFoundException" /> if a match cannot be found.
    /// </summary>
    /// <param name="catalog">The catalog.</param>
    /// <param name="catalogName">Name of the catalog.</param>
    /// <param name="folderName">Name of the folder.</param>
    /// <returns></returns>
    private static CatalogFolder FindFolder(Catalog catalog, string catalogName, string folderName)
    {
      // Folder names match ordinally and ignore case. If several differ only by case, the first
      // one wins.
      var folder = catalog.Folders.FirstOrDefault(p => string.Equals(p.Name, folderName, StringComparison.OrdinalIgnoreCase));

      if (folder == null)
      {
        throw new SsisCatalogFolderNotFoundException(string.Format(
          System.Globalization.CultureInfo.CurrentCulture, 
          Strings.SsisCatalogWrapper_The_folder___0___was_not_found_for_catalog___1___, folderName, catalogName
          ));
      }

      return folder;
    }

    /// <summary>
    /// Finds the project within a folder using the specified search criteria.
    /// It throws a <see cref="SsisCatalogProjectNotFoundException" /> if a match cannot be found.
    /// </summary>
    /// <param name="catalogFolder">The catalog folder.</param>
    /// <param name="ssisInstance">The SSIS instance.</param>
    /// <param name="folderName">Name of the folder.</param>
    /// <param name="projectName">Name of the project.</param>
    /// <returns></returns>
    private static ProjectInfo FindProject(CatalogFolder catalogFolder, string ssisInstance, string folderName, string projectName)
    {
      // Project names use the same ordinal, case-insensitive match, with the first match winning.
      var project = catalogFolder.Projects.FirstOrDefault(p => string.Compare(p.Name, projectName, StringComparison.OrdinalIgnoreCase) == 0);

      if (project == null)
      {
        throw new SsisCatalogProjectNotFoundException(string.Format(
          System.Globalization.CultureInfo.CurrentCulture, 
          Strings.SsisCatalogWrapper_The_project___0___could_not_be_found_in_folder___1___on_server___2___, projectName, folderName, ssisInstance
          ));
      }

      return project;
    }

    /// <summary>
    /// Gets the SQL Server version from the specified integration services parameter.
    /// </summary>
    /// <param name="integrationServices">The integration services.</param>
    /// <returns>The SQL Server version.</returns>
    /// <exception cref="ArgumentNullException">integrationServices is a null reference (Nothing in Visual Basic).</exception>
    private static SqlServerVersion GetSsisCatalogVersion(IntegrationServices integrationServices)
    {
      // A null argument is rejected. A null connection or server version, however, maps to Unknown
      // rather than throwing.
      if (integrationServices == null)
      {
        throw new ArgumentNullException("integrationServices");
      }

      // The major part of the server version is mapped to the enum. If any link in the chain is
      // null, the result is Unknown.
      return integrationServices.Connection?.ServerVersion?.Major.ToSqlServerVersion() ?? SqlServerVersion.Unknown;
    }

    /// <summary>
    /// Loads the package from SSIS catalog.
    /// </summary>
    /// <param name="catalogServerName">The catalog server name.</param>
    /// <param name="catalogName">Name of the catalog.</param>
    /// <param name="catalogFolderName">Name of the catalog folder.</param>
    /// <param name="catalogProjectName">Name of the catalog project.</param>
    /// <param name="packageName">Name of the package.</param>
    /// <param name="projectPassword">The password used to open a project that has the protection level.</param>
    /// <param name="connectTimeoutInSeconds">The amount of seconds to allow for the connection timeout.</param>
    /// <param name="packageEvents">The events listener used while loading the package.</param>
    /// <returns>
    /// The package together with the names of the project's connection managers.
    /// </returns>
    internal SsisCatalogPackageResult LoadPackageWithConnections(string catalogServerName, string catalogName,
      string catalogFolderName, string catalogProjectName, string packageName, string projectPassword, int connectTimeoutInSeconds, IDTSEvents packageEvents)
    {
      // Only the package name is checked here. The other names are validated in LoadProject.
      if (string.IsNullOrWhiteSpace(packageName))
      {
        throw new ArgumentException("The package name must not be null, empty, or whitespace.", "packageName");
      }

      // The project is disposed when this block ends. Everything the caller needs is copied into
      // the returned context before that.
      using (var project = LoadProject(catalogServerName, catalogName, catalogFolderName, catalogProjectName, projectPassword, connectTimeoutInSeconds) as Project)
      {
        // Packages are matched on stream name, ordinally and ignoring case. A null project or
        // package list gives the same not-found error as a missing package.
        var package = project?.PackageItems?.FirstOrDefault(x => string.Compare(x.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0);

        if (package == null)
        {
          throw new SsisCatalogPackageNotFoundException(string.Format(System.Globalization.CultureInfo.CurrentCulture, 
            Strings.SsisCatalogWrapper_The_package___0___could_not_be_found_within_project___1____folder___2____server___3___, 
            packageName, catalogProjectName, catalogFolderName, catalogServerName)
            );
        }

        // A package is loaded only if it is not already open. The load's return value is not used;
        // the package is read back through the Package property below.
        if (package.State != PackageItemState.Loaded)
        {
          // Load the Package
          var loadedPackage = package.LoadPackage(packageEvents);
        }

        var ssisPackage = package.Package;
        // The package is also reported as not found when loading left no package object.
        if (ssisPackage == null)
        {
          throw new SsisCatalogPackageNotFoundException(string.Format(System.Globalization.CultureInfo.CurrentCulture,
          Strings.SsisCatalogWrapper_The_package___0___could_not_be_found_within_project___1____folder___2____server___3___,
          packageName, catalogProjectName, catalogFolderName, catalogServerName)
          );
        }

        var connectionManagerNames = new List<string>();
        // The connection manager stream names are copied into a new list so they outlive the
        // project.
        connectionManagerNames.AddRange(project.ConnectionManagerItems.Select(item => item.StreamName));

        return new SsisCatalogPackageResult(ssisPackage, connectionManagerNames);
      }
    }

    /// <summary>
    /// Loads the package from SSIS catalog and keeps the project it belongs to open.
    /// </summary>
    /// <param name="catalogServerName">The catalog server name.</param>
    /// <param name="catalogName">Name of the catalog.</param>
    /// <param name="catalogFolderName">Name of the catalog folder.</param>
    /// <param name="catalogProjectName">Name of the catalog project.</param>
    /// <param name="packageName">Name of the package.</param>
    /// <param name="projectPassword">The password used to open a project that has the protection level.</param>
    /// <param name="connectTimeoutInSeconds">The amount of seconds to allow for the connection timeout.</param>
    /// <param name="packageEvents">The events listener used while loading the package.</param>
    /// <param name="associatedProject">The project the package is associated with.</param>
    /// <returns>
    /// The package together with the names of the project's connection managers.
    /// </returns>
    internal SsisCatalogPackageResult LoadPackageWithConnections(string catalogServerName, string catalogName,
      string catalogFolderName, string catalogProjectName, string packageName, string projectPassword, int connectTimeoutInSeconds, IDTSEvents packageEvents, out object associatedProject)
    {
            // Unlike the overload above, this one does not dispose the project. It is handed out
            // through the out parameter, and the caller owns it from then on.
            if (string.IsNullOrWhiteSpace(packageName))
            {
                throw new ArgumentException("The package name must not be null, empty, or whitespace.", "packageName");
            }

            associatedProject = null;
            System.Collections.Generic.List<Microsoft.SqlServer.Dts.Runtime.ConnectionManager> connectionsManagers = new System.Collections.Generic.List<Microsoft.SqlServer.Dts.Runtime.ConnectionManager>();
            Project project = LoadProject(catalogServerName, catalogName, catalogFolderName, catalogProjectName, projectPassword, connectTimeoutInSeconds) as Project;
            var connectionManagerNames = new List<string>();

            // Stream names are collected before the package is looked up, so the list covers every
            // connection manager in the project.
            project.ConnectionManagerItems.Each(item =>
            {
                connectionsManagers.Add(item.ConnectionManager);
                connectionManagerNames.Add(item.StreamName);
            });

            connectionsManagers.Clear();

            // Packages are matched on stream name with the same case-insensitive rule as the
            // overload above.
            var package = project.PackageItems.FirstOrDefault(x => string.Compare(x.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0);

            if (package == null)
            {
                throw new SsisCatalogPackageNotFoundException(string.Format(System.Globalization.CultureInfo.CurrentCulture,
                  Strings.SsisCatalogWrapper_The_package___0___could_not_be_found_within_project___1____folder___2____server___3___,
                  packageName, catalogProjectName, catalogFolderName, catalogServerName)
                  );
            }

            // A package is loaded only if it is not already open, and it is read back through the
            // Package property.
            if (package.State != PackageItemState.Loaded)
            {
                // Load the Package
                var loadedPackage = package.LoadPackage(packageEvents);
            }

            var ssisPackage = package.Package;
            if (ssisPackage == null)
            {
                throw new SsisCatalogPackageNotFoundException(string.Format(System.Globalization.CultureInfo.CurrentCulture,
                  Strings.SsisCatalogWrapper_The_package___0___could_not_be_found_within_project___1____folder___2____server___3___,
                  packageName, catalogProjectName, catalogFolderName, catalogServerName)
                  );
            }

            // The out parameter is assigned only once every lookup has succeeded. On any exception
            // it stays null.
            associatedProject = project;

            return new SsisCatalogPackageResult(ssisPackage, connectionManagerNames);
        }

    /// <summary>
    /// Loads the specified project.
    /// </summary>
    /// <param name="catalogServerName">Name of the catalog server.</param>
    /// <param name="catalogName">Name of the catalog.</param>
    /// <param name="catalogFolderName">Name of the catalog folder.</param>
    /// <param name="catalogProjectName">Name of the catalog project.</param>
    /// <param name="projectPassword">The project password.</param>
    /// <param name="timeoutInSeconds">The timeout in seconds.</param>
    /// <returns>The project.</returns>
    /// <exception cref="System.ArgumentException">
    /// The catalog server name must not be null, empty, or whitespace.;catalogServerName
    /// or
    /// The catalog name must not be null, empty, or whitespace.;catalogName
    /// or
    /// The catalog folder name must not be null, empty, or whitespace.;catalogFolderName
    /// or
    /// The catalog project name must not be null, empty, or whitespace.;catalogProjectName
    /// </exception>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "See inline comments")]
    public object LoadProject(string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string projectPassword, int timeoutInSeconds)
    {
      // The lookups run in order: catalog, then folder, then project. Each throws its own
      // not-found exception, so the first missing level stops the chain.
      if (string.IsNullOrWhiteSpace(catalogServerName))
      {
        throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName");
      }

      if (string.IsNullOrWhiteSpace(catalogName))
      {
        throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName");
      }

      if (string.IsNullOrWhiteSpace(catalogFolderName))
      {
        throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName");
      }

      if (string.IsNullOrWhiteSpace(catalogProjectName))
      {
        throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName");
      }

      var catalog = FindCatalog(catalogServerName, catalogName, timeoutInSeconds);
      var folder = FindFolder(catalog, catalogName, catalogFolderName);
      var project = FindProject(folder, catalogServerName, catalogFolderName, catalogProjectName);
      var projectBytes = project.GetProjectBytes();

      // A null or empty byte array is reported as the project not being found.
      if ((projectBytes == null) || (projectBytes.Length < 1))
      {
        throw new SsisCatalogProjectNotFoundException(string.Format(System.Globalization.CultureInfo.CurrentCulture, 
          Strings.SsisCatalogWrapper_The_project___0___could_not_be_found_in_folder___1___on_server___2___, catalogProjectName, catalogFolderName, catalogServerName
          ));
      }

      // Open Project via stream and return
      var projectStream = new MemoryStream(projectBytes);
      // The stream is left undisposed because the opened project goes on using it after this
      // method returns. The caller owns the returned project and must dispose it.
      var packageProject = Project.OpenProject(projectStream, Project.AccessMode.Read, projectPassword, null);

      // The protection level is forced after opening, so any later save uses the user-key level.
      packageProject.ProtectionLevel = CommonProtectionLevel;

      return packageProject;
    }

    /// <summary>
    /// Loads the parameters from the specified project.
    /// </summary>
    /// <param name="catalogServerName">Name of the catalog server.</param>
    /// <param name="catalogName">Name of the catalog.</param>
    /// <param name="catalogFolderName">Name of the catalog folder.</param>
    /// <param name="catalogProjectName">Name of the catalog project.</param>
    /// <param name="projectPassword">The project password.</param>
    /// <param name="timeoutInSeconds">The timeout in seconds.</param>
    /// <returns> A collection of ssis parameters. </returns>
    /// <exception cref="System.ArgumentException">
    /// The catalog server name must not be null, empty, or whitespace.;catalogServerName
    /// or
    /// The catalog name must not be null, empty, or whitespace.;catalogName
    /// or
    /// The catalog folder name must not be null, empty, or whitespace.;catalogFolderName
    /// or
    /// The catalog project name must not be null, empty, or whitespace.;catalogProjectName
    /// </exception>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Causes problems with the package later if the stream is disposed.")]
    public IEnumerable<SsisParameter> LoadProjectParameters(string catalogServerName, string catalogName,
      string catalogFolderName, string catalogProjectName, string projectPassword, int timeoutInSeconds)
    {
      if (string.IsNullOrWhiteSpace(catalogServerName))
      {
        throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName");
      }

      if (string.IsNullOrWhiteSpace(catalogName))
      {
        throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName");
      }

      if (string.IsNullOrWhiteSpace(catalogFolderName))
      {
        throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName");
      }

      if (string.IsNullOrWhiteSpace(catalogProjectName))
      {
        throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName");
      }

      // Same lookup chain as LoadProject; a missing level throws its not-found exception.
      var catalog = FindCatalog(catalogServerName, catalogName, timeoutInSeconds);
      var folder = FindFolder(catalog, catalogName, catalogFolderName);
      var project = FindProject(folder, catalogServerName, catalogFolderName, catalogProjectName);
      var projectBytes = project.GetProjectBytes();

      if ((projectBytes == null) || (projectBytes.Length < 1))
      {
        throw new SsisCatalogProjectNotFoundException(string.Format(System.Globalization.CultureInfo.CurrentCulture, 
          Strings.SsisCatalogWrapper_The_project___0___could_not_be_found_in_folder___1___on_server___2___, catalogProjectName, catalogFolderName, catalogServerName
          ));
      }

      // The stream is not disposed here, as the suppression on this method explains.
      var projectStream = new MemoryStream(projectBytes);

      // Open Project File from CatalogProject.GetProjectBytes()
      using (var projectFile = Project.OpenProject(projectStream, Project.AccessMode.Read, projectPassword, null))
      {
        // The project is switched to offline mode before its parameters are read.
        if (!projectFile.OfflineMode)
        {
          projectFile.OfflineMode = true;
        }

        projectFile.ProtectionLevel = CommonProtectionLevel;

        // A null parameter collection gives an empty result rather than an exception.
        if (projectFile.Parameters == null)
        {
          return Enumerable.Empty<SsisParameter>();
        }

        // ToList materialises the parameters before the project is disposed at the end of the
        // using block. A lazy query would run after disposal.
        return projectFile.Parameters
          .OfType<Parameter>()
          .Select(p => new SsisParameter
          {
            ParameterType = SsisParameterType.Project,
            ParameterName = p.Name,
            IsSensitive = p.Sensitive,
            IsRequired = p.Required,
            CreationName = p.CreationName,
            DataType = p.DataType,
            Description = p.Description,
            Id = p.ID,
            IsIncludeInDebugDump = p.IncludeInDebugDump,
            Value = p.Value
          }).ToList();
      }
    }

    /// <summary>
    /// Loads the parameters from the specified package in the specified project.
    /// </summary>
    /// <param name="catalogServerName">Name of the catalog server.</param>
    /// <param name="catalogName">Name of the catalog.</param>
    /// <param name="catalogFolderName">Name of the catalog folder.</param>
    /// <param name="catalogProjectName">Name of the catalog project.</param>
    /// <param name="packageName">Name of the package.</param>
    /// <param name="projectPassword">The project password.</param>
    /// <param name="timeoutInSeconds">The timeout in seconds.</param>
    /// <returns>A collection of ssis parameter.</returns>
    /// <exception cref="System.ArgumentException">
    /// The catalog server name must not be null, empty, or whitespace.;catalogServerName
    /// or
    /// The catalog name must not be null, empty, or whitespace.;catalogName
    /// or
    /// The catalog folder name must not be null, empty, or whitespace.;catalogFolderName
    /// or
    /// The catalog project name must not be null, empty, or whitespace.;catalogProjectName
    /// or
    /// The package name must not be null, empty, or whitespace;packageName
    /// </exception>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Causes problems with the package later if the stream is disposed.")]
    public IEnumerable<SsisParameter> LoadPackageParametersInProject(string catalogServerName, string catalogName,
      string catalogFolderName, string catalogProjectName, string projectPassword, string packageName, int timeoutInSeconds)
    {
      if (string.IsNullOrWhiteSpace(catalogServerName))
      {
        throw new ArgumentException("The catalog server name must not be null, empty, or whitespace.", "catalogServerName");
      }

      if (string.IsNullOrWhiteSpace(catalogName))
      {
        throw new ArgumentException("The catalog name must not be null, empty, or whitespace.", "catalogName");
      }

      if (string.IsNullOrWhiteSpace(catalogFolderName))
      {
        throw new ArgumentException("The catalog folder name must not be null, empty, or whitespace.", "catalogFolderName");
      }

      if (string.IsNullOrWhiteSpace(catalogProjectName))
      {
        throw new ArgumentException("The catalog project name must not be null, empty, or whitespace.", "catalogProjectName");
      }

      if (string.IsNullOrWhiteSpace(packageName))
      {
        throw new ArgumentException("The package name must not be null, empty, or whitespace.", "packageName");
      }

      // Same lookup chain as LoadProject; a missing level throws its not-found exception.
      var catalog = FindCatalog(catalogServerName, catalogName, timeoutInSeconds);
      var folder = FindFolder(catalog, catalogName, catalogFolderName);

      var project = FindProject(folder, catalogServerName, catalogFolderName, catalogProjectName);
      var projectBytes = project.GetProjectBytes();

      if ((projectBytes == null) || (projectBytes.Length < 1))
      {
        throw new SsisCatalogProjectNotFoundException(string.Format(
          System.Globalization.CultureInfo.CurrentCulture, 
          Strings.SsisCatalogWrapper_The_project___0___could_not_be_found_in_folder___1___on_server___2___, catalogProjectName, catalogFolderName, catalogServerName
          ));
      }

      var projectStream = new MemoryStream(projectBytes);

      // The password overload is used only for a non-empty password. Null or empty opens the
      // project without one.
      using (var projectFile = string.IsNullOrEmpty(projectPassword) 
        ? Project.OpenProject(projectStream) 
        : Project.OpenProject(projectStream, projectPassword))
      {
        if (!projectFile.OfflineMode)
        {
          projectFile.OfflineMode = true;
        }

        projectFile.ProtectionLevel = CommonProtectionLevel;

        // A null package list gives an empty result.
        if (projectFile.PackageItems == null)
        {
          return Enumerable.Empty<SsisParameter>();
        }

        // Packages with a null stream name are skipped. Matching is ordinal and ignores case.
        var package = projectFile.PackageItems.FirstOrDefault(p => p.StreamName != null && string.Compare(p.StreamName, packageName, StringComparison.OrdinalIgnoreCase) == 0 );

        // A missing package, package object or parameter list gives an empty result here.
        // LoadPackageWithConnections throws in the same case.
        if ((package == null) || (package.Package == null) || (package.Package.Parameters == null))
        {
          return Enumerable.Empty<SsisParameter>();
        }

        // The list is materialised before the project is disposed at the end of the using block.
        return package.Package.Parameters
          .OfType<Parameter>()
          .Select(p => new SsisParameter
          {
            ParameterType = SsisParameterType.Package,
            ParameterName = p.Name,
            IsSensitive = p.Sensitive,
            IsRequired = p.Required,
            CreationName = p.CreationName,
            DataType = p.DataType,
            Description = p.Description,
            Id = p.ID,
            IsIncludeInDebugDump = p.IncludeInDebugDump,
            Value = p.Value
          }).ToList();
      }
    }

    #endregion // Private
  }
}
