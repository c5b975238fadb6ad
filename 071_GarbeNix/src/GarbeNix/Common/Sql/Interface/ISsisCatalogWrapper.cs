using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Sql.Models;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Sql.Interface
{
    /// <summary>
    /// Defines the wrapper of the IS Catalog Utility.
    /// </summary>
    [Localizable(false)]
    public interface ISsisCatalogWrapper
    {
        ///<summary>
        /// Determines if the SsisCatalogWrapper is supported by the user's environment.
        ///</summary>
        bool IsSupported { get; }

        ///<summary>
        /// The SQL Server Version the Wrapper is capible of loading.
        ///</summary>
        SqlServerVersion ProviderSqlServerVersion { get; }

        /// <summary>
        /// Returns the version of the SQL Server Integration Services Catalog specified.
        /// </summary>
        /// <param name="catalogServerName">The server name instance housing the SSIS Catalog.</param>
        /// <param name="catalogName">The database name of the SSIS Catalog.</param>
        /// <returns>The version of the SQL Server Instance housing the SSIS Catalog, as a <see cref="SqlServerVersion" /> value.</returns>
        SqlServerVersion GetSsisCatalogVersion(string catalogServerName, string catalogName);

        /// <summary>
        /// Loads the children of the specified <see cref="FileSystemObject" />, which is usually a folder representing a SSIS catalog instance.
        /// </summary>
        /// <param name="fileSystemObject">The <see cref="FileSystemObject" /> representing a SSIS catalog instance top level folder </param>
        /// <param name="connectionTimeoutInSeconds">Connection timeout value to use while loading child tiems.</param>
        void LoadCatalogChildren(FileSystemObject fileSystemObject, int connectionTimeoutInSeconds);

        /// <summary>
        /// Returns the DtsPackage retrieved from the specified Ssis Catalog.
        /// </summary>
        /// <param name="catalogServerName">The server name instance housing the SSIS Catalog.</param>
        /// <param name="catalogName">The database name of the SSIS Catalog.</param>
        /// <param name="catalogFolderName">The folder name of the SSIS Catalog.</param>
        /// <param name="catalogProjectName">The project name of the SSIS Catalog.</param>
        /// <param name="packageName">The package name of the SSIS Catalog.</param>
        /// <param name="projectPassword">The encryption password of project containing the requested package.</param>
        /// <param name="connectTimeoutInSeconds">Integer timeout value which is used for generating SSIS catalog connections.</param>
        [SuppressMessage("Microsoft.Design", "CA1007:UseGenericsWhereAppropriate", Justification = "Needs to be object to avoid specific IS version reference")]
        object LoadPackageFromSsisCatalog(string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string packageName, string projectPassword, int connectTimeoutInSeconds);

        /// <summary>
        /// Returns the DtsPackage retrieved from the specified Ssis Catalog.
        /// </summary>
        /// <param name="catalogServerName">The server name instance housing the SSIS Catalog.</param>
        /// <param name="catalogName">The database name of the SSIS Catalog.</param>
        /// <param name="catalogFolderName">The folder name of the SSIS Catalog.</param>
        /// <param name="catalogProjectName">The project name of the SSIS Catalog.</param>
        /// <param name="packageName">The package name of the SSIS Catalog.</param>
        /// <param name="projectPassword">The encryption password of project containing the requested package.</param>
        /// <param name="connectTimeoutInSeconds">Integer timeout value which is used for generating SSIS catalog connections.</param>
        /// <param name="associatedProject">A buffer to receive the parent project object, from <see cref="LoadProject(string,string,string,string,string,int)"/>.</param>
        [SuppressMessage("Microsoft.Design", "CA1007:UseGenericsWhereAppropriate", Justification = "Needs to be object to avoid specific IS version reference")]
        object LoadPackageFromSsisCatalog(string catalogServerName, string catalogName,
                                                 string catalogFolderName, string catalogProjectName, string packageName,
                                                 string projectPassword, int connectTimeoutInSeconds, out object associatedProject);
        
        /// <summary>
        /// Retrieves all parameters for all packages in the given path.
        /// </summary>
        /// <param name="catalogServerName">The name of the server on which the calalog resides.</param>
        /// <param name="catalogName">The name of the catalog.</param>
        /// <param name="catalogFolderName">The name of the folder containing the catalog project.</param>
        /// <param name="catalogProjectName">The name of the catalog project containing the packages with the specified parameters.</param>
        /// <param name="projectPassword">The password for access to the catalog, when and if necessary.</param>
        /// <param name="packageName">Only retrieve parameters from this package, or from all packages if empty or null.</param>
        /// <param name="timeoutInSeconds">The database connection timeout setting.</param>
        /// <returns>A collection of SSIS parameters meeting the filter.</returns>
        IEnumerable<SsisParameter> LoadPackageParametersInProject(
            string catalogServerName,
            string catalogName,
            string catalogFolderName,
            string catalogProjectName,
            string projectPassword, string packageName, int timeoutInSeconds);

        /// <summary>
        /// Returns the Xml retrieved from the specified Ssis Catalog.
        /// </summary>
        /// <param name="catalogServerName">The server name instance housing the SSIS Catalog.</param>
        /// <param name="catalogName">The database name of the SSIS Catalog.</param>
        /// <param name="catalogFolderName">The folder name of the SSIS Catalog.</param>
        /// <param name="catalogProjectName">The project name of the SSIS Catalog.</param>
        /// <param name="packageName">The package name of the SSIS Catalog.</param>
        /// <param name="projectPassword">The encryption password of project containing the requested package.</param>
        string LoadPackageXmlFromSsisCatalog(string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string packageName, string projectPassword);

        /// <summary>
        /// Returns the Xml retrieved from the specified Ssis Catalog.
        /// </summary>
        /// <param name="catalogServerName">The server name instance housing the SSIS Catalog.</param>
        /// <param name="catalogName">The database name of the SSIS Catalog.</param>
        /// <param name="catalogFolderName">The folder name of the SSIS Catalog.</param>
        /// <param name="catalogProjectName">The project name of the SSIS Catalog.</param>
        /// <param name="packageName">The package name of the SSIS Catalog.</param>
        /// <param name="projectPassword">The encryption password of project containing the requested package.</param>
        /// <param name="connectTimeoutInSeconds">The number of seconds to pause before timing out.</param>
        string LoadPackageXmlFromSsisCatalog(string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName,
                                                    string packageName, string projectPassword, int connectTimeoutInSeconds);

        /// <summary>
        /// Loads and returns the project from an SSIS catalog instance.
        /// </summary>
        /// <param name="catalogServerName">The server name instance housing the SSIS Catalog.</param>
        /// <param name="catalogName">The database name of the SSIS Catalog.</param>
        /// <param name="catalogFolderName">The folder name of the SSIS Catalog.</param>
        /// <param name="catalogProjectName">The project name of the SSIS Catalog.</param>
        /// <param name="projectPassword">The encryption password of project containing the requested package.</param>
        /// <param name="timeoutInSeconds">The number of seconds to pause before timing out.</param>
        object LoadProject(string catalogServerName, string catalogName,
                                  string catalogFolderName, string catalogProjectName, string projectPassword, int timeoutInSeconds);

        /// <summary>
        /// Retrieve all connection managers in a project in an SSIS Catalog instance.
        /// </summary>
        /// <param name="catalogServerName">The server name instance housing the SSIS Catalog.</param>
        /// <param name="catalogName">The database name of the SSIS Catalog.</param>
        /// <param name="catalogFolderName">The folder name of the Catalog project.</param>
        /// <param name="catalogProjectName">The project name of the SSIS Catalog.</param>
        /// <param name="projectPassword">The password with which to decrypt the protected project.</param>
        /// <param name="timeoutInSeconds">The number of seconds to pause before timing out.</param>
        IEnumerable<string> LoadProjectConnectionManagerNames(string catalogServerName, string catalogName,
                                                  string catalogFolderName, string catalogProjectName, string projectPassword, int timeoutInSeconds);
        /// <summary>
        /// Retrieve all parameters for a project in an SSIS Catalog instance.
        /// </summary>
        /// <param name="catalogServerName">The server name instance housing the SSIS Catalog.</param>
        /// <param name="catalogName">The database name of the SSIS Catalog.</param>
        /// <param name="catalogFolderName">The folder name of the Catalog project.</param>
        /// <param name="catalogProjectName">The project name of the SSIS Catalog.</param>
        /// <param name="projectPassword">The password with which to decrypt the protected project.</param>
        /// <param name="timeoutInSeconds">The number of seconds to pause before timing out.</param>
        IEnumerable<SsisParameter> LoadProjectParameters(string catalogServerName, string catalogName,
                                                  string catalogFolderName, string catalogProjectName, string projectPassword, int timeoutInSeconds);

        /// <summary>
        /// Retrieves the file system objects loaded from the specified SQL Server instance.
        /// </summary>
        /// <param name="catalogServerName">The SQL Server instance name which is to be searched for List SSIS Catalog instances.</param>
        /// <returns>A collection of FileSystemObject instances for each SSIS entity retrieved form the specified SQL Server instance.</returns>
        IEnumerable<FileSystemObject> LoadSsisCatalogContents(string catalogServerName);

        ///<summary>
        /// Retrieves the file system objects loaded from the specified SQL Server instance.
        ///</summary>
        ///<param name="catalogServerName">The SQL Server instance name which is to be searched for List SSIS Catalog instances.</param>
        ///<param name="connectTimeoutInSeconds">The number of seconds to pause before timing out.</param>
        ///<remarks>This overload of LoadSsisCatalogContents is used to retrieve the technical folders and entities from the SSIS Catalog of the specified SQL Server instance.</remarks>
        ///<returns>A collection of FileSystemObject instances for each SSIS entity retrieved form the specified SQL Server instance.</returns>
        IEnumerable<FileSystemObject> LoadSsisCatalogContents(string catalogServerName, int connectTimeoutInSeconds);
    }
}
