using System.Collections.Generic;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Sql.Models;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Sql.Interface
{
    /// <summary>
    /// Defines the wrapper of the DTS utility.
    /// </summary>
    public interface ISsisProjectWrapper
    {
        /// <summary>
        /// Returns true if the requested file is a valid <see cref="SqlServerVersion.Sql2012"/> build packaging (*.ispac) SSIS Project.
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">The file system path for the requested *.ispac file.</param>
        /// <param name="projectPassword">The project password to use for decryption of protected packages and source connection managers.</param>
        bool IsCompiledProjectCompatible(string compiledSsisProjectFilePath, string projectPassword);

        /// <summary>
        /// Provides whether or not DtsPackage loading is supported in the current environment.
        /// </summary>
        bool IsSupported { get; }

        /// <summary>
        /// The SQL Server version this Project Wrapper object is capible of working with.
        /// </summary>
        SqlServerVersion SqlServerVersion { get; }

        /// <summary>
        /// Loads the requested package object from an <see cref="SqlServerVersion.Sql2012"/> build packaging (*.ispac) SSIS Project without first creating a <see cref="SqlServerVersion.Sql2012"/> Ssis Project object.
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">Path to the compiled SSIS Project (*.ispac) containing the requested package.</param>
        /// <param name="projectPassword">The project password to use for decryption of protected packages and source connection managers.</param>
        /// <param name="packageName">The name of the package to retrieve.</param>
        object LoadDtsPackageFromCompiledSsisProject(string compiledSsisProjectFilePath, string projectPassword, string packageName);

        /// <summary>
        /// Loads the compiled SSIS Project object from a <see cref="SqlServerVersion.Sql2012"/> compiled SSIS project (*.ispac) file.
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">Path to the compiled SSIS Project (*.ispac) containing the requested package.</param>
        /// <param name="projectPassword">The project password to use for decryption of protected packages and source connection managers.</param>
        object LoadDtsProjectFromCompiledSsisProject(string compiledSsisProjectFilePath, string projectPassword);

        /// <summary>
        /// Retrieves all DtsPackages from the given file
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">Path to the compiled SSIS Project (*.ispac) containing the requested package collection.</param>
        /// <param name="projectPassword">The project password to use for decryption of protected packages and source connection managers.</param>
        IEnumerable<FileSystemObject> LoadPackagesFromCompiledSsisProject(string compiledSsisProjectFilePath, string projectPassword);

        /// <summary>
        /// Returns the Xml of the specified package in a compiled SSIS project.
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">Path to the compiled SSIS Project (*.ispac) containing the requested package.</param>
        /// <param name="packageName">The package name in the compiled project.</param>
        /// <param name="projectPassword">The project password to use for decryption of protected packages and source connection managers.</param>
        string LoadPackageXmlFromCompiledSsisProject(string compiledSsisProjectFilePath, string packageName, string projectPassword);

        /// <summary>
        /// Retrieves all parameters from a compiled Ssis Project, which are determined to be not-invoked parameters.
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">The path to the compiled Ssis project (*.ispac) file to read (including the file name).</param>
        /// <param name="projectPassword">The password for the project if encrypted.</param>
        IEnumerable<SsisParameter> LoadParametersFromCompiledProject(string compiledSsisProjectFilePath, string projectPassword);

        /// <summary>
        /// Retrieves all parameters from a specified package in a compiled Ssis Project, which are determined to be not-invoked parameters.
        /// </summary>
        /// <param name="compiledSsisProjectFilePath">The path to the compiled Ssis project (*.ispac) file to read (including the file name).</param>
        /// <param name="packageName">The name of the package containing the parameters to retrieve.</param>
        /// <param name="projectPassword">The password for the project if encrypted.</param>
        IEnumerable<SsisParameter> LoadParametersFromCompiledProjectPackage(string compiledSsisProjectFilePath,
                                                                                   string packageName, string projectPassword);
    }
}
