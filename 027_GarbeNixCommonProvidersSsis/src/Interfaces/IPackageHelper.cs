/*
 * Declares operations for reading SSIS solution, project and package files: loading the packages,
 * templates and projects they list, reading file contents, mapping extensions to file-system
 * types, and finding protection levels and SQL Server versions.
 */
using System.Collections.Generic;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Providers.Ssis.Interfaces
{
	public interface IPackageHelper
	{
		void AssignPackageProtectionLevel(FileSystemObject fileSystemObject, string packageFileContents);
		FileSystemObjectType DetectFileSystemType(string extension);
		string GetFileContents(string filePath);
		SqlServerVersion GetPackageSsisVersion(FileSystemObject fileSystemObject);
		/// <summary>
		/// GetPackageSsisVersion accepts either a file-system object or raw package content, each
		/// with or without a fallback version.
		/// </summary>
		SqlServerVersion GetPackageSsisVersion(string packageContent);
		SqlServerVersion GetPackageSsisVersion(FileSystemObject fileSystemObject, SqlServerVersion defaultSqlServerVersion);
		SqlServerVersion GetPackageSsisVersion(string packageContent, SqlServerVersion defaultSqlServerVersion);
		SsisPackageProtectionLevel GetProjectProtectionLevel(FileSystemObject fileSystemObject);
		SqlServerVersion GetProjectVersion(FileSystemObject fileSystemObject);
		SqlServerVersion GetSolutionVersion(FileSystemObject fileSystemObject);
		IList<FileSystemObject> LoadPackagesFromSsisProject(string projectPath);
		IEnumerable<FileSystemObject> LoadProjectsFromSsisSolution(string solutionPath);
		IList<FileSystemObject> LoadTemplatesFromSsisProject(string projectPath);
	}
}
