using System;
using System.Data.SqlClient;
using System.Globalization;
using System.IO;
using System.Text;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Sql.Helper;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Sql.Models;
using GarbeNix.Common.Wrappers;
using GarbeNix.Common.Providers.Ssis2017.Properties;

namespace GarbeNix.Common.Providers.Ssis2017
{
    /// <summary>
    /// Provides helper methods to load Integration Services packages.
    /// </summary>
    public static class PackageLoader
    {
        /// <summary>
        /// Shared Application instance used to load packages.
        /// </summary>
        internal static readonly Application ApplicationInstance = new Application();

        /// <summary>
        /// Deserializes a SSIS package from a .dtsx file, SQL database, SSISDB, SSIS Server or Integration Services project.
        /// </summary>
        /// <param name="fileSystemObject">An object that represents the location of the package.</param>
        /// <param name="connectTimeoutInSeconds">The time out in seconds to make a connection to SQL Server and/or SSISDB</param>
        /// <returns>
        /// An <see cref="Package"/> object.
        /// </returns>
        public static Package LoadPackage(FileSystemObject fileSystemObject, int connectTimeoutInSeconds)
        {
            // The load is tried first without an event sink. Only on failure is it repeated with a
            // collector, so a failing package is loaded twice.
            try
            {
                return LoadPackage(fileSystemObject, connectTimeoutInSeconds, (IDTSEvents)null);
            }
            catch (DtsException ex)
            {
                // Only this error code passes through as the original DtsException. Every other
                // DtsException ends as an InvalidDataException with the first exception as its
                // inner exception.
                if (ex.ErrorCode == unchecked((int)0xC0014037))
                {
                    //// This DTS error is rethrown unchanged.
                    throw;
                }

                //// Code below is used to get the DTS events for the package, preserving the original exception,
                //// Also throws a new exception with a message containing the DTS messages.
                var events = new DtsEvents();
                // The second load is expected to fail again, and its exception is dropped because
                // only the messages it reported are wanted. If it succeeds, its package is
                // discarded and the wrapper still throws.
                try
                {
                    LoadPackage(fileSystemObject, connectTimeoutInSeconds, events);
                }
                catch (DtsException)
                {
                    //// The messages are collected by the events.
                }

                //// At this point, just combining the messages to wrap the exception
                throw new InvalidDataException(string.Format(CultureInfo.CurrentCulture, Strings.PackageLoader_While_reading___0_____1_, fileSystemObject?.FullPath, events.Messages), ex);
            }
        }

        /// <summary>
        /// Deserializes a SSIS package from a .dtsx file, SQL database, SSISDB, SSIS Server or Integration Services project.
        /// </summary>
        /// <param name="fileSystemObject">An object that represents the location of the package.</param>
        /// <param name="connectTimeoutInSeconds">The time out in seconds to make a connection to SQL Server and/or SSISDB</param>
        /// <param name="associatedProject">out parameter provides access to the project being loaded that has an in memory reference to the dtsx</param>
        /// <returns>
        /// An <see cref="Package"/> object.
        /// </returns>
        public static Package LoadPackage(FileSystemObject fileSystemObject, int connectTimeoutInSeconds, out object associatedProject)
        {
            // Same retry-and-wrap flow as the overload above, but this one also retains the
            // project on both attempts.
            try
            {
                return LoadPackage(fileSystemObject, connectTimeoutInSeconds, out associatedProject, (IDTSEvents)null);
            }
            catch (DtsException ex)
            {
                if (ex.ErrorCode == unchecked((int)0xC0014037))
                {
                    //// This DTS error is rethrown unchanged.
                    throw;
                }

                //// Code below is used to get the DTS events for the package, preserving the original exception,
                //// Also throws a new exception with a message containing the DTS messages.
                var events = new DtsEvents();
                try
                {
                    LoadPackage(fileSystemObject, connectTimeoutInSeconds, out associatedProject, events);
                }
                catch (DtsException)
                {
                    //// The messages are collected by the events.
                }

                //// At this point, just combining the messages to wrap the exception
                throw new InvalidDataException(string.Format(CultureInfo.CurrentCulture, Strings.PackageLoader_While_reading___0_____1_, fileSystemObject?.FullPath, events.Messages), ex);
            }
        }

        /// <summary>
        /// Deserializes a SSIS package from a .dtsx file, SQL database, SSISDB, SSIS Server or Integration Services project.
        /// </summary>
        /// <param name="fileSystemObject">An object that represents the location of the package.</param>
        /// <param name="connectTimeoutInSeconds">The time out in seconds to make a connection to SQL Server and/or SSISDB</param>
        /// <param name="dtsEvents">SSIS Event to be notified</param>
        /// <returns>
        /// An <see cref="Package"/> object.
        /// </returns>
        public static Package LoadPackage(FileSystemObject fileSystemObject, int connectTimeoutInSeconds, IDTSEvents dtsEvents)
        {
            // The project is never retained through this overload, so the out value stays null and
            // is dropped.
            return LoadPackage(fileSystemObject, connectTimeoutInSeconds, out _, dtsEvents, false);
        }

        /// <summary>
        /// Deserializes a SSIS package from a .dtsx file, SQL database, SSISDB, SSIS Server or Integration Services project.
        /// </summary>
        /// <param name="fileSystemObject">An object that represents the location of the package.</param>
        /// <param name="connectTimeoutInSeconds">The time out in seconds to make a connection to SQL Server and/or SSISDB</param>
        /// <param name="associatedProject">out parameter provides access to the project being loaded that has an in memory reference to the dtsx</param>
        /// <param name="dtsEvents">SSIS Event to be notified</param>
        /// <returns>
        /// An <see cref="Package"/> object.
        /// </returns>
        public static Package LoadPackage(FileSystemObject fileSystemObject, int connectTimeoutInSeconds, out object associatedProject, IDTSEvents dtsEvents)
        {
            // This overload always retains the project, unlike the one without an out parameter.
            return LoadPackage(fileSystemObject, connectTimeoutInSeconds, out associatedProject, dtsEvents, true);
        }

        /// <summary>
        /// Deserializes a SSIS package from a .dtsx file, SQL database, SSISDB, SSIS Server or Integration Services project.
        /// </summary>
        /// <param name="fileSystemObject">An object that represents the location of the package.</param>
        /// <param name="connectTimeoutInSeconds">The time out in seconds to make a connection to SQL Server and/or SSISDB</param>
        /// <param name="associatedProject">out parameter provides access to the project being loaded that has an in memory reference to the dtsx</param>
        /// <param name="dtsEvents">SSIS Event to be notified</param>
        /// <param name="retainProjectInMemory">Whether the project containing the package is returned through <paramref name="associatedProject"/></param>
        /// <returns>
        /// An <see cref="Package"/> object.
        /// </returns>
        public static Package LoadPackage(FileSystemObject fileSystemObject, int connectTimeoutInSeconds, out object associatedProject, IDTSEvents dtsEvents, bool retainProjectInMemory)
        {
            if (fileSystemObject == null)
            {
                throw new ArgumentNullException(nameof(fileSystemObject));
            }

            // Set to null before anything else so every return path assigns it. Only the catalog
            // and project branches with retainProjectInMemory overwrite it.
            associatedProject = null;
            // A null object and a blank path both raise ArgumentNullException under the same
            // parameter name.
            if (string.IsNullOrWhiteSpace(fileSystemObject.FullPath))
            {
                throw new ArgumentNullException(nameof(fileSystemObject));
            }

            // The catalog and project branches never touch ApplicationInstance and do not receive
            // dtsEvents. Events passed in get nothing from these loads, so the retry in the
            // wrapping overloads gathers no messages for them.
            if (fileSystemObject.Location == PackageLocation.SsisCatalog)
            {
                ISsisCatalogWrapper target = new SsisCatalogWrapper();
                var location = SsisCatalogPackageLocationWrapper.Create(fileSystemObject);

                if (retainProjectInMemory)
                {
                    // The as cast yields null rather than throwing if the wrapper returns
                    // something other than a Package.
                    return target.LoadPackageFromSsisCatalog(location.SsisInstance, location.CatalogName, location.FolderName, location.ProjectName, location.PackageName, fileSystemObject.Password, connectTimeoutInSeconds, out associatedProject) as Package;
                }

                return target.LoadPackageFromSsisCatalog(location.SsisInstance, location.CatalogName, location.FolderName, location.ProjectName, location.PackageName, fileSystemObject.Password, connectTimeoutInSeconds) as Package;
            }

            if (fileSystemObject.Location == PackageLocation.SsisProject)
            {
                var target = new SsisProjectWrapper();

                if (retainProjectInMemory)
                {
                    return target.LoadDtsPackageFromCompiledSsisProject(fileSystemObject.OriginalSource, fileSystemObject.Password, fileSystemObject.Name, out associatedProject);
                }

                return target.LoadDtsPackageFromCompiledSsisProject(fileSystemObject.OriginalSource, fileSystemObject.Password, fileSystemObject.Name) as Package;
            }

            // The password stays on the shared instance until the next call replaces it.
            // Concurrent callers all share this one instance.
            ApplicationInstance.PackagePassword = fileSystemObject.Password;

            // These locations treat FullPath as a file path and do not read ConnectionString.
            if (fileSystemObject.Location == PackageLocation.File || fileSystemObject.Location == PackageLocation.File || fileSystemObject.Location == PackageLocation.FileSystem)
            {
                return ApplicationInstance.LoadPackage(fileSystemObject.FullPath, dtsEvents);
            }

            // Every branch below takes its server and credentials from ConnectionString. A null
            // string gives an empty builder, so DataSource is empty and the local machine name is
            // used.
            var connectionStringBuilder = new SqlConnectionStringBuilder(fileSystemObject.ConnectionString);

            if (fileSystemObject.Location == PackageLocation.SsisServer)
            {
                var server = connectionStringBuilder.MachineName();
                return ApplicationInstance.LoadFromDtsServer(fileSystemObject.FullPath, server, dtsEvents);
            }

            // Local aliases become the machine name; for example "(local)" or "." turns into
            // Environment.MachineName. Any other value, including "(local)\SQLEXPRESS", passes
            // through unchanged.
            var serverName = ParseServerName(connectionStringBuilder.DataSource);

            // With integrated security, empty credentials are passed and any UserID or Password in
            // the string is ignored.
            if (connectionStringBuilder.IntegratedSecurity)
            {
                return ApplicationInstance.LoadFromSqlServer(fileSystemObject.FullPath, serverName, string.Empty, string.Empty, dtsEvents);
            }

            return ApplicationInstance.LoadFromSqlServer(fileSystemObject.FullPath, serverName, connectionStringBuilder.UserID, connectionStringBuilder.Password, dtsEvents);
        }

        [System.ComponentModel.Localizable(false)]
        private static string ParseServerName(string server)
        {
            // A null or empty data source is taken to mean the local machine.
            if (string.IsNullOrEmpty(server))
            {
                return Environment.MachineName;
            }

            // The trimmed copy is used only for matching. A value that is not an alias is returned
            // untrimmed, so " srv " stays " srv ".
            var trimmedServerName = server.Trim();
            if (string.Equals(trimmedServerName, "LOCALHOST", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(trimmedServerName, "(LOCALHOST)", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(trimmedServerName, "(LOCAL)", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(trimmedServerName, ".", StringComparison.Ordinal) ||
                string.Equals(trimmedServerName, "127.0.0.1", StringComparison.Ordinal))
            {
                return Environment.MachineName;
            }

            return server;
        }

        /// <summary>
        /// Used to intercept messages from the PackageLoader.
        /// </summary>
        public class DtsEvents : IDTSEvents
        {
            /// <summary>
            /// Warnings, information and errors are gathered here, one line each, in the order they
            /// are raised. All other events are ignored.
            /// </summary>
            private readonly StringBuilder _errors = new StringBuilder();

            public string Messages => _errors.ToString();

            #region IDTSEvents Members

            public void OnPreValidate(Executable exec, ref bool fireAgain)
            {
            }

            public void OnPostValidate(Executable exec, ref bool fireAgain)
            {
            }

            public void OnPreExecute(Executable exec, ref bool fireAgain)
            {
            }

            public void OnPostExecute(Executable exec, ref bool fireAgain)
            {
            }

            public void OnWarning(DtsObject source, int warningCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError)
            {
                // Formatted with the invariant culture, unlike the wrapping message, which uses
                // the current culture.
                _errors.AppendLine(string.Format(CultureInfo.InvariantCulture, Strings.DtsEvents_Warning, warningCode, subComponent, description));
            }

            public void OnInformation(DtsObject source, int informationCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError, ref bool fireAgain)
            {
                _errors.AppendLine(string.Format(CultureInfo.InvariantCulture, Strings.DtsEvents_Info, informationCode, subComponent, description));
            }

            public bool OnError(DtsObject source, int errorCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError)
            {
                _errors.AppendLine(string.Format(CultureInfo.InvariantCulture, Strings.DtsEvents_Error, errorCode, subComponent, description));
                return false;
            }

            public void OnTaskFailed(TaskHost taskHost)
            {
            }

            public void OnProgress(TaskHost taskHost, string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool fireAgain)
            {
            }

            public bool OnQueryCancel()
            {
                // Never requests cancellation, so the load runs its course while messages are
                // gathered.
                return false;
            }

            public void OnBreakpointHit(IDTSBreakpointSite breakpointSite, BreakpointTarget breakpointTarget)
            {
            }

            public void OnExecutionStatusChanged(Executable exec, DTSExecStatus newStatus, ref bool fireAgain)
            {
            }

            public void OnVariableValueChanged(DtsContainer dtsContainer, Variable variable, ref bool fireAgain)
            {
            }

            public void OnCustomEvent(TaskHost taskHost, string eventName, string eventText, ref object[] arguments, string subComponent, ref bool fireAgain)
            {
            }

            #endregion IDTSEvents Members
        }
    }
}
