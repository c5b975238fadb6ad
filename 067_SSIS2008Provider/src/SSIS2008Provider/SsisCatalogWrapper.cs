/*
 * Registers through MEF as the ISsisCatalogWrapper for SQL Server 2008; IsSupported returns false
 * and ProviderSqlServerVersion reports Sql2008. Every catalog operation throws
 * NotImplementedException. The overloads without a timeout forward to their timeout-taking
 * counterparts with 0, so they end in the same exception. LoadCatalogChildren first rejects a null
 * argument with ArgumentNullException. The out-parameter overload of LoadPackageFromSsisCatalog
 * sets associatedProject to null before throwing.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Sql.Models;
using GarbeNix.Common.Wrappers;
using GarbeNix.CarbonFramework;

namespace SSIS2008Provider
{
    /// <summary>
    /// The Export attribute lets a MEF container supply this class wherever an ISsisCatalogWrapper
    /// import is requested.
    /// </summary>
    [Export(typeof (ISsisCatalogWrapper))]
    public sealed class SsisCatalogWrapper : ISsisCatalogWrapper
    {
        #region Constructors
        /// <summary>
        /// The class holds no state, so there is nothing to initialize.
        /// </summary>
        public SsisCatalogWrapper()
        {
        }
        #endregion

        #region Public Interface Members
        /// <summary>
        /// Returns false for this provider whatever catalog a caller has in mind.
        /// </summary>
        public bool IsSupported
        {
            get { return false; }
        }

        /// <summary>
        /// Names the SQL Server release this provider is tied to, independently of IsSupported.
        /// </summary>
        public SqlServerVersion ProviderSqlServerVersion
        {
            get { return SqlServerVersion.Sql2008; }
        }

        /// <summary>
        /// Forwards with a timeout of 0 to the two-argument overload, which throws
        /// NotImplementedException.
        /// </summary>
        public IEnumerable<FileSystemObject> LoadSsisCatalogContents(string catalogServerName)
        {
            return LoadSsisCatalogContents(catalogServerName, 0);
        }

        /// <summary>
        /// This body has no catch; it throws NotImplementedException for any server name, including
        /// null or empty.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Read Only Operation")]
        public IEnumerable<FileSystemObject> LoadSsisCatalogContents(string catalogServerName,
                                                                     int connectTimeoutInSeconds)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Throws NotImplementedException for any server and catalog name without reading a
        /// version.
        /// </summary>
        public SqlServerVersion GetSsisCatalogVersion(string catalogServerName,
                                                      string catalogName)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Passes every argument through unchanged and adds a timeout of 0; the seven-argument
        /// overload then throws NotImplementedException.
        /// </summary>
        public string LoadPackageXmlFromSsisCatalog(string catalogServerName,
                                                    string catalogName,
                                                    string catalogFolderName,
                                                    string catalogProjectName,
                                                    string packageName,
                                                    string projectPassword)
        {
            return LoadPackageXmlFromSsisCatalog(catalogServerName,
                                                 catalogName,
                                                 catalogFolderName,
                                                 catalogProjectName,
                                                 packageName,
                                                 projectPassword,
                                                 0);
        }

        /// <summary>
        /// Throws NotImplementedException before any argument, including the password, is examined.
        /// </summary>
        public string LoadPackageXmlFromSsisCatalog(string catalogServerName,
                                                    string catalogName,
                                                    string catalogFolderName,
                                                    string catalogProjectName,
                                                    string packageName,
                                                    string projectPassword,
                                                    int connectTimeoutInSeconds)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Adds a timeout of 0 and forwards to the seven-argument overload, so the call ends in
        /// NotImplementedException.
        /// </summary>
        public object LoadPackageFromSsisCatalog(string catalogServerName, string catalogName,
                                                 string catalogFolderName, string catalogProjectName,
                                                 string packageName, string projectPassword)
        {
            return LoadPackageFromSsisCatalog(catalogServerName, catalogName,
                                              catalogFolderName, catalogProjectName,
                                              packageName, projectPassword, 0);
        }

        public object LoadPackageFromSsisCatalog(string catalogServerName, string catalogName,
                                                 string catalogFolderName, string catalogProjectName,
                                                 string packageName, string projectPassword,
                                                 int connectTimeoutInSeconds)
        {
            throw new NotImplementedException();
        }

        public object LoadPackageFromSsisCatalog(string catalogServerName, string catalogName,
                                                 string catalogFolderName, string catalogProjectName,
                                                 string packageName, string projectPassword,
                                                 int connectTimeoutInSeconds,
                                                 out object associatedProject)
        {
            // Because the method never returns normally, a caller never observes this null.
            associatedProject = null;
            throw new NotImplementedException();
        }

        public IEnumerable<string> LoadProjectConnectionManagerNames(string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string projectPassword, int timeoutInSeconds)
        {
            throw new NotImplementedException();
        }

        public void LoadCatalogChildren(FileSystemObject fileSystemObject,
                                        int connectionTimeoutInSeconds)
        {
            // The null check runs first, so a null argument gets ArgumentNullException naming
            // fileSystemObject rather than NotImplementedException.
            if(fileSystemObject == null)
            {
                throw new ArgumentNullException("fileSystemObject");
            }

            // Any non-null object reaches this throw, with its children left as they were.
            throw new NotImplementedException();
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope",
            Justification = "See inline comments")]
        public object LoadProject(string catalogServerName, string catalogName,
                                  string catalogFolderName, string catalogProjectName,
                                  string projectPassword, int timeoutInSeconds)
        {
            // Throws NotImplementedException; no project object is created or returned.
            throw new NotImplementedException();
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope",
            Justification = "Causes problems with the package later if the stream is disposed.")]
        public IEnumerable<SsisParameter> LoadProjectParameters(string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string projectPassword, int timeoutInSeconds)
        {
            // Throws NotImplementedException for every combination of arguments; no parameter list
            // is built.
            throw new NotImplementedException();
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope",
            Justification = "Causes problems with the package later if the stream is disposed.")]
        public IEnumerable<SsisParameter> LoadPackageParametersInProject(string catalogServerName, string catalogName, string catalogFolderName, string catalogProjectName, string projectPassword, string packageName, int timeoutInSeconds)
        {
            // Same as LoadProjectParameters with packageName added: it throws
            // NotImplementedException without reading any argument.
            throw new NotImplementedException();
        }

        #endregion
    }
}
