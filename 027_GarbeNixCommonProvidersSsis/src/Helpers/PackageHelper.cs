using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Linq;

using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Providers.Ssis.Interfaces;
using GarbeNix.Common.Providers.Ssis.Properties;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Providers.Ssis.Helpers {
	/// <summary>
	///     A class that provides a number of helper methods to create objects from a DTSX file.
	/// </summary>
	public class PackageHelper : IPackageHelper {
		#region Constants and Fields

		private static readonly XNamespace DtsName = XNamespace.Get("www.microsoft.com/SqlServer/Dts");

		private const string NameAttributeName = "Name";

		private const string PackageExtension = ".dtsx";

		private const string PackageFormatVersion = "PackageFormatVersion";

		private const string PropertyElementName = "Property";

		private const string ProtectionLevelAttibuteName = "ProtectionLevel";

		private static readonly Regex
			ProjectVersionMatch = new Regex(
				@"<ProductVersion>(\d+).\d+.\d+.\d+</ProductVersion>",
				RegexOptions.Compiled);

		/// <summary>
		/// Captures the major part of the solution "Format Version" header, for example 12 from
		/// "Format Version 12.00".
		/// </summary>
		private static readonly Regex SolutionVersionMatch = new Regex(@"Format Version (\d+)\.\d+", RegexOptions.Compiled);

		#endregion

		public void AssignPackageProtectionLevel(
			FileSystemObject fileSystemObject,
			string packageFileContents) {
			var element = XElement.Parse(packageFileContents);

			// Connections files are always reported as password protected, without inspecting the
			// XML.
			if (fileSystemObject.SqlServerVersion == SqlServerVersion.Encrypted)
				fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.EncryptAllWithPassword;
			else {
				// An Executable root with Encrypted="1" means the whole package is encrypted, so
				// the property or attribute lookups below would not find a readable value.
				if (element.Name == DtsName + "Executable") {
					var encryptedAttribute = element.HasAttributes
															? element.Attribute(@"Encrypted")
															: null;

					if (encryptedAttribute != null && string.Compare(encryptedAttribute.Value,
						"1",
						StringComparison.InvariantCultureIgnoreCase) == 0) {
						fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.EncryptAllWithUserKey;
						return;
					}
				}

				int packageProtectionLevelValue;

				// Older packages keep the level as a DTS:Property child; 2012 and later keep it as
				// a DTS:ProtectionLevel attribute on the root. SqlServerVersion must already be
				// set on the object for this branch to be chosen.
				if (fileSystemObject.SqlServerVersion < SqlServerVersion.Sql2012) {
					//==============================================
					// Check 2005 and 2008 package protection level
					//==============================================
					var protectionLevelProperty = element
						.Descendants(DtsName + PropertyElementName)
						.FirstOrDefault(x => {
							if (!x.HasAttributes)
								return false;

							var nameAttribute = x.Attribute(DtsName + NameAttributeName);

							return nameAttribute != null && string.Compare(
								nameAttribute.Value,
								ProtectionLevelAttibuteName,
								StringComparison.InvariantCultureIgnoreCase) == 0;
						});

					// A missing or non-numeric value falls back to EncryptSensitiveWithUserKey. A
					// numeric value is cast without range checking, so unknown numbers pass
					// through as they are.
					if (string.IsNullOrEmpty(protectionLevelProperty?.Value) ||
						!int.TryParse(protectionLevelProperty.Value, out packageProtectionLevelValue))
						packageProtectionLevelValue = (int) SsisPackageProtectionLevel.EncryptSensitiveWithUserKey;
				}
				else {
					var protectionLevelAttribute = element.Attribute(DtsName + ProtectionLevelAttibuteName);

					if (string.IsNullOrEmpty(protectionLevelAttribute?.Value) ||
						!int.TryParse(protectionLevelAttribute.Value, out packageProtectionLevelValue))
						packageProtectionLevelValue = (int) SsisPackageProtectionLevel.EncryptSensitiveWithUserKey;
				}

				fileSystemObject.PackageProtectionLevel = (SsisPackageProtectionLevel) packageProtectionLevelValue;
			}
		}

		public FileSystemObjectType DetectFileSystemType(string extension) {
			if (extension == null) throw new ArgumentNullException(nameof(extension));

			FileSystemObjectType objectType;

			// Anything other than .dtproj or .sln, including an empty extension, is treated as a
			// package.
			if (string.Equals(extension, ".dtproj", StringComparison.OrdinalIgnoreCase))
				objectType = FileSystemObjectType.SsisProject;
			else if (string.Equals(extension, ".sln", StringComparison.OrdinalIgnoreCase))
				objectType = FileSystemObjectType.SsisSolution;
			else
				objectType = FileSystemObjectType.File;

			return objectType;
		}

		/// <summary>
		///     Gets the contents of the file of interest
		/// </summary>
		/// <param name="filePath"> The file path of interest </param>
		/// <returns></returns>
		public string GetFileContents(string filePath) {
			// Returns null instead of throwing when the file cannot be read; callers that pass the
			// result to GetPackageSsisVersion will then get an ArgumentException.
			if (string.IsNullOrWhiteSpace(filePath)) throw new ArgumentException(nameof(filePath));

			string fileXml;

			try {
				using (var streamReader = new StreamReader(filePath)) fileXml = streamReader.ReadToEnd();
			}
			catch (Exception) {
				// This method should not fail, simple return null if
				// it does
				fileXml = null;
			}

			return fileXml;
		}

		/// <summary>
		/// Gets the product version for an .dtsx file. Throws <see cref="ArgumentException"/> if the file does not exist.
		/// </summary>
		/// <param name="fileSystemObject">The .dtsx file. Must have a valid path to the file.</param>
		/// <returns>The version that matches the .dtsx file's product version.</returns>
		/// <remarks>If the package format version is 8 or 9, the method returns <see cref="SqlServerVersion.Sql2014" />.</remarks>
		public SqlServerVersion GetPackageSsisVersion(FileSystemObject fileSystemObject) {
			return GetPackageSsisVersion(GetFileContents(fileSystemObject.FullPath));
		}

		public SqlServerVersion GetPackageSsisVersion(string packageContent) {
			return GetPackageSsisVersion(packageContent, SqlServerVersion.Sql2014);
		}

		public SqlServerVersion GetPackageSsisVersion(
			FileSystemObject fileSystemObject,
			SqlServerVersion defaultSqlServerVersion) {
			return GetPackageSsisVersion(GetFileContents(fileSystemObject.FullPath), defaultSqlServerVersion);
		}

		public SqlServerVersion GetPackageSsisVersion(
			string packageContent,
			SqlServerVersion defaultSqlServerVersion) {
			if (string.IsNullOrWhiteSpace(packageContent))
				throw new ArgumentException(Strings.PackageHelper_The_parameter_value_is_invalid, nameof(packageContent));

			// Null characters are stripped before parsing so the XML parser does not reject the
			// content.
			packageContent = packageContent.RemoveNullCharacters();

			XElement element = XElement.Parse(packageContent);

			// A root named EncryptedData is reported as a connections file before any package
			// checks, and AssignPackageProtectionLevel keys off this value.
			if (string.Compare(element.Name.LocalName, "EncryptedData", StringComparison.InvariantCultureIgnoreCase)
				== 0)
				return SqlServerVersion.Encrypted;

			if (element.Name == DtsName + "Executable") {
				var typeAttribute = element.Attribute(DtsName + "ExecutableType");

				if (!string.IsNullOrWhiteSpace(typeAttribute?.Value)) {
					var isPackageProject = string.Compare(typeAttribute.Value, "Microsoft.Package",
																							 StringComparison.InvariantCultureIgnoreCase) == 0;
					var isPackageProjectPart = string.Compare(typeAttribute.Value, "Microsoft.DTSPackagePart",
																										StringComparison.InvariantCultureIgnoreCase) == 0;

					// These exact ExecutableType values decide the version outright; the
					// isPackageProject guard is redundant with the string compare but keeps
					// Microsoft.Package out of this chain.
					if (!isPackageProject &&
						string.Compare(typeAttribute.Value, @"SSIS.Package.3", StringComparison.InvariantCultureIgnoreCase)
						== 0) return SqlServerVersion.Sql2012;

					if (!isPackageProject &&
						string.Compare(typeAttribute.Value, @"SSIS.Package.2", StringComparison.InvariantCultureIgnoreCase)
						== 0) return SqlServerVersion.Sql2008;

					if (!isPackageProject &&
						string.Compare(typeAttribute.Value, "MSDTS.Package.1", StringComparison.InvariantCultureIgnoreCase)
						== 0)
						return SqlServerVersion.Sql2005;

					//check if belongs to Sql2016
					if (isPackageProjectPart) return SqlServerVersion.Sql2016;

					//If we got here the ExecutableType isn't what we were expecting
					//so assume Unknown
					if (!isPackageProject) return SqlServerVersion.Unknown;
				}
			}

			// Attempt to find the SSIS version
			var formatVersionProperty = element
				.Descendants(DtsName + PropertyElementName)
				.FirstOrDefault(x => {
					if (!x.HasAttributes)
						return false;

					var nameAttribute = x.Attribute(DtsName + NameAttributeName);
					return nameAttribute != null && string.Compare(
						nameAttribute.Value,
						PackageFormatVersion,
						StringComparison.InvariantCultureIgnoreCase) == 0;
				});

			int packageFormatVersionValue;

			if (string.IsNullOrEmpty(formatVersionProperty?.Value) ||
				!int.TryParse(formatVersionProperty.Value, out packageFormatVersionValue))
				return SqlServerVersion.Unknown;
			// Format versions 8 and 9 are not mapped to a fixed release; the caller's default is
			// returned, which is SQL_SERVER_2014 for the overloads without one. Any other value
			// outside 0 to 9 gives SQL_SERVER_UNKNOWN.
			switch (packageFormatVersionValue) {
				case 0:
				case 1:
				case 2:
					return SqlServerVersion.Sql2005;
				case 3:
				case 4:
				case 5:
					return SqlServerVersion.Sql2008;
				case 6:
				case 7:
					return SqlServerVersion.Sql2012;
				case 8:
				case 9:
					return defaultSqlServerVersion;
				default:
					return SqlServerVersion.Unknown;
			}
		}

		public SsisPackageProtectionLevel GetProjectProtectionLevel(FileSystemObject fileSystemObject) {
			if (fileSystemObject == null) throw new ArgumentNullException(nameof(fileSystemObject));

			using (var xmlReader = new XmlTextReader(fileSystemObject.FullPath)) {
				// Setting the resolver to null stops the reader from fetching external DTDs or
				// entities named in the file.
				xmlReader.XmlResolver = null;

				while (xmlReader.Read()) {
					// Only the first SSIS:Project element with a parsable level is used; elements
					// with empty or unknown values are skipped and reading continues.
					if (xmlReader.NodeType != XmlNodeType.Element || xmlReader.Name != @"SSIS:Project")
						continue;

					var protectionLevelString = xmlReader.GetAttribute(@"SSIS:ProtectionLevel");

					SsisPackageProtectionLevel protectionLevel;

					if (!string.IsNullOrWhiteSpace(protectionLevelString) &&
						Enum.TryParse(
							protectionLevelString,
							true,
							out protectionLevel)) return protectionLevel;
				}
			}

			// -1 marks "no SSIS:Project element with a parsable level"; callers must compare
			// against it because it is not a named member.
			return unchecked((SsisPackageProtectionLevel) (-1));
		}

		/// <summary>
		///     Gets the SQL Server version of the project, based on the product version stored in the project file.
		/// </summary>
		/// <param name="fileSystemObject">
		///     A <see cref="FileSystemObject" /> that references a Project File (.DTSPROJ) file.  This
		///     method makes no attempt to verify that the file actually exists on the file system.
		/// </param>
		/// <returns></returns>
		/// <exception cref="System.ArgumentNullException">
		///     Occurs when the <see cref="FileSystemObject.FullPath" /> of the parameter is null.
		/// </exception>
		public SqlServerVersion GetProjectVersion(FileSystemObject fileSystemObject) {
			var contents = File.ReadAllText(fileSystemObject.FullPath).RemoveNullCharacters();

			return ParseSqlServerVersion(ProjectVersionMatch, contents);
		}

		/// <summary>
		///     Gets the SQL Server version of the solution, based on the format version stored in the solution file.
		/// </summary>
		/// <param name="fileSystemObject">
		///     A <see cref="FileSystemObject" /> that references a Visual Studio Solution Container (.SLN) file.  This
		///     method makes no attempt to verify that the file actually exists on the file system.
		/// </param>
		/// <returns></returns>
		/// <exception cref="System.ArgumentNullException">
		///     Occurs when the <see cref="FileSystemObject.FullPath" /> of the parameter is null.
		/// </exception>
		public SqlServerVersion GetSolutionVersion(FileSystemObject fileSystemObject) {
			var contents = File.ReadAllText(fileSystemObject.FullPath).RemoveNullCharacters();

			return ParseSqlServerVersion(SolutionVersionMatch, contents);
		}

		/// <summary>
		///     Gets packages from a Project File (.DTSPROJ) file.
		/// </summary>
		/// <param name="projectPath"> The full path to the .DTSPROJ file. </param>
		/// <returns></returns>
		public IList<FileSystemObject> LoadPackagesFromSsisProject(string projectPath) {
			var packages = new List<FileSystemObject>();

			var projectFolderPath = Path.GetDirectoryName(projectPath);

			if (string.IsNullOrWhiteSpace(projectFolderPath)) return packages;

			using (var xmlReader = new XmlTextReader(projectPath)) {
				xmlReader.XmlResolver = null;

				while (xmlReader.Read()) {
					if (xmlReader.NodeType != XmlNodeType.Element) continue;

					if (xmlReader.Name == @"SSIS:Package") {
						var fileName = xmlReader.GetAttribute(@"SSIS:Name");

						if (!string.IsNullOrEmpty(fileName) && string.Compare(Path.GetExtension(fileName),
							PackageExtension,
							StringComparison.InvariantCultureIgnoreCase) == 0)
							try {
								var fileInfo = new FileInfo(
									Path.Combine(projectFolderPath, fileName));

								packages.Add(
									new FileSystemObject(
										fileInfo.FullName,
										fileInfo.Name,
										fileInfo.Length,
										DetectFileSystemType(fileInfo.Extension),
										fileInfo.CreationTime,
										fileInfo.LastWriteTime,
										false)
									{
										OriginalSource = projectPath
									});
							}
							catch (Exception) {
								// Skip packages whose file cannot be read
							}
					}
					else if (xmlReader.Name == @"FullPath") {
						// Advancing once moves to the text node inside FullPath; an empty element
						// would give whitespace or the end tag's value here.
						if (!xmlReader.Read()) continue;

						try {
							var fileInfo = new FileInfo(
								Path.Combine(projectFolderPath, xmlReader.Value));
							packages.Add(
								new FileSystemObject(
									fileInfo.FullName,
									fileInfo.Name,
									fileInfo.Length,
									DetectFileSystemType(fileInfo.Extension),
									fileInfo.CreationTime,
									fileInfo.LastWriteTime,
									false)
								{
									OriginalSource = projectPath
								});
						}
						catch (Exception) {
							// Skip packages whose file cannot be read
						}
					}
				}
			}

			return packages;
		}

		public IEnumerable<FileSystemObject> LoadProjectsFromSsisSolution(string solutionPath) {
			var solutionFileContent = File.ReadAllText(solutionPath).RemoveNullCharacters();

			using (var stringReader = new StringReader(solutionFileContent)) {
				while (stringReader.Peek() != -1) {
					var foundProjectPath =
						ExtractProjectPath(
							stringReader.ReadLine(),
							@"dtproj");

					if (string.IsNullOrEmpty(foundProjectPath)) continue;

					// Need to check for a full path wrapped by quotes
					if (!foundProjectPath.StartsWith(@"\") || !foundProjectPath.Contains(@":""")) {
						// Another full path check
						var projectFolderPath = Path.GetDirectoryName(solutionPath);

						if (string.IsNullOrWhiteSpace(projectFolderPath)) continue;

						if (foundProjectPath.StartsWith(@"..")) {
							// GetFullPath collapses the ".." segments so the reported path has no
							// relative parts.
							foundProjectPath = Path.Combine(projectFolderPath, foundProjectPath);
							foundProjectPath = Path.GetFullPath(foundProjectPath);
						}
						else {
							foundProjectPath = Path.Combine(projectFolderPath, foundProjectPath);
						}
					}

					// Unlike the project loaders, a missing project file here makes Length throw
					// out of the enumeration, ending it for the caller.
					var file = new FileInfo(foundProjectPath);

					yield return new FileSystemObject(
						file.FullName,
						file.Name,
						file.Length,
						DetectFileSystemType(file.Extension),
						file.CreationTime,
						file.LastWriteTime,
						true);
				}
			}
		}

		/// <summary>
		///     Gets a list of packages or subcontainers that are templates.
		/// </summary>
		/// <param name="projectPath"> The full path to the .DTSPROJ file. </param>
		/// <returns></returns>
		/// <exception cref="System.ArgumentNullException">
		///     Occurs when the parameter passed in is null.
		/// </exception>
		public IList<FileSystemObject> LoadTemplatesFromSsisProject(string projectPath) {
			var packages = new List<FileSystemObject>();
			var projectFolderPath = Path.GetDirectoryName(projectPath);
			var contents = File.ReadAllText(projectPath);

			var xmlDoc = XElement.Parse(contents);
			var controlFlowParts =
				xmlDoc.Descendants()
					  .FirstOrDefault(x => x.Name.LocalName == @"ControlFlowParts");

			if (controlFlowParts == null) return packages;

			// Only direct children of the first ControlFlowParts element are read, each
			// contributing its first FullPath descendant.
			foreach (var element in controlFlowParts.Elements()) {
				var fullPathElement = element
					.Descendants()
					.FirstOrDefault(x => x.Name.LocalName == @"FullPath");

				if (fullPathElement == null) continue;

				var relativePath = fullPathElement.Value;

				// Checked per element, but the folder never changes, so with a null folder no
				// templates are ever added.
				if (projectFolderPath == null) continue;

				var assumedFileName = Path.Combine(projectFolderPath, relativePath);
				var fileInfo = new FileInfo(assumedFileName);

				packages.Add(
					new FileSystemObject(
						fileInfo.FullName,
						fileInfo.Name,
						fileInfo.Length,
						FileSystemObjectType.File,
						fileInfo.CreationTime,
						fileInfo.LastWriteTime,
						false));
			}

			return packages;
		}

		#region Static Methods

		/// <summary>
		///     Extracts the path from a single line of text in a solution file.
		/// </summary>
		/// <param name="lineOfText"> The line of text from which the path is extracted. </param>
		/// <param name="searchExtension">
		///     The expected file extension. Some valid options include, 'dtproj'. Do not include the
		///     dot at the end of the extension.
		/// </param>
		/// <returns></returns>
		public static string ExtractProjectPath(
			string lineOfText,
			string searchExtension) {
			if (lineOfText == null)
				throw new ArgumentNullException(nameof(lineOfText));

			if (searchExtension == null)
				throw new ArgumentNullException(nameof(searchExtension));

			// Only lines whose trimmed text starts with PROJECT("{ are considered, and the
			// extension must appear after the first character; any other line yields an empty
			// string, which callers treat as "no project here".
			if (!lineOfText.ToUpper(CultureInfo.InvariantCulture).Trim().StartsWith(
					@"PROJECT(""{",
					StringComparison.InvariantCultureIgnoreCase) ||
				lineOfText.ToUpper(CultureInfo.InvariantCulture).IndexOf(
					@"." + searchExtension.ToUpper(CultureInfo.InvariantCulture),
					StringComparison.InvariantCultureIgnoreCase) <= 0)
				return string.Empty;

			// This lookup requires the extension to be followed by a quote; if only the earlier
			// check matched (no quote follows), the index is -1 and the Substring below receives
			// searchExtension.Length as its length.
			var closingQuoteMarkPos =
				lineOfText.ToUpper(CultureInfo.InvariantCulture).IndexOf(
					@"." + searchExtension.ToUpper(CultureInfo.InvariantCulture) + @"""",
					StringComparison.InvariantCultureIgnoreCase);

			// Cuts the line just after the extension, before its closing quote. Example with
			// "dtproj": if ".DTPROJ\"" starts at index 40, the cut keeps 40 + 6 + 1 = 47
			// characters, ending at the last letter of the extension.
			var result = lineOfText.Substring(0, closingQuoteMarkPos + searchExtension.Length + 1);

			return
				result.Substring(result.LastIndexOf(@"""", StringComparison.InvariantCultureIgnoreCase)).Trim(new[] {'"'});
		}

		// http://msdn.microsoft.com/en-us/library/bb419114.aspx
		private static SqlServerVersion ParseSqlServerVersion(
			Regex match,
			string solutionFileContent) {
			var result = match.Match(solutionFileContent);
			int mappedSqlServerVersion;

			// Only the first capture group (the major version number) is used; a missing match or
			// non-numeric group gives SQL_SERVER_UNKNOWN rather than an exception.
			return result.Groups.Count > 1 && int.TryParse(result.Groups[1].Value, out mappedSqlServerVersion)
					   ? mappedSqlServerVersion.ToSqlServerVersion()
					   : SqlServerVersion.Unknown;
		}
		#endregion	// Static Methods
	}
}
