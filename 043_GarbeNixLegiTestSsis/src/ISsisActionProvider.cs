using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Wrappers;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// Defines a provider of actions that execute SSIS packages.
    /// </summary>
    public interface ISsisActionProvider
    {
        /// <summary>
        /// Initializes the SSIS components.
        /// </summary>
        void Initialize();

        /// <summary>
        /// Gets the version of SQL Server for which these actions are defined.
        /// </summary>
        SqlServerVersion Version { get; }

        /// <summary>
        /// Loads a package using the specified package reference.
        /// </summary>
        /// <param name="packageReference">Reference to the package to load.</param>
        /// <returns>Returns the package holder that contains the path to the package and services to interact 
        /// with and execute the package.</returns>
        PackageHolder Load( FileSystemObject packageReference );

        /// <summary>
        /// Executes the package.
        /// </summary>
        /// <param name="package">Object that contains the specified package to execute.</param>
        /// <param name="messages">Messages returned from the upgrade process that should be displayed to the user.</param>
        /// <returns>True if the package executed successfully, false if errors occurred.</returns>
        bool Execute(PackageHolder package, out string messages );

        /// <summary>
        /// Executes a task within a package.
        /// </summary>
        /// <param name="package">Object containing the package in which to execute the task.</param>
        /// <param name="taskPath">Path to the task to execute within the package.</param>
        /// <param name="messages">Messages returned from the upgrade process that should be displayed to the user.</param>
        /// <returns>Result of execution.</returns>
        bool ExecuteTask( PackageHolder package, string taskPath, out string messages );

        /// <summary>
        /// Reads the metadata from SSIS package.
        /// </summary>
        /// <param name="location">Location of the package to read metadata from.</param>
        /// <returns>Root item of metadata.</returns>
        SsisItem ReadMetadata( FileSystemObject location );

        /// <summary>
        /// Reads the metadata from SSIS package.
        /// </summary>
        /// <param name="packageObject">Carbon object containing the package tree.</param>
        /// <returns>Root item of metadata.</returns>
        SsisItem ReadMetadata( ICarbonObject packageObject );
 
        /// <summary>
        /// Reads the structure of the SSIS package.
        /// </summary>
        /// <param name="location">Location of package in the file system.</param>
        /// <returns>Structure of the package if no errors occurred, null otherwise.</returns>
        ICarbonObject ReadCarbonTree( FileSystemObject location );

        /// <summary>
        /// Reads all the connection strings from a SSIS package.
        /// </summary>
        /// <param name="location">Location of the package in the file system.</param>
        /// <returns>List of connection strings.</returns>
        IEnumerable<IConnection> ReadConnectionStrings( FileSystemObject location );

        /// <summary>
        /// Sets the property at the specified path to the specified value.
        /// </summary>
        /// <param name="package">Object containing the package for which the property is set.</param>
        /// <param name="propertyPath">Path of the property to set.</param>
        /// <param name="value">Value to set the property to.</param>
        void SetProperty( PackageHolder package, string propertyPath, object value );

        /// <summary>
        /// Gets the value of the property at the specified path.
        /// </summary>
        /// <param name="package">Object containing the package for which the property is obtained.</param>
        /// <param name="propertyPath">Path of the property to obtain.</param>
        /// <returns>Value of the property.</returns>
        object GetProperty( PackageHolder package, string propertyPath );

        /// <summary>
        /// Gets the SSIS source provider used to access data sources while building 
        /// the SSIS items in the package structure. 
        /// </summary>
        ISsisSourceProvider SourceProvider { get; }
    }
}
