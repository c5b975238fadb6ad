namespace GarbeNix.Common.Sql.Models
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Linq;
	using System.Security.Permissions;
	using Common.Wrappers;

	/// <summary>
	/// Represents the possible locations of a package in SSIS when using the native catalog structure.
	/// </summary>
	[Localizable(false)]
	public sealed class SsisCatalogPackageLocationWrapper
	{
		/// <summary>
		/// '|||' - the standard splitter for identifying different nodes in a catalog path
		/// </summary>
		public const string PathSplitter = "|||";

		/// <summary>
		/// Gets the characters used to separate the location
		/// </summary>
		/// <value>
		/// The path splitter chars.
		/// </value>
		public static IEnumerable<string> CatalogPathSplitterChars
		{
			get { return new[] { PathSplitter }; }
		}

		/// <summary>
		/// Gets or sets the name of the catalog in which the package is stored in SSIS.
		/// </summary>
		/// <value>
		/// The name of the catalog.
		/// </value>
		public string CatalogName { get; set; }

		/// <summary>
		/// Gets or sets the foldername of the package in SSIS.
		/// </summary>
		/// <value>
		/// The name of the folder.
		/// </value>
		public string FolderName { get; set; }

		/// <summary>
		/// Gets or sets the name of the package in SSIS.
		/// </summary>
		/// <value>
		/// The name of the package.
		/// </value>
		public string PackageName { get; set; }

		/// <summary>
		/// Gets or sets the name of the project in SSIS.
		/// </summary>
		/// <value>
		/// The name of the project.
		/// </value>
		public string ProjectName { get; set; }

		/// <summary>
		/// Gets or sets the SSIS instance.
		/// </summary>
		/// <value>
		/// The SSIS instance.
		/// </value>
		public string SsisInstance { get; set; }

		/// <summary>
		/// Creates a new instance of the <see cref="SsisCatalogPackageLocationWrapper"/> class.
		/// </summary>
		/// <param name="fileSystemObject">The file system object.</param>
		/// <returns></returns>
		/// <exception cref="System.ArgumentNullException">fileSystemObject</exception>
		public static SsisCatalogPackageLocationWrapper Create(FileSystemObject fileSystemObject)
		{
			if (fileSystemObject == null)
			{
				throw new ArgumentNullException("fileSystemObject");
			}

			// Empty segments are dropped, so doubled splitters or a leading splitter do not shift
			// the part indexes.
			var pathParts = fileSystemObject.FullPath.Split(CatalogPathSplitterChars.ToArray(), StringSplitOptions.RemoveEmptyEntries);

			// Defaults suit an unlisted location type: one folder at index 2, project at 3,
			// package at 4.
			var maxFolders = 1;
			var projectNameIndex = 3;
			var packageNameIndex = 4;

			switch (fileSystemObject.SsisLocationType)
			{
				case Common.Enums.FileSystemObjectType.CatalogPackage:
					// A package path has no project or package part, so every part after instance
					// and catalog is a folder; an index equal to the part count makes the guards
					// below fail, so ProjectName and PackageName stay null.
					maxFolders = pathParts.Length - 2;
					projectNameIndex = pathParts.Length;
					packageNameIndex = pathParts.Length;
					break;
				case Common.Enums.FileSystemObjectType.CatalogProject:
					// Last part is the project; the parts between catalog and project are folders.
					// Example: "I|||C|||F1|||F2|||P" gives 5 parts, 2 folders "F1\F2", project
					// "P"; PackageName stays null.
					maxFolders = pathParts.Length - 3;
					projectNameIndex = pathParts.Length - 1;
					packageNameIndex = pathParts.Length;
					break;
				case Common.Enums.FileSystemObjectType.CatalogPackageGroup:
					// Last two parts are project and package. Example: "I|||C|||F|||P|||K" gives 5
					// parts, 1 folder "F", project "P", package "K".
					maxFolders = pathParts.Length - 4;
					projectNameIndex = pathParts.Length - 2;
					packageNameIndex = pathParts.Length - 1;
					break;
			}

			return new SsisCatalogPackageLocationWrapper
							{
								SsisInstance = (pathParts.Length > 0) ? pathParts[0] : null,
								CatalogName = (pathParts.Length > 1) ? pathParts[1] : null,
								FolderName = (pathParts.Length > 2) ? String.Join(@"\", pathParts, 2, maxFolders) : null,
								ProjectName = (pathParts.Length > projectNameIndex) ? pathParts[projectNameIndex] : null,
								PackageName = (pathParts.Length > packageNameIndex) ? pathParts[packageNameIndex] : null,
							};
		}
	}
}
