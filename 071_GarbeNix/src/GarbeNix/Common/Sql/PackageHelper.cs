// ReSharper disable RedundantStringFormatCall
namespace GarbeNix.Common.Sql
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Text.RegularExpressions;
    using System.Xml;
    using System.Xml.Linq;

    using BatchRunner;

    using Exceptions;
    using FileTypes;
    using Helper;
    using GarbeNix.Common.Helper;
    using Interface;
    using Models;

    using GarbeNix.Common.Enums;
    using GarbeNix.Common.Wrappers;

    using ZENMEFEN.Common;

    /// <summary>
    /// Helper methods for working with packages.
    /// </summary>
    public static class PackageHelper
    {
        private static readonly XNamespace DtsNamespace = XNamespace.Get("www.microsoft.com/SqlServer/Dts");

        private static readonly XNamespace SsisNamespace = XNamespace.Get("www.microsoft.com/SqlServer/SSIS");

        private const string ClPropertyName = "ConnectionManager";

        private const string ClsPropertyName = "ConnectionManagers";

        private const string Dm = "DeploymentModel";

        private const string DtsId = "DTSID";

        private const string Name = "Name";

        private const string ObjPropertyName = "ObjectName";

        private const string PackageCheck = ".dtsx";

        private const string Pfv = "PackageFormatVersion";

        private const string Prj = "Project";

        private const string PropertyName = "Property";

        private const string Pwspl = "ProtectionLevel";

        private static readonly Regex SqlServerVersionOfSolution2005Regex = new Regex(@"<ProductVersion>(\d+).\d+.\d+.\d+</ProductVersion>", RegexOptions.Compiled);

        private static readonly Regex SqlServerVersionOfSolutionPre2005Regex = new Regex(@"Format Version (\d+)\.\d+", RegexOptions.Compiled);

        /// <summary>
        /// Assigns the protection level of a package.
        /// </summary>
        /// <param name="fileSystemObject">The file system object representing a package.</param>
        /// <exception cref="ArgumentNullException"><paramref name="fileSystemObject"/> can not be null.</exception>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Catch Dts exceptions")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Is validated")]
        public static void AssignPackageProtectionLevel(FileSystemObject fileSystemObject)
        {
            if (string.IsNullOrWhiteSpace(fileSystemObject?.FullPath))
            {
                throw new ArgumentNullException("fileSystemObject");
            }

            if (fileSystemObject.Location == PackageLocation.SsisCatalog)
            {
                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.EncryptSensitiveWithUserKey;
                return;
            }

            if (fileSystemObject.SqlServerVersion == SqlServerVersion.Encrypted)
            {
                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.EncryptAllWithPassword;
                return;
            }

            string packageFileContents;
            try
            {
                packageFileContents = GetPackageContent(fileSystemObject);
            }
            catch (Exception)
            {
                return;
            }

            if (string.IsNullOrEmpty(packageFileContents))
            {
                return;
            }

            if (fileSystemObject.SqlServerVersion == SqlServerVersion.Unknown)
            {
                fileSystemObject.SqlServerVersion = GetPackageSsisVersion(packageFileContents);
                fileSystemObject.IsSqlServerVersionKnown = fileSystemObject.SqlServerVersion >= SqlServerVersion.Ssis2005;
            }

            AssignPackageProtectionLevel(fileSystemObject, packageFileContents);
        }

        /// <summary>
        /// Assigns the protection level of a package.
        /// </summary>
        /// <param name="fileSystemObjects">The file system object representing a package.</param>
        /// <exception cref="ArgumentNullException"><paramref name="fileSystemObjects"/> can not be null.</exception>
        public static void AssignPackagesProtectionLevels(IEnumerable<FileSystemObject> fileSystemObjects)
        {
            if (fileSystemObjects == null)
            {
                throw new ArgumentNullException("fileSystemObjects");
            }

            foreach (var fileSystemObject in fileSystemObjects)
            {
                AssignPackageProtectionLevel(fileSystemObject);
            }
        }

        /// <summary>
        /// Helper used to extract a path from an unparsed solution structure.
        /// </summary>
        /// <param name="lineOfText">A line of text to parse.</param>
        /// <param name="searchExtension">An extension to search for.</param>
        /// <returns><see cref="string" />.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="lineOfText"/> can not be null; <paramref name="searchExtension"/> can not be null.</exception>
        [SuppressMessage("Microsoft.Globalization", "CA1309:UseOrdinalStringComparison", MessageId = "System.String.LastIndexOf(System.String,System.StringComparison)", Justification = "Reviewed.")]
        [SuppressMessage("Microsoft.Globalization", "CA1309:UseOrdinalStringComparison", MessageId = "System.String.Compare(System.String,System.String,System.StringComparison)", Justification = "Reviewed.")]
        [SuppressMessage("Microsoft.Globalization", "CA1309:UseOrdinalStringComparison", MessageId = "System.String.IndexOf(System.String,System.StringComparison)", Justification = "Reviewed.")]
        [SuppressMessage("Microsoft.Globalization", "CA1307:SpecifyStringComparison", MessageId = "System.String.StartsWith(System.String)", Justification = "Reviewed.")]
        [SuppressMessage("Microsoft.Globalization", "CA1309:UseOrdinalStringComparison", MessageId = "System.String.StartsWith(System.String,System.StringComparison)", Justification = "Reviewed.")]
        public static string ExtractProjectPath(string lineOfText, string searchExtension)
        {
            if (lineOfText == null)
            {
                throw new ArgumentNullException("lineOfText");
            }

            if (searchExtension == null)
            {
                throw new ArgumentNullException("searchExtension");
            }

            if (lineOfText.ToUpper(CultureInfo.InvariantCulture).Trim().StartsWith("PROJECT(\"{", StringComparison.InvariantCultureIgnoreCase))
            {
                if (lineOfText.ToUpper(CultureInfo.InvariantCulture).IndexOf("." + searchExtension.ToUpper(CultureInfo.InvariantCulture), StringComparison.InvariantCultureIgnoreCase) > 0)
                {
                    int endPos = lineOfText.ToUpper(CultureInfo.InvariantCulture).IndexOf("." + searchExtension.ToUpper(CultureInfo.InvariantCulture) + "\"", StringComparison.InvariantCultureIgnoreCase);
                    string packagePath = lineOfText.Substring(0, endPos + searchExtension.Length + 1);
                    return packagePath.Substring(packagePath.LastIndexOf("\"", StringComparison.InvariantCultureIgnoreCase)).Trim(new[] { '"' });
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Retrieves all the connections in a package.
        /// </summary>
        /// <param name="fileSystemObject">The file system object to read.</param>
        /// <returns>A <see cref="IEnumerable{T}"/> of <see cref="string"/> holding the connections in a package.</returns>
        public static IEnumerable<string> GetPackageConnections(FileSystemObject fileSystemObject) => GetPackageConnections(fileSystemObject, 0);

        /// <summary>
        /// Retrieves all the connections in a package.
        /// </summary>
        /// <param name="fileSystemObject">The file system object to read.</param>
        /// <param name="connectTimeoutInSeconds">The number of seconds to wait for a connection timeout.</param>
        /// <returns>A <see cref="IEnumerable{T}"/> of <see cref="string"/> holding the connections in a package.</returns>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "None, really - should be simplified")]
        [SuppressMessage("Microsoft.Globalization", "CA1309:UseOrdinalStringComparison", MessageId = "System.String.Compare(System.String,System.String,System.StringComparison)", Justification = "XML Element names are not localizable in our scenario.")]
        public static IEnumerable<string> GetPackageConnections(FileSystemObject fileSystemObject, int connectTimeoutInSeconds)
        {
            if (string.IsNullOrWhiteSpace(fileSystemObject?.FullPath))
            {
                throw new ArgumentNullException("fileSystemObject");
            }

            // Check for SSIS package in SQL Server database
            IEnumerable<string> catalogConnections;
            string packageContents;

            if (fileSystemObject.Location == PackageLocation.SsisCatalog)
            {
                SsisCatalogWrapperDetector.Initialize();
                var catalogWrapper = SsisCatalogWrapperDetector.SsisCatalogWrappers.FirstOrDefault(x => x.IsSupported && x.ProviderSqlServerVersion == fileSystemObject.SqlServerVersion);
                if (catalogWrapper == null)
                {
                    throw new SsisCatalogNotFoundException("This computer doesn't appear to have SSIS 2012 or later installed.");
                }

                if (fileSystemObject.SsisLocationType == FileSystemObjectType.SsisPackageInCatalog)
                {
                    var packageLocationWrapper = SsisCatalogPackageLocationWrapper.Create(fileSystemObject);
                    catalogConnections = catalogWrapper.LoadProjectConnectionManagerNames(
                        packageLocationWrapper.SsisInstance,
                        packageLocationWrapper.CatalogName,
                        packageLocationWrapper.FolderName,
                        packageLocationWrapper.ProjectName,
                        fileSystemObject.Password,
                        connectTimeoutInSeconds);

                    packageContents = catalogWrapper.LoadPackageXmlFromSsisCatalog(
                        packageLocationWrapper.SsisInstance,
                        packageLocationWrapper.CatalogName,
                        packageLocationWrapper.FolderName,
                        packageLocationWrapper.ProjectName,
                        packageLocationWrapper.PackageName,
                        fileSystemObject.Password,
                        connectTimeoutInSeconds);
                }
                else
                {
                    catalogConnections = null;
                    packageContents = string.Empty;
                }
            }
            else
            {
                catalogConnections = null;
                packageContents = GetPackageContent(fileSystemObject, connectTimeoutInSeconds);
            }

            if (string.IsNullOrWhiteSpace(packageContents))
            {
                return (catalogConnections ?? Enumerable.Empty<string>()).OrderBy(x => x, StringComparer.OrdinalIgnoreCase);
            }
            
            if (fileSystemObject.SqlServerVersion == SqlServerVersion.Unknown)
            {
                fileSystemObject.SqlServerVersion = GetPackageSsisVersion(packageContents);
                fileSystemObject.IsSqlServerVersionKnown = fileSystemObject.SqlServerVersion >= SqlServerVersion.Ssis2005;
            }

            var document = XElement.Parse(packageContents);
            var connections = new HashSet<string>();

            if (fileSystemObject.SqlServerVersion < SqlServerVersion.Ssis2012)
            {
                foreach (var elem in document.Elements(DtsNamespace + ClPropertyName))
                {
                    var connstringElement = elem.Elements(DtsNamespace + PropertyName).FirstOrDefault(x => x.Attributes(DtsNamespace + Name).Any(a => (!string.IsNullOrWhiteSpace(a.Value) && string.Compare(a.Value, ObjPropertyName, StringComparison.InvariantCultureIgnoreCase) == 0)));
                    if (!string.IsNullOrWhiteSpace(connstringElement?.Value))
                    {
                        connections.Add(connstringElement.Value);
                    }
                }
            }
            else
            {
                var clselem = document.Element(DtsNamespace + ClsPropertyName);
                if (clselem != null)
                {
                    foreach (var attr in clselem.Elements().Select(x => x.Attribute(DtsNamespace + ObjPropertyName)).Where(nameAttribute => !string.IsNullOrWhiteSpace(nameAttribute?.Value)))
                    {
                        connections.Add(attr.Value);
                    }
                }
            }

            return (catalogConnections ?? Enumerable.Empty<string>()).Concat(connections).OrderBy(x => x, StringComparer.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Retrieves the contents of a package.
        /// </summary>
        /// <param name="fileSystemObject">The file system object representing a package.</param>
        /// <returns><see cref="string" />.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="fileSystemObject" /> can not be null.</exception>
        public static string GetPackageContent(FileSystemObject fileSystemObject) => GetPackageContent(fileSystemObject, 0);

        /// <summary>
        /// Retrieves the contents of a package.
        /// </summary>
        /// <param name="fileSystemObject">The file system object representing a package.</param>
        /// <param name="connectTimeoutInSeconds">The number of seconds to wait for a connection timeout.</param>
        /// <returns><see cref="string" />.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="fileSystemObject" /> can not be null.</exception>
        public static string GetPackageContent(FileSystemObject fileSystemObject, int connectTimeoutInSeconds)
        {
            if (string.IsNullOrWhiteSpace(fileSystemObject?.FullPath))
            {
                throw new ArgumentNullException("fileSystemObject");
            }

            if (fileSystemObject.Location == PackageLocation.SsisCatalog)
            {
                SsisCatalogWrapperDetector.Initialize();
                var catalogWrapper = SsisCatalogWrapperDetector.SsisCatalogWrappers.FirstOrDefault(x => x.IsSupported && x.ProviderSqlServerVersion == fileSystemObject.SqlServerVersion);
                if (catalogWrapper == null)
                {
                    throw new SsisCatalogNotFoundException("This computer doesn't appear to have SSIS 2012 or later installed.");
                }

                if (fileSystemObject.SsisLocationType == FileSystemObjectType.SsisPackageInCatalog)
                {
                    var packageLocationWrapper = SsisCatalogPackageLocationWrapper.Create(fileSystemObject);
                    return catalogWrapper.LoadPackageXmlFromSsisCatalog(
                        packageLocationWrapper.SsisInstance,
                        packageLocationWrapper.CatalogName,
                        packageLocationWrapper.FolderName,
                        packageLocationWrapper.ProjectName,
                        packageLocationWrapper.PackageName,
                        fileSystemObject.Password,
                        connectTimeoutInSeconds);
                }

                return null;
            }

            if (fileSystemObject.Location == PackageLocation.CompiledProject || 
                (fileSystemObject.Location == PackageLocation.File && 
                 fileSystemObject.Parent?.FullPath != null && 
                 fileSystemObject.Parent.FullPath.EndsWith(".ispac", StringComparison.OrdinalIgnoreCase)))
            {
                if (fileSystemObject.Parent == null)
                {
                    return null;
                }
                SsisProjectWrapperDetector.Initialize();
                var projectWrapper = SsisProjectWrapperDetector.SsisProjectWrappers.Where(x => x.IsSupported).FirstOrDefault(x => x.IsCompiledProjectCompatible(fileSystemObject.Parent.FullPath, fileSystemObject.Parent.Password));
                if (projectWrapper == null)
                {
                    throw new SsisCatalogNotFoundException("This computer doesn't appear to have the same version of SSIS installed as the ISPAC file.");
                }

                return projectWrapper.LoadPackageXmlFromCompiledSsisProject(fileSystemObject.Parent.FullPath, fileSystemObject.FullPath, fileSystemObject.Parent.Password);
            }

            var packageContent = string.Empty;
            if (fileSystemObject.ConnectionString != null)
            {
                var csb = new SqlConnectionStringBuilder(fileSystemObject.ConnectionString);
                
                IPackageManagerFrameworkBase packageManagerFramework = SsisPackageManagerFrameworkAndToolsLocator.InitializeSsisPackageManagerFrameworkAndTools(fileSystemObject.SqlServerVersion);
                if (packageManagerFramework == null)
                {
                    return null;
                }

                var hasVersions = false;
                string password = fileSystemObject.Password;
                var package = packageManagerFramework.SsisToolsBase.LoadSsisPackage((int)fileSystemObject.Location, fileSystemObject.FullPath, csb.DataSource, csb.UserID, csb.Password, csb.IntegratedSecurity, ref password, ref hasVersions);
                fileSystemObject.Password = password;

                if (packageManagerFramework.SsisToolsBase.GetProtectionLevel(package) == (int)SsisPackageProtectionLevel.ServerStorage)
                {
                    packageManagerFramework.SsisToolsBase.SetPackageProtectionLevel((int)SsisPackageProtectionLevel.EncryptSensitiveWithUserKey, package);
                }

                packageContent = packageManagerFramework.SsisToolsBase.GetSsisPackageXml(package);
            }
            else
            {
                if (!File.Exists(fileSystemObject.FullPath))
                {
                    throw new FileNotFoundException(string.Format(CultureInfo.CurrentCulture, GridResources.CouldNotFileTheFileWithFullPath, fileSystemObject.FullPath));
                }

                using (var sr = new StreamReader(fileSystemObject.FullPath))
                {
                    packageContent = sr.ReadToEnd();
                }
            }

            return packageContent.RemoveNullCharacters();
        }

        /// <summary>
        /// Retrieves the package id from a package file stored on disk.
        /// </summary>
        /// <param name="fileSystemObject">The package file to read.</param>
        /// <returns><see cref="T:Guid" /> holding the package ID.</returns>
        public static Guid GetPackageId(FileSystemObject fileSystemObject)
        {
            var packageContent = GetPackageContent(fileSystemObject);

            if (packageContent != null)
            {
                return GetPackageId(packageContent);
            }

            return Guid.Empty;
        }

        /// <summary>
        /// Parses a given content string into its XML representation and attempts to retrieve and return the package id.
        /// </summary>
        /// <param name="packageFileContents">The package file contents.</param>
        /// <returns><see cref="T:Guid" />.</returns>
        [SuppressMessage("Microsoft.Globalization", "CA1309:UseOrdinalStringComparison", MessageId = "System.String.Compare(System.String,System.String,System.StringComparison)", Justification = "Reviewed.")]
        public static Guid GetPackageId(string packageFileContents)
        {
            if (string.IsNullOrWhiteSpace(packageFileContents))
            {
                throw new ArgumentNullException("packageFileContents");
            }

            packageFileContents = packageFileContents.RemoveNullCharacters();

            XElement packageXmlRoot = XElement.Parse(packageFileContents);
            if (string.IsNullOrWhiteSpace(packageXmlRoot.Name.LocalName) || string.Compare(packageXmlRoot.Name.LocalName, "EncryptedData", StringComparison.InvariantCultureIgnoreCase) == 0)
            {
                return Guid.Empty;
            }

            var qname = DtsNamespace + "Executable";
            if (packageXmlRoot.Name == qname)
            {
                var qattribute = DtsNamespace + DtsId;
                var ida = packageXmlRoot.HasAttributes ? packageXmlRoot.Attribute(qattribute) : null;
                Guid id;
                if (ida == null)
                {
                    var idElement = packageXmlRoot.Descendants(DtsNamespace + PropertyName).FirstOrDefault(x => x.HasAttributes && ((x.Attribute(DtsNamespace + Name) is XAttribute a) && string.Compare(a.Value, DtsId, StringComparison.InvariantCultureIgnoreCase) == 0));

                    if (!string.IsNullOrWhiteSpace(idElement?.Value) && Guid.TryParse(idElement.Value, out id))
                    {
                        return id;
                    }
                }
                else if (!string.IsNullOrWhiteSpace(ida.Value) && Guid.TryParse(ida.Value, out id))
                {
                    return id;
                }
            }

            return Guid.Empty;
        }

        /// <summary>
        /// Retrieves the package ID for each <see cref="FileSystemObject" /> specified by the collection.
        /// </summary>
        /// <param name="fileSystemObjects">The collection of files to process.</param>
        /// <returns>The collection of results.</returns>
        /// <exception cref="ArgumentNullException">
        /// Thrown if the fileSystemObjects collection is null.
        /// </exception>
        public static IDictionary<FileSystemObject, Guid> GetPackageIds(IEnumerable<FileSystemObject> fileSystemObjects)
        {
            if (fileSystemObjects == null)
            {
                throw new ArgumentNullException("fileSystemObjects");
            }

            var results = new Dictionary<FileSystemObject, Guid>();

            foreach (var fileSystemObject in fileSystemObjects)
            {
                var id = GetPackageId(fileSystemObject);
                if (!results.ContainsKey(fileSystemObject))
                {
                    results.Add(fileSystemObject, id);
                }
            }

            return results;
        }

        /// <summary>
        /// Parses the contents of a package file stored locally. Attempts to extract the SQL Server version of the package.
        /// </summary>
        /// <param name="fileSystemObject">The file system object representing a package.</param>
        /// /// <param name="defaultSqlServerVersion">Specifies the SQL Server version to return when the version cannot be parsed from the <paramref name="fileSystemObject"/>.</param>
        /// <returns>The SQL Server version for a given package file content OR the <paramref name="defaultSqlServerVersion"/> if not determined.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="fileSystemObject" /> can not be null.</exception>
        public static SqlServerVersion GetPackageSsisVersion(FileSystemObject fileSystemObject, SqlServerVersion defaultSqlServerVersion)
        {
            if (fileSystemObject == null)
            {
                throw new ArgumentNullException("fileSystemObject");
            }

            switch (fileSystemObject.SsisLocationType)
            {
                case FileSystemObjectType.SsisProject:
                    return GetProjectVersion(fileSystemObject);

                case FileSystemObjectType.SsisSolution:
                    return GetSolutionVersion(fileSystemObject);

                default:
                    return GetPackageSsisVersion(GetPackageContent(fileSystemObject), defaultSqlServerVersion);
            }
        }

        /// <summary>
        /// Parses the contents of a package file stored locally. Attempts to extract the SQL Server version of the package.
        /// </summary>
        /// <param name="packageFileContents">The package file contents.</param>
        /// <returns><see cref="T:GarbeNix.Common.SqlServerVersion" /> for the package.</returns>
        [SuppressMessage("Microsoft.Globalization", "CA1309:UseOrdinalStringComparison", MessageId = "System.String.Compare(System.String,System.String,System.StringComparison)", Justification = "Reviewed.")]
        public static SqlServerVersion GetPackageSsisVersion(string packageFileContents) => GetPackageSsisVersion(packageFileContents, SqlServerVersion.Ssis2014);

        /// <summary>
        /// Parses the contents of a package file stored locally. Attempts to extract the SQL Server version of the package.
        /// </summary>
        /// <param name="packageFileContents">The package file contents.</param>
        /// <param name="defaultSqlServerVersion">Specifies the SQL Server version to return when the version cannot be parsed from the <paramref name="packageFileContents"/>.</param>
        /// <returns>The SQL Server version for a given package file content OR the <paramref name="defaultSqlServerVersion"/> if not determined.</returns>
        /// <exception cref="ArgumentException"><paramref name="packageFileContents" /> can not be null or empty.</exception>
        [SuppressMessage("Microsoft.Globalization", "CA1309:UseOrdinalStringComparison", MessageId = "System.String.Compare(System.String,System.String,System.StringComparison)", Justification = "Reviewed.")]
        public static SqlServerVersion GetPackageSsisVersion(string packageFileContents, SqlServerVersion defaultSqlServerVersion)
        {
            if (string.IsNullOrWhiteSpace(packageFileContents))
            {
                throw new ArgumentException(GridResources.ParameterValueInvalid, "packageFileContents");
            }

            packageFileContents = packageFileContents.RemoveNullCharacters();

            XElement packageXmlRoot = XElement.Parse(packageFileContents);

            if (string.Compare(packageXmlRoot.Name.LocalName, "EncryptedData", StringComparison.InvariantCultureIgnoreCase) == 0)
            {
                return SqlServerVersion.Encrypted;
            }

            var qname = DtsNamespace + "Executable";
            if (packageXmlRoot.Name == qname)
            {
                var encattr = packageXmlRoot.Attribute(DtsNamespace + "ExecutableType");
                if (!string.IsNullOrWhiteSpace(encattr?.Value))
                {
                    var isdtspackage = string.Compare(encattr.Value, "Microsoft.Package", StringComparison.InvariantCultureIgnoreCase) == 0;
                    var ispartpackage = string.Compare(encattr.Value, "Microsoft.DTSPackagePart", StringComparison.InvariantCultureIgnoreCase) == 0;
                    if (!isdtspackage && string.Compare(encattr.Value, "SSIS.Package.3", StringComparison.InvariantCultureIgnoreCase) == 0)
                    {
                        return SqlServerVersion.Ssis2012;
                    }

                    if (!isdtspackage && string.Compare(encattr.Value, "SSIS.Package.2", StringComparison.InvariantCultureIgnoreCase) == 0)
                    {
                        return SqlServerVersion.Ssis2008;
                    }

                    if (!isdtspackage && string.Compare(encattr.Value, "MSDTS.Package.1", StringComparison.InvariantCultureIgnoreCase) == 0)
                    {
                        return SqlServerVersion.Ssis2005;
                    }

                    if (ispartpackage)
                    {
                        return SqlServerVersion.Ssis2016;
                    }

                    if (!isdtspackage)
                    {
                        return SqlServerVersion.Unknown;
                    }
                }
            }

            var formatVersionElement = packageXmlRoot.Descendants(DtsNamespace + PropertyName).FirstOrDefault(x => x.HasAttributes && ((x.Attribute(DtsNamespace + "Name") is XAttribute a) && string.Compare(a.Value, Pfv, StringComparison.InvariantCultureIgnoreCase) == 0));

            if (string.IsNullOrEmpty(formatVersionElement?.Value))
            {
                return SqlServerVersion.Unknown;
            }

            int formatVersion;
            if (!int.TryParse(formatVersionElement.Value, out formatVersion))
            {
                return SqlServerVersion.Unknown;
            }

            switch (formatVersion)
            {
                case 0:
                case 1:
                case 2:
                    return SqlServerVersion.Ssis2005;
                case 3:
                case 4:
                case 5:
                    return SqlServerVersion.Ssis2008;
                case 6:
                case 7:
                    return SqlServerVersion.Ssis2012;
                case 8:
                case 9:
                    return defaultSqlServerVersion;
                default:
                    return SqlServerVersion.Unknown;
            }
        }

        /// <summary>
        /// Parses the contents of a package file stored locally. Attempts to extract the SQL Server version of the package.
        /// </summary>
        /// <param name="fileSystemObjects">The file system objects representing a package.</param>
        public static void GetPackagesSsisVersions(IEnumerable<FileSystemObject> fileSystemObjects) => GetPackagesSsisVersions(fileSystemObjects, SqlServerVersion.Unknown);

        /// <summary>
        /// Parses the contents of a package file stored locally. Attempts to extract the SQL Server version of the package.
        /// </summary>
        /// <param name="fileSystemObjects">The collection of files to get the version from.</param>
        /// <param name="defaultVersion">The default SQL Server version to use if it fails to automatically retrieve a version.</param>
        /// <exception cref="ArgumentNullException"><paramref name="fileSystemObjects" /> can not be null.</exception>
        public static void GetPackagesSsisVersions(IEnumerable<FileSystemObject> fileSystemObjects, SqlServerVersion defaultVersion)
        {
            if (fileSystemObjects == null)
            {
                throw new ArgumentNullException("fileSystemObjects");
            }

            fileSystemObjects.Each(x => ApplySqlServerVersion(x, defaultVersion));
        }

        /// <summary>
        /// Retrieves the collection of connection managers in a project file.
        /// </summary>
        /// <param name="projectFilePath">The project file path.</param>
        /// <returns>The collection of connection managers.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="projectFilePath" /> can not be null or empty.</exception>
        public static IEnumerable<string> GetProjectConnections(string projectFilePath)
        {
            if (string.IsNullOrWhiteSpace(projectFilePath))
            {
                throw new ArgumentNullException("projectFilePath");
            }

            var fileText = File.ReadAllText(projectFilePath).RemoveNullCharacters();

            var document = XElement.Parse(fileText);

            var connections = new HashSet<string>();

            var clselem = document.Descendants(SsisNamespace + ClsPropertyName).FirstOrDefault();
            if (clselem != null)
            {
                foreach (var attr in clselem.Elements().Where(x => x.Attribute(SsisNamespace + Name) != null).Select(x => x.Attribute(SsisNamespace + Name)).Where(nameAttribute => !string.IsNullOrWhiteSpace(nameAttribute?.Value)))
                {
                    connections.Add(attr.Value);
                }
            }

            return connections;
        }

        /// <summary>
        /// Determines whether a file system object uses the project deployment model.
        /// </summary>
        /// <param name="fileSystemObject">The file system object to test.</param>
        /// <returns>True if it is, false otherwise.</returns>
        [SuppressMessage("Microsoft.Globalization", "CA1309:UseOrdinalStringComparison", MessageId = "System.String.StartsWith(System.String,System.StringComparison)", Justification = "Reviewed.")]
        [SuppressMessage("Microsoft.Globalization", "CA1309:UseOrdinalStringComparison", MessageId = "System.String.Compare(System.String,System.String,System.StringComparison)", Justification = "Reviewed.")]
        [SuppressMessage("Microsoft.Usage", "CA2208:InstantiateArgumentExceptionsCorrectly", Justification = "Reviewed.")]
        public static bool IsProjectDeploymentModel(FileSystemObject fileSystemObject)
        {
            if (fileSystemObject == null)
            {
                throw new ArgumentNullException("fileSystemObject");
            }

            if (fileSystemObject.SsisLocationType == FileSystemObjectType.SsisProjectInCatalog ||
                fileSystemObject.SsisLocationType == FileSystemObjectType.SsisProjectInPackageDeployment ||
                fileSystemObject.SsisLocationType == FileSystemObjectType.SsisProjectInLegacyFileDeployment ||
                fileSystemObject.SsisLocationType == FileSystemObjectType.SsisPackageInCatalog)
            {
                return true;
            }

            if (string.IsNullOrWhiteSpace(fileSystemObject.FullPath))
            {
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, GridResources.ParamaterPropertyIsInvalid, "FullPath"), "fileSystemObject");
            }

            var path = Path.GetExtension(fileSystemObject.FullPath);
            var extensionToFind = CommonFileTypes.SsisProjectFileType.Extension.StartsWith(".", StringComparison.InvariantCultureIgnoreCase) ? CommonFileTypes.SsisProjectFileType.Extension : "." + CommonFileTypes.SsisProjectFileType.Extension;

            if (string.IsNullOrWhiteSpace(path) || string.Compare(path, extensionToFind, StringComparison.InvariantCultureIgnoreCase) != 0)
            {
                return false;
            }

            if (!File.Exists(fileSystemObject.FullPath))
            {
                throw new FileNotFoundException(string.Format(CultureInfo.CurrentCulture, GridResources.CouldNotFileTheFileWithFullPath, fileSystemObject.FullPath));
            }

            var dtprojContent = File.ReadAllText(fileSystemObject.FullPath);

            dtprojContent = dtprojContent.RemoveNullCharacters();

            if (!string.IsNullOrWhiteSpace(dtprojContent))
            {
                var document = XElement.Parse(dtprojContent);

                var element = document.Elements().FirstOrDefault(x => string.Compare(x.Name.LocalName, Dm, StringComparison.InvariantCultureIgnoreCase) == 0);

                return !string.IsNullOrWhiteSpace(element?.Value) && string.Compare(element.Value, Prj, StringComparison.InvariantCultureIgnoreCase) == 0;
            }

            return false;
        }

        /// <summary>
        /// Loads paths to packages contained in a dtproj.
        /// </summary>
        /// <param name="searchPath">The full path of the dtproj file.</param>
        /// <returns>A list containing the full path of the packages that can be found from the project.</returns>
        [SuppressMessage("Microsoft.Globalization", "CA1309:UseOrdinalStringComparison", MessageId = "System.String.Compare(System.String,System.String,System.StringComparison)", Justification = "Reviewed.")]
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Reviewed.")]
        public static IList<FileSystemObject> LoadPackagesFromSsisProject(string searchPath)
        {
            var packages = new List<FileSystemObject>();

            var folder = Path.GetDirectoryName(searchPath);

            if (string.IsNullOrWhiteSpace(folder))
            {
                return packages;
            }

            using (var reader = new XmlTextReader(searchPath))
            {
                reader.XmlResolver = null;
                while (reader.Read())
                {
                    if (reader.NodeType != XmlNodeType.Element)
                    {
                        continue;
                    }

                    // SQL Server 2008 and below
                    if (reader.Name == "SSIS:Package")
                    {
                        var name = reader.GetAttribute("SSIS:Name");
                        if (string.IsNullOrEmpty(name))
                        {
                            continue;
                        }

                        if (string.Compare(Path.GetExtension(name), PackageCheck, StringComparison.InvariantCultureIgnoreCase) != 0)
                        {
                            continue;
                        }

                        try
                        {
                            var fileInfo = new FileInfo(Path.Combine(folder, name));
                            packages.Add(new FileSystemObject(fileInfo.FullName, fileInfo.Name, fileInfo.Length, DetectFileSystemType(fileInfo.Extension), fileInfo.CreationTime, fileInfo.LastWriteTime, false) { OriginalSource = searchPath });
                        }
                        catch (Exception)
                        {
                            //// Ignore and keep going
                        }
                    }
                    //// SQL Server 2012 and above
                    else if (reader.Name == "FullPath")
                    {
                        if (!reader.Read())
                        {
                            continue;
                        }

                        try
                        {
                            var fileInfo = new FileInfo(Path.Combine(folder, reader.Value));
                            packages.Add(new FileSystemObject(fileInfo.FullName, fileInfo.Name, fileInfo.Length, DetectFileSystemType(fileInfo.Extension), fileInfo.CreationTime, fileInfo.LastWriteTime, false) { OriginalSource = searchPath });
                        }
                        catch (Exception)
                        {
                            //// Ignore and keep going
                        }
                    }
                }
            }

            return packages;
        }

        /// <summary>
        /// Gets a collections of SSIS packages and projects from an SSIS solution.
        /// </summary>
        /// <param name="filePath">The SSIS solution full path.</param>
        /// <returns>The list of package full paths and file names.</returns>
        public static IEnumerable<FileSystemObject> LoadPackagesFromSsisSolution(string filePath)
        {
            var solutionContent = File.ReadAllText(filePath).RemoveNullCharacters();

            //// Projects need to be determined first
            using (var reader = new StringReader(solutionContent))
            {
                string packagePath;
                while (reader.Peek() != -1)
                {
                    packagePath = ExtractProjectPath(reader.ReadLine(), "dtproj");
                    if (string.IsNullOrEmpty(packagePath))
                    {
                        continue;
                    }

                    if (!packagePath.StartsWith("\\", StringComparison.InvariantCultureIgnoreCase) || !packagePath.Contains(":\""))
                    {
                        var folder = Path.GetDirectoryName(filePath);
                        if (string.IsNullOrWhiteSpace(folder))
                        {
                            continue;
                        }

                        if (packagePath.StartsWith("..", StringComparison.InvariantCultureIgnoreCase))
                        {
                            packagePath = Path.Combine(folder, packagePath);
                            packagePath = Path.GetFullPath(packagePath);
                        }
                        else
                        {
                            packagePath = Path.Combine(folder, packagePath);
                        }
                    }

                    var packages = LoadPackagesFromSsisProject(packagePath);

                    if (packages == null)
                    {
                        continue;
                    }

                    foreach (var package in packages)
                    {
                        package.OriginalSource = filePath;
                        yield return package;
                    }
                }
            }
        }

        /// <summary>
        /// Gets a collections of SSIS projects from an SSIS solution.
        /// </summary>
        /// <param name="solutionFilePath">The SSIS solution full path.</param>
        /// <returns>The list of package full paths and file names.</returns>
        public static IEnumerable<FileSystemObject> LoadProjectsFromSsisSolution(string solutionFilePath)
        {
            var solutionContent = File.ReadAllText(solutionFilePath).RemoveNullCharacters();

            using (var reader = new StringReader(solutionContent))
            {
                string projectPath;
                while (reader.Peek() != -1)
                {
                    projectPath = ExtractProjectPath(reader.ReadLine(), "dtproj");
                    if (projectPath == string.Empty)
                    {
                        continue;
                    }

                    if (!projectPath.StartsWith("\\", StringComparison.InvariantCultureIgnoreCase) || !projectPath.Contains(":\""))
                    {
                        var folder = Path.GetDirectoryName(solutionFilePath);
                        if (string.IsNullOrWhiteSpace(folder))
                        {
                            continue;
                        }

                        if (projectPath.StartsWith("..", StringComparison.InvariantCultureIgnoreCase))
                        {
                            projectPath = Path.Combine(folder, projectPath);
                            projectPath = Path.GetFullPath(projectPath);
                        }
                        else
                        {
                            projectPath = Path.Combine(folder, projectPath);
                        }
                    }

                    var fileInfo = new FileInfo(projectPath);
                    if (!fileInfo.Exists)
                    {
                        continue;
                    }

                    yield return new FileSystemObject(fileInfo.FullName, fileInfo.Name, fileInfo.Length, DetectFileSystemType(fileInfo.Extension), fileInfo.CreationTime, fileInfo.LastWriteTime, true);
                }
            }
        }

        /// <summary>
        /// Detect a file path to find a usable file system type.
        /// </summary>
        /// <param name="fileExtension">The file extension to detect.</param>
        /// <returns>A file system type based on the detected files path.</returns>
        public static FileSystemObjectType DetectFileSystemType(string fileExtension)
        {
            if (fileExtension == null)
            {
                throw new ArgumentNullException("fileExtension");
            }

            switch (fileExtension.ToUpperInvariant())
            {
                case ".DTPROJ": // Project
                    return FileSystemObjectType.SsisProject;

                case ".SLN": // Solution
                    return FileSystemObjectType.SsisSolution;

                default:
                    return FileSystemObjectType.File;
            }
        }

        /// <summary>
        /// Loads children into a file system object.
        /// </summary>
        /// <param name="fileSystemObject">The file system object to get children for.</param>
        /// <param name="catalogWrapper">The catalog wrapper to use.</param>
        /// <param name="defaultVersion">The default SQL Server version to use.</param>
        /// <exception cref="ArgumentNullException"><paramref name="fileSystemObject"/> can not be null.</exception>
        public static void LoadChildren(FileSystemObject fileSystemObject, ISsisCatalogWrapper catalogWrapper, SqlServerVersion defaultVersion)
        {
            if (fileSystemObject == null)
            {
                throw new ArgumentNullException("fileSystemObject");
            }

            IEnumerable<FileSystemObject> packages = null;
            var checkChildren = true;

            // Only attempt to see what is in the objects if they are of a certain type
            switch (fileSystemObject.SsisLocationType)
            {
                //// Airtight types
                case FileSystemObjectType.SsisPackageInFolder:
                case FileSystemObjectType.File:
                case FileSystemObjectType.SqlServer:
                case FileSystemObjectType.SsisPackageInCatalog:
                    return;

                //// Can have children
                case FileSystemObjectType.SsisProjectInCatalog:
                case FileSystemObjectType.SsisProjectInPackageDeployment:
                case FileSystemObjectType.SsisProjectInLegacyFileDeployment:
                    
                    if (fileSystemObject.Children.Count > 0)
                    {
                        return;
                    }

                    if (catalogWrapper != null && catalogWrapper.IsSupported)
                    {
                        catalogWrapper.LoadCatalogChildren(fileSystemObject, 0);
                    }

                    break;

                default:
                    if (fileSystemObject.Children.Count > 0)
                    {
                        packages = fileSystemObject.Children;
                        checkChildren = false;
                    }
                    else
                    {
                        //// Ensure we only load children of file system objects that can have children
                        switch (fileSystemObject.SsisLocationType)
                        {
                            case FileSystemObjectType.Drive:
                            case FileSystemObjectType.Folder:
                                packages = FileSystemHelper.LoadChildrenOfFolder(fileSystemObject.FullPath);
                                break;

                            case FileSystemObjectType.SsisProject:
                                packages = LoadPackagesFromSsisProject(fileSystemObject.FullPath);
                                break;

                            case FileSystemObjectType.SsisSolution:
                                packages = LoadProjectsFromSsisSolution(fileSystemObject.FullPath);
                                break;
                        }

                        if (packages == null)
                        {
                            return;
                        }
                    }

                    foreach (var item in packages)
                    {
                        if (checkChildren)
                        {
                            fileSystemObject.Children.Add(item);
                            ApplySqlServerVersion(item, defaultVersion);
                        }

                        LoadChildren(item, catalogWrapper, defaultVersion);
                    }

                    break;
            }
        }

        /// <summary>
        /// Applies the SQL Server version to a file system object.
        /// </summary>
        /// <param name="fileSystemObject">The file system object to change.</param>
        /// <param name="defaultVersion">The default SQL Server version to use.</param>
        /// <exception cref="ArgumentNullException"><paramref name="fileSystemObject"/> can not be null.</exception>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Intended to catch generic exceptions.")]
        public static void ApplySqlServerVersion(FileSystemObject fileSystemObject, SqlServerVersion defaultVersion)
        {
            if (fileSystemObject == null)
            {
                throw new ArgumentNullException("fileSystemObject");
            }

            switch (fileSystemObject.SsisLocationType)
            {
                // In these cases, always just apply the default SQL
                case FileSystemObjectType.Drive:
                case FileSystemObjectType.Folder:
                case FileSystemObjectType.SqlServer:
                    fileSystemObject.SqlServerVersion = defaultVersion;
                    break;

                // In these cases, we know the version.
                case FileSystemObjectType.SsisProjectInCatalog:
                case FileSystemObjectType.SsisProjectInPackageDeployment:
                case FileSystemObjectType.SsisProjectInLegacyFileDeployment:
                case FileSystemObjectType.SsisPackageInCatalog:
                    if (fileSystemObject.SqlServerVersion < SqlServerVersion.Ssis2000)
                    {
                        fileSystemObject.SqlServerVersion = SqlServerVersion.Ssis2012;
                    }

                    break;

                // Content parsing required
                case FileSystemObjectType.SsisProject:
                    if (fileSystemObject.SqlServerVersion < SqlServerVersion.Ssis2000)
                    {
                        fileSystemObject.SqlServerVersion = GetProjectVersion(fileSystemObject);
                    }

                    break;

                case FileSystemObjectType.SsisSolution:
                    if (fileSystemObject.SqlServerVersion < SqlServerVersion.Ssis2000)
                    {
                        fileSystemObject.SqlServerVersion = GetSolutionVersion(fileSystemObject);
                    }

                    break;

                default:
                    try
                    {
                        if (fileSystemObject.SqlServerVersion < SqlServerVersion.Ssis2000)
                        {
                            fileSystemObject.SqlServerVersion = GetPackageSsisVersion(fileSystemObject, defaultVersion);
                        }
                    }
                    catch (Exception)
                    {
                        fileSystemObject.SqlServerVersion = SqlServerVersion.Unknown;
                    }

                    break;
            }

            fileSystemObject.IsSqlServerVersionKnown = fileSystemObject.SqlServerVersion >= SqlServerVersion.Ssis2000;
        }

        internal static SqlServerVersion GetProjectVersion(FileSystemObject fileSystemObject)
        {
            var projectContent = File.ReadAllText(fileSystemObject.FullPath).RemoveNullCharacters();

            return ParseSqlServerVersion(SqlServerVersionOfSolution2005Regex, projectContent);
        }

        internal static SqlServerVersion GetSolutionVersion(FileSystemObject fileSystemObject)
        {
            var solutionContent = File.ReadAllText(fileSystemObject.FullPath).RemoveNullCharacters();

            return ParseSqlServerVersion(SqlServerVersionOfSolutionPre2005Regex, solutionContent);
        }

        /// <summary>
        /// Retrieves the package protection level.
        /// </summary>
        /// <param name="fileSystemObject">The file system object to assign the protection level on.</param>
        /// <param name="packageFileContents">The package file contents.</param>
        [SuppressMessage("Microsoft.Globalization", "CA1309:UseOrdinalStringComparison", MessageId = "System.String.Compare(System.String,System.String,System.StringComparison)", Justification = "XML comparison text not localized")]
        internal static void AssignPackageProtectionLevel(FileSystemObject fileSystemObject, string packageFileContents)
        {
            var packageXmlRoot = XElement.Parse(packageFileContents);

            if (fileSystemObject.SqlServerVersion == SqlServerVersion.Encrypted)
            {
                fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.EncryptAllWithPassword;
                return;
            }

            var qname = DtsNamespace + "Executable";
            int result;

            if (packageXmlRoot.Name == qname)
            {
                var encattr = packageXmlRoot.HasAttributes ? packageXmlRoot.Attribute("Encrypted") : null;
                if (encattr != null && string.Compare(encattr.Value, "1", StringComparison.InvariantCultureIgnoreCase) == 0)
                {
                    fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.EncryptAllWithUserKey;
                    return;
                }
            }

            if (fileSystemObject.SqlServerVersion < SqlServerVersion.Ssis2012)
            {
                var pwspElement = packageXmlRoot.Descendants(DtsNamespace + PropertyName).FirstOrDefault(x => x.HasAttributes && ((x.Attribute(DtsNamespace + Name) is XAttribute a) && string.Compare(a.Value, Pwspl, StringComparison.InvariantCultureIgnoreCase) == 0));

                if (string.IsNullOrEmpty(pwspElement?.Value) || !int.TryParse(pwspElement.Value, out result))
                {
                    result = 1;
                }
            }
            else
            {
                var pwspElement = packageXmlRoot.Attribute(DtsNamespace + Pwspl);
                if (string.IsNullOrEmpty(pwspElement?.Value) || !int.TryParse(pwspElement.Value, out result))
                {
                    result = 1;
                }
            }

            fileSystemObject.PackageProtectionLevel = (SsisPackageProtectionLevel)result;
        }

        private static SqlServerVersion ParseSqlServerVersion(Regex match, string solutionFileContent)
        {
            var matches = match.Match(solutionFileContent);
            int version;
            return (matches.Groups.Count > 1 && int.TryParse(matches.Groups[1].Value, out version)) ? version.ToSqlServerVersion() : SqlServerVersion.Unknown;
        }
    }
}
