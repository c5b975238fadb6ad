namespace GarbeNix.Common.Providers.Ssis2017
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Data.SqlClient;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Threading;
    using System.Xml;
    using System.Xml.Linq;
    using Common.Collections.Generic;
    using Common.Enums;
    using Common.Helper;
    using Common.Messages;
    using Common.Providers.Ssis.Interfaces;
    using Common.Providers.Ssis2017.Parser;
    using Common.Providers.Ssis2017.Properties;
    using Common.Sql.Models;
    using Common.Wrappers;
    using CarbonFramework;
    using CarbonFramework.Providers;
    using log4net;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime;
    using Microsoft.SqlServer.Management.IntegrationServices;
    using UI.Activities;
    using UI.Helper;
    using Project = Microsoft.SqlServer.Dts.Runtime.Project;
    using SqlStrings = UI.Sql.Properties.Strings;
    using SsisSourceProviderBase = Common.Providers.Ssis.SsisSourceProviderBase;

    /// <summary>
    /// The class is used to read SSIS 2017 packages.
    /// </summary>
    [Localizable(false)]
    public partial class SsisReader : ObjectReaderBase, ISsisReader
    {
        #region Fields

        private static readonly ILog Logger;

        private static readonly SqlServerVersion[] Version;

        private static readonly object LockObject;

        private static readonly Dictionary<string, FileSystemObject> PackageDesigners;

        private const string FullPathPropertyName = "$$ReaderInternal_FullPath$$";

        private readonly Dictionary<string, string> _passwordLookup = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        private List<FileSystemObject> _objectsToRead;

        private int _packageCount;

        private int _packagesRead;

        private int _executableTemplatesRead;

        private int _currentParentPackagesRead;

        private int _currentExecutableTemplatesRead;

        private int _currentExecutableTemplatesCount;

        private int _currentParentPackagesCount;

        private static IPackageHelper _packageHelper;

        private ActivityMessageNode _rootMessageNode;

        private bool _skipFinalTransform;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="SsisReader"/> class.
        /// </summary>
        /// <param name="objectsToRead">The objects to read.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="packageHelper">The object to get information about packages.</param>
        public SsisReader(IEnumerable<FileSystemObject> objectsToRead, IFilterProvider filterProvider, IPackageHelper packageHelper) : base(filterProvider, new DummyReferenceResolver())
        {
            _objectsToRead = new List<FileSystemObject>(objectsToRead);
            _packageHelper = packageHelper;
        }
        #endregion Constructors

        #region Properties

        private static Guid ProviderUniqueId => WellKnownRegister.Providers.Ssis2017.UniqueId;

        #endregion Properties

        #region Methods

        private void AddChild(FileSystemObject fileSystemObject, ICarbonObject parent,
            IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            this.AddChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider, true);
        }

        private void AddTemplateChild(FileSystemObject fileSystemObject, ICarbonObject parent,
            IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            this.AddChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider, false);
        }

        private void AddChild(FileSystemObject fileSystemObject, ICarbonObject parent,
            IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider, bool isPackage)
        {
            try
            {
                switch (fileSystemObject.SsisLocationType)
                {
                    case FileSystemObjectType.File:
                        {
                            Logger.InfoFormat("Adding file child '{0}'", fileSystemObject.FullPath);

                            if (fileSystemObject.Location == PackageLocation.CompiledProject)
                            {
                                this.AddCompiledProjectChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                                break;
                            }

                            // Packages that need a password but did not get one are skipped
                            // without a message: those encrypted with a password in any location,
                            // and those encrypted with a user key when stored in SQL Server. The
                            // browse-skeleton read never opens packages, so it never skips them.
                            var isEarlyReturn = string.IsNullOrEmpty(fileSystemObject.Password)
                                && !(filterProvider is SsisBrowseSkeletonFilterProvider)
                                && ((fileSystemObject.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptSensitiveWithPassword)
                                    || ((fileSystemObject.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptSensitiveWithUserKey)
                                        && (fileSystemObject.Location == PackageLocation.SqlServer || (fileSystemObject.Location == PackageLocation.SqlServer))));

                            if (!isEarlyReturn && SsisSourceProviderBase.IsPackageOrExecutableTemplate(fileSystemObject))
                            {
                                try
                                {
                                    if (filterProvider == null
                                        || filterProvider.ShouldIncludeObject(typeof(Package).FullName, GetPackageName(fileSystemObject.Name), parent))
                                    {
                                        // A skeleton read only records the name and an internal
                                        // full-path marker and does not load the package.
                                        // GetReadableFileSystemObjects collects exactly these
                                        // markers.
                                        if (filterProvider is SsisBrowseSkeletonFilterProvider)
                                        {
                                            var package = CreatePackageObject(GetPackageName(fileSystemObject.Name));
                                            package.Properties.Set(FullPathPropertyName, fileSystemObject.FullPath);
                                            parent.Add(package);
                                        }
                                        else
                                        {
                                            // Loading goes through ReadLockedContent, so only one
                                            // package loads at a time across all reader instances.
                                            // The package is disposed once its tree has been
                                            // built.
                                            using (var package = ReadLockedContent(fileSystemObject))
                                            {
                                                this.AssociatePackageWithDesigner(fileSystemObject.FullPath, package);

                                                var item = isPackage
                                                    ? this.AddPackageItemAndUpdateProgress(package, variables, currentMessageNode, parent, filterProvider, GetPackageName(fileSystemObject.Name))
                                                    : this.AddExecutableTemplateAndUpdateProgress(package, variables, currentMessageNode, parent, filterProvider, GetPackageName(fileSystemObject.Name));

                                                // The PackageLocation value puts the storage kind in
                                                // front of the path, for example
                                                // "file:C:\pkgs\A.dtsx" or "sql:" followed by the
                                                // path. A property that already exists is kept as it
                                                // is.
                                                if (!item.Properties.HasProperty("PackageLocation"))
                                                {
                                                    switch (fileSystemObject.Location)
                                                    {
                                                        case PackageLocation.File:
                                                        case PackageLocation.FileSystem:

                                                            // Newer SSIS designer requires the 'PackageLocation' property. The property contains a string where the.
                                                            // type precedes the location. Example: File:c:\MyPackage.dtsx
                                                            item.Properties.Set("PackageLocation", "file:" + fileSystemObject.FullPath);
                                                            break;

                                                        case PackageLocation.SqlServer:

                                                            // Newer SSIS designer requires the 'PackageLocation' property. The property contains a string where the.
                                                            // type precedes the location. Example: Sql:c:\MyPackage.dtsx
                                                            item.Properties.Set("PackageLocation", "sql:" + fileSystemObject.FullPath);
                                                            break;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                                catch (OutOfMemoryException)
                                {
                                    // Don't want to catch these
                                    throw;
                                }
                                catch (ThreadAbortException)
                                {
                                    // Don't want to catch these
                                    throw;
                                }
                                catch (DtsException exception)
                                {
                                    // This specific DTS error code is reported as a wrong package
                                    // password. Every other DtsException is recorded as a generic
                                    // exception message, and reading continues with the next
                                    // object.
                                    if (exception.ErrorCode == -1073659849)
                                    {
                                        currentMessageNode.Add(Strings.SsisReader_The_package_could_not_be_loaded_because_the_package_password_was_incorrect_,
                                            StatusMessageType.Error);
                                    }
                                    else
                                    {
                                        currentMessageNode.Add(exception);
                                    }
                                }
                                catch (Exception exception)
                                {
                                    currentMessageNode.Add(exception);
                                }
                            }

                            break;
                        }

                    case FileSystemObjectType.SqlServerInstance:
                        Logger.InfoFormat("Adding sql server instance child '{0}'", fileSystemObject.FullPath);
                        this.AddSqlServerInstanceChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;

                    case FileSystemObjectType.Folder:
                        Logger.InfoFormat("Adding folder child '{0}'", fileSystemObject.FullPath);
                        this.AddFolderChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;
                    case FileSystemObjectType.SsisCatalog:
                        Logger.InfoFormat("Adding catalog child '{0}'", fileSystemObject.FullPath);
                        this.AddCatalogChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;
                    case FileSystemObjectType.SsisCatalogFolder:
                        Logger.InfoFormat("Adding catalog folder child '{0}'", fileSystemObject.FullPath);
                        this.AddCatalogFolderChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;
                    case FileSystemObjectType.SsisCatalogProject:
                        Logger.InfoFormat("Adding catalog project child '{0}'", fileSystemObject.FullPath);
                        this.AddCatalogProjectChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;
                    case FileSystemObjectType.SsisProject:
                        Logger.InfoFormat("Adding project child '{0}'", fileSystemObject.FullPath);
                        this.AddProjectChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;
                    case FileSystemObjectType.SsisSolution:
                        Logger.InfoFormat("Adding solution child '{0}'", fileSystemObject.FullPath);
                        this.AddSolutionChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;
                }
            }
            catch (Exception exception)
            {
                currentMessageNode.Add(exception);
            }
        }

        /// <summary>
        /// The designer file sits next to the package, for example "A.dtsx" and "A.dtsx.designer".
        /// It inherits the package's password from the lookup filled in by ProcessRootItem.
        /// </summary>
        private void AssociatePackageWithDesigner(string packageFullPath, Package package)
        {
            var designerFileName = packageFullPath + ".designer";
            if (!File.Exists(designerFileName))
            {
                return;
            }

            var fileInfo = new FileInfo(designerFileName);
            var fileObject = new FileSystemObject(fileInfo.FullName, fileInfo.Name, fileInfo.Length,
                FileSystemObjectType.File, fileInfo.CreationTime, fileInfo.LastWriteTime, false);
            string password;
            if (this._passwordLookup.TryGetValue(packageFullPath, out password))
            {
                fileObject.Password = password;
            }

            // PackageDesigners is static and shared across instances. Dictionary.Add throws when
            // the same package ID is registered twice, and the outer catch in AddChild then
            // records that as an exception for this object.
            PackageDesigners.Add(package.ID, fileObject);
        }

        private static string GetPackageName(string name)
        {
            // Everything from the first ".dtsx" on is dropped, in any letter case: "Load.DTSX"
            // becomes "Load". A name that starts with ".dtsx" or does not contain it is returned
            // unchanged.
            var index = name.IndexOf(".dtsx", StringComparison.OrdinalIgnoreCase);
            return index < 1 ? name : name.Substring(0, index);
        }

        private void AddCompiledProjectChild(FileSystemObject fileSystemObject, ICarbonObject parent,
            IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            if (filterProvider != null
                && (!filterProvider.ShouldIncludeObject(typeof(Project).FullName, fileSystemObject.Name, parent)
                    || !filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Project", fileSystemObject.Name, parent)))
            {
                return;
            }

            var messageNode = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture,
                Strings.SsisReader_Reading_project___0_____, fileSystemObject.Name),
                StatusMessageType.Info);
            // The compiled project file is read fully into memory before it is opened. An empty
            // password is turned into null for the API.
            using (var project = Project.OpenProject(new MemoryStream(File.ReadAllBytes(fileSystemObject.FullPath)),
                default(Project.AccessMode), string.IsNullOrEmpty(fileSystemObject.Password)
                    ? null
                    : fileSystemObject.Password, null))
            {
                // The project is put into offline mode, which is read further down as the
                // OfflineMode property.
                if (project.OfflineMode == false)
                {
                    project.OfflineMode = true;
                }

                var projectObject = new CarbonObject(fileSystemObject.Name, typeof(Project));
                parent.Add(projectObject);
                projectObject.Properties.Set("ProjectName", fileSystemObject.Name);
                projectObject.Properties.Set("FullPath", fileSystemObject.FullPath);
                ReadProject(projectObject, variables, messageNode, project, filterProvider, (string x) => Path.Combine(Path.GetDirectoryName(fileSystemObject.FullPath), x));
            }
        }

        private void AddProjectChild(FileSystemObject fileSystemObject, ICarbonObject parent,
            IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            if (filterProvider != null
                && (!filterProvider.ShouldIncludeObject(typeof(Project).FullName, fileSystemObject.Name, parent)
                    || !filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Project", fileSystemObject.Name, parent)))
            {
                return;
            }

            this.ResetPackageCount(fileSystemObject);
            this.ResetExecutableTemplateCount(fileSystemObject);
            var messageNode = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture,
                Strings.SsisReader_Reading_project___0_____, fileSystemObject.Name),
                StatusMessageType.Info);
            // The passwords of the children, keyed by full path, are handed to ProjectReader so it
            // can open each protected package inside the project.
            IDictionary<string, string> packagePasswords = new Dictionary<string, string>();
            fileSystemObject.Children.Each(x => packagePasswords[x.FullPath] = x.Password);
            Project project;
            try
            {
                project = ProjectReader.Read(fileSystemObject.FullPath, fileSystemObject.Password,
                        packagePasswords, messageNode);
            }
            catch (CrawlerException)
            {
                throw;
            }
            catch (Exception exception)
            {
                Logger.Error(string.Format(CultureInfo.InvariantCulture, "Cannot read project {0}", fileSystemObject.Name), exception);
                project = null;
            }

            if (project != null)
            {
                var projectObject = new CarbonObject(fileSystemObject.Name, typeof(Project));
                parent.Add(projectObject);
                projectObject.Properties.Set("ProjectName", fileSystemObject.Name);
                projectObject.Properties.Set("FullPath", fileSystemObject.FullPath);
                // The sequence is materialized once because it is enumerated again for the
                // templates.
                var variableList = variables as IList<string> ?? variables.ToList();
                ReadProject(projectObject, variableList, messageNode, project, filterProvider,
                    (string x) =>
                    {
                        var directoryName = Path.GetDirectoryName(fileSystemObject.FullPath);
                        // For a project path without a directory part, the stream name is used on
                        // its own as the package path.
                        return string.IsNullOrEmpty(directoryName) ? x : Path.Combine(directoryName, x);
                    });

                this.AddExecutableTemplates(fileSystemObject, variableList, filterProvider, messageNode, projectObject);
            }
            else
            {
                var projectObject = new CarbonObject(fileSystemObject.Name, "Carbon.Virtual.Ssis.Project");
                parent.Add(projectObject);
                projectObject.Properties.Set("ProjectName", fileSystemObject.Name);
                projectObject.Properties.Set("FullPath", fileSystemObject.FullPath);

                var packagesNode = new CarbonObject("Packages", "Carbon.Virtual.Ssis.PackageCollection");
                projectObject.Add(packagesNode);
                fileSystemObject.Children.Each(x =>
                {
                    if (SsisSourceProviderBase.IsPackage(x))
                    {
                        this.AddChild(x, packagesNode, variables, messageNode, filterProvider);
                    }
                });

                this.AddExecutableTemplates(fileSystemObject, variables, filterProvider, messageNode, projectObject);
            }
        }

        private void AddExecutableTemplates(FileSystemObject fileSystemObject, IEnumerable<string> variables,
            IFilterProvider filterProvider, ActivityMessageNode messageNode, CarbonObject newParent)
        {
            var templatesNode = new CarbonObject("ControlFlowTemplates", "Carbon.Virtual.Ssis.Project.ControlFlowTemplates");
            newParent.Add(templatesNode);
            fileSystemObject.Children.Each(x =>
            {
                if (SsisSourceProviderBase.IsExecutableTemplate(x))
                {
                    this.AddTemplateChild(x, templatesNode, variables, messageNode, filterProvider);
                }
            });
        }

        private void AddSolutionChild(FileSystemObject fileSystemObject, ICarbonObject parent,
            IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            if (filterProvider != null && !filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Solution", fileSystemObject.Name, parent))
            {
                return;
            }

            this.ResetPackageCount(fileSystemObject);
            this.ResetExecutableTemplateCount(fileSystemObject);
            var messageNode = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture,
                Strings.SsisReader_Reading_solution___0_____, fileSystemObject.Name),
                StatusMessageType.Info);
            var solutionObject = new CarbonObject(fileSystemObject.Name, "Carbon.Virtual.Ssis.Solution");
            solutionObject.Properties.Set("SolutionName", fileSystemObject.Name);
            solutionObject.Properties.Set("FullPath", fileSystemObject.FullPath);
            parent.Add(solutionObject);

            var solutionProjects = new CarbonObject("Projects", "Carbon.Virtual.Ssis.ProjectCollection");
            solutionObject.Add(solutionProjects);
            fileSystemObject.Children.Each(x => this.AddChild(x, solutionProjects, variables, messageNode, filterProvider));
        }

        private void AddFolderChild(FileSystemObject fileSystemObject, ICarbonObject parent,
            IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            if (filterProvider != null && !filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Folder", fileSystemObject.Name, parent))
            {
                return;
            }

            this.ResetPackageCount(fileSystemObject);
            this.ResetExecutableTemplateCount(fileSystemObject);
            var messageNode = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture,
                SqlStrings.SsisReader_Reading_folder___0_____, fileSystemObject.Name),
                StatusMessageType.Info);
            var newParent = new CarbonObject(fileSystemObject.Name, "Carbon.Virtual.Ssis.Folder");
            newParent.Properties.Set("FullPath", fileSystemObject.FullPath);

            parent.Add(newParent);

            // In a folder, only children of a supported version or the 2005 feature pack version
            // are read, while subfolders are always read. The skeleton read ignores the version.
            Func<FileSystemObject, bool> versionIsValid = x => Version.Contains(x.SqlServerVersion) || (x.SqlServerVersion == SqlServerVersion.Sql2005);

            if (filterProvider is SsisBrowseSkeletonFilterProvider)
            {
                versionIsValid = x => true;
            }

            fileSystemObject.Children
                .Where(x => x.SsisLocationType == FileSystemObjectType.Folder || versionIsValid(x))
                .Each(x =>
                      {
                          if (SsisSourceProviderBase.IsExecutableTemplate(x))
                          {
                              this.AddTemplateChild(x, newParent, variables, messageNode, filterProvider);
                          }
                          else
                          {
                              this.AddChild(x, newParent, variables, messageNode, filterProvider);
                          }
                      });
        }

        private void AddSqlServerInstanceChild(FileSystemObject fileSystemObject, ICarbonObject parent,
            IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            var isSql = fileSystemObject.Location == PackageLocation.SqlServer;
            var messageFormat = isSql
                ? SqlStrings.SsisReader_Reading_SQL_Server___0_____
                : SqlStrings.SsisReader_Reading_package_store___0_____;
            var classType = isSql ? "Carbon.Virtual.Ssis.SqlServer" : "Carbon.Virtual.Ssis.PackageStore";
            if (filterProvider != null && !filterProvider.ShouldIncludeObject(classType, fileSystemObject.Name, parent))
            {
                return;
            }

            this.ResetPackageCount(fileSystemObject);
            this.ResetExecutableTemplateCount(fileSystemObject);
            var messageNode = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture,
                messageFormat, fileSystemObject.Name),
                StatusMessageType.Info);
            var newParent = new CarbonObject(fileSystemObject.Name, classType);
            newParent.Properties.Set("FullPath", fileSystemObject.FullPath);
            // The instance name is taken from the Data Source part of the child's connection
            // string.
            newParent.Properties.Set("InstanceName", new SqlConnectionStringBuilder(fileSystemObject.ConnectionString).DataSource);
            parent.Add(newParent);
            // Unlike folders, a server instance also accepts children whose version is
            // undetermined. Subfolders are not exempted here.
            fileSystemObject.Children
                .Where(x => Version.Contains(x.SqlServerVersion) || (x.SqlServerVersion == SqlServerVersion.Sql2005) || (x.SqlServerVersion == SqlServerVersion.Unknown))
                .Each(x => this.AddChild(x, newParent, variables, messageNode, filterProvider));
        }

        private void AddCatalogProjectChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            if (filterProvider != null && !filterProvider.ShouldIncludeObject(typeof(Project).FullName, fileSystemObject.Name, parent))
            {
                return;
            }

            this.ResetPackageCount(fileSystemObject);
            this.ResetExecutableTemplateCount(fileSystemObject);
            var messageNode = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture,
                SqlStrings.SsisReader_Reading_project___0_____, fileSystemObject.Name),
                StatusMessageType.Info);
            var child = new CarbonObject(fileSystemObject.Name, typeof(Project));

            parent.Add(child);
            var wrapper = SsisCatalogPackageLocationWrapper.Create(fileSystemObject);
            // Catalog package paths join the project path and the stream name with "|||", for
            // example "Srv\Cat\Fld\Proj|||Load.dtsx".
            this.ReadProject(child, variables, messageNode, wrapper, fileSystemObject.Password, filterProvider, (string x) => fileSystemObject.FullPath + "|||" + x);
        }

        private void AddCatalogFolderChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            if (filterProvider != null && !filterProvider.ShouldIncludeObject(typeof(CatalogFolder).FullName, fileSystemObject.Name, parent))
            {
                return;
            }

            this.ResetPackageCount(fileSystemObject);
            this.ResetExecutableTemplateCount(fileSystemObject);
            var messageNode = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture,
                SqlStrings.SsisReader_Reading_folder___0_____, fileSystemObject.Name),
                StatusMessageType.Info);

            var folder = new CarbonObject(fileSystemObject.Name, typeof(CatalogFolder));
            var wrapper = SsisCatalogPackageLocationWrapper.Create(fileSystemObject);
            folder.Properties.Set("InstanceName", wrapper.SsisInstance);
            folder.Properties.Set("CatalogName", wrapper.CatalogName);
            folder.Properties.Set("FolderName", wrapper.FolderName);

            parent.Add(folder);

            ReadCatalogFolder(folder, wrapper, filterProvider);

            var folderProjects = new CarbonObject("Projects", typeof(ProjectCollection));
            folder.Add(folderProjects);
            fileSystemObject.Children.Each(x => this.AddChild(x, folderProjects, variables, messageNode, filterProvider));
        }

        private void AddCatalogChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            if (filterProvider != null && !filterProvider.ShouldIncludeObject(typeof(Catalog).FullName, fileSystemObject.Name, parent))
            {
                return;
            }

            this.ResetPackageCount(fileSystemObject);
            this.ResetExecutableTemplateCount(fileSystemObject);
            var messageNode = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture,
                SqlStrings.SsisReader_Reading_catalog___0_____, fileSystemObject.Name),
                StatusMessageType.Info);

            var catalog = new CarbonObject(fileSystemObject.Name, typeof(Catalog));
            var wrapper = SsisCatalogPackageLocationWrapper.Create(fileSystemObject);
            catalog.Properties.Set("InstanceName", wrapper.SsisInstance);
            catalog.Properties.Set("CatalogName", wrapper.CatalogName);
            parent.Add(catalog);

            ReadCatalog(catalog, wrapper, filterProvider);

            var catalogFolders = new CarbonObject("Folders", typeof(CatalogFolderCollection));
            catalog.Add(catalogFolders);
            fileSystemObject.Children.Each(x => this.AddChild(x, catalogFolders, variables, messageNode, filterProvider));
        }

        private static void ReadCatalog(ICarbonObject catalogObject, SsisCatalogPackageLocationWrapper wrapper, IFilterProvider filterProvider)
        {
            // The catalog is looked up again from the location wrapper, and its operations and
            // validations are keyed by their numeric ID.
            var catalog = SsisCatalogWrapper.FindCatalog(wrapper);
            catalogObject.Properties.SetEnum("EncyrptionAlgorithm", catalog.EncryptionAlgorithm);
            catalogObject.Properties.Set("MaxProjectVersions", catalog.MaxProjectVersions);
            catalogObject.Properties.Set("Name", catalog.Name);
            catalogObject.Properties.Set("OperationCleanupEnabled", catalog.OperationCleanupEnabled);
            catalogObject.Properties.Set("OperationLogNumberOfRecords", catalog.OperationLogNumberOfRecords);
            catalogObject.Properties.Set("OperationLogRetentionTime", catalog.OperationLogRetentionTime);
            catalogObject.Properties.Set("OperationLogSize", catalog.OperationLogSize);
            catalogObject.AddIfNotNull(Helpers.CreateWithChildren<Operation>(catalog.Operations, "Operations", ReadOperation,
                x => x.Id.ToString(CultureInfo.InvariantCulture), filterProvider));
            catalogObject.Properties.Set("SchemaBuild", catalog.SchemaBuild);
            catalogObject.Properties.Set("SchemaVersion", catalog.SchemaVersion);
            catalogObject.Properties.SetEnum("ServerLoggingLevel", catalog.ServerLoggingLevel);
            catalogObject.Properties.Set("Urn", (string)catalog.Urn);
            catalogObject.AddIfNotNull(Helpers.CreateWithChildren(catalog.Validations, "Validations", ReadValidation,
                (ValidationOperation x) => x.Id.ToString(CultureInfo.InvariantCulture), filterProvider));
            catalogObject.Properties.Set("VersionCleanupEnabled", catalog.VersionCleanupEnabled);
            catalogObject.Properties.Set("VersionLogNumberOfRecords", catalog.VersionLogNumberOfRecords);
            catalogObject.Properties.Set("VersionLogSize", catalog.VersionLogSize);
        }

        private static ICarbonObject ReadValidation(ValidationOperation validationOperation)
        {
            var child = new CarbonObject(validationOperation.ObjectName, typeof(ValidationOperation));
            AddOperationProperties(validationOperation, child);
            child.Properties.Set("FolderName", validationOperation.FolderName);
            child.Properties.Set("ProjectName", validationOperation.ProjectName);
            return child;
        }

        private static ICarbonObject ReadOperation(Operation validationOperation)
        {
            var child = new CarbonObject(validationOperation.ObjectName, typeof(Operation));
            AddOperationProperties(validationOperation, child);
            return child;
        }

        private static void AddOperationProperties(Operation operation, ICarbonObject obj)
        {
            obj.Properties.Set("CallerName", operation.CallerName);
            obj.Properties.Set("Completed", operation.Completed);
            obj.Properties.Set("Id", operation.Id);
            obj.Properties.Set("ObjectName", operation.ObjectName);
            obj.Properties.SetEnum("OperationType", operation.OperationType);
            obj.Properties.SetEnum("Status", operation.Status);
            obj.Properties.Set("StoppedByName", operation.StoppedByName);
            obj.Properties.Set("Urn", (string)operation.Urn);
        }

        private static void ReadCatalogFolder(ICarbonObject catalogObject, SsisCatalogPackageLocationWrapper wrapper, IFilterProvider filterProvider)
        {
            var folder = SsisCatalogWrapper.FindFolder(SsisCatalogWrapper.FindCatalog(wrapper), wrapper);
            catalogObject.Properties.Set("Description", folder.Description);
            catalogObject.AddIfNotNull(Helpers.CreateWithChildren<EnvironmentInfo>(folder.Environments, "Environments", x => ReadEnvironment(x, filterProvider),
                x => x.EnvironmentId.ToString(CultureInfo.InvariantCulture), filterProvider));
            catalogObject.Properties.Set("FolderId", folder.FolderId);
            catalogObject.Properties.Set("Name", folder.Name);
        }

        private static ICarbonObject ReadEnvironment(EnvironmentInfo environmentInfo, IFilterProvider filterProvider)
        {
            var child = new CarbonObject(environmentInfo.Name, typeof(EnvironmentInfo));
            child.Properties.Set("Description", environmentInfo.Description);
            child.Properties.Set("EnvironmentId", environmentInfo.EnvironmentId);
            child.Properties.Set("Name", environmentInfo.Name);
            child.AddIfNotNull(Helpers.CreateWithChildren<EnvironmentVariable>(environmentInfo.Variables, "Variables", ReadEnvironmentVariable,
                                                          x => x.VariableId.ToString(CultureInfo.InvariantCulture), filterProvider));
            return child;
        }

        private static ICarbonObject ReadEnvironmentVariable(EnvironmentVariable environmentVariable)
        {
            var child = new CarbonObject(environmentVariable.Name, typeof(EnvironmentVariable));
            child.Properties.Set("Description", environmentVariable.Description);
            child.Properties.Set("Name", environmentVariable.Name);
            child.Properties.Set("Sensitive", environmentVariable.Sensitive);
            child.Properties.Set("Type", environmentVariable.Type);
            child.Properties.Set("Value", environmentVariable.Value?.ToString() ?? string.Empty);
            child.Properties.Set("VariableId", environmentVariable.VariableId);

            return child;
        }

        private void ReadProject(ICarbonObject projectObject, IEnumerable<string> variables, ActivityMessageNode currentMessageNode,
            SsisCatalogPackageLocationWrapper wrapper, string projectPassword, IFilterProvider filterProvider, Func<string, string> getFullPath)
        {
            // The catalog project is loaded with the given password and disposed once it has been
            // read.
            using (var project = new SsisCatalogWrapper().LoadProject(wrapper.SsisInstance, wrapper.CatalogName, wrapper.FolderName, wrapper.ProjectName, projectPassword) as Project)
            {
                projectObject.Properties.Set("InstanceName", wrapper.SsisInstance);
                projectObject.Properties.Set("CatalogName", wrapper.CatalogName);
                projectObject.Properties.Set("FolderName", wrapper.FolderName);
                projectObject.Properties.Set("ProjectName", wrapper.ProjectName);
                this.ReadProject(projectObject, variables, currentMessageNode, project, filterProvider, getFullPath);
            }
        }

        public static ICarbonObject ReadProjectParameters(Project project)
        {
            if (project == null)
            {
                throw new ArgumentNullException(nameof(project));
            }

            // This always uses a session filter, regardless of the caller.
            return Helpers.CreateWithChildren<Parameter>(project.Parameters, "Parameters", ReadParameter, x => x.ID,
                new SsisSessionFilterProvider());
        }

        private void ReadProject(ICarbonObject projectObject, IEnumerable<string> variables,
            ActivityMessageNode currentMessageNode, Project project, IFilterProvider filterProvider, Func<string, string> getFullPath)
        {
            var connections = new List<ConnectionManager>();
            if (project.ConnectionManagerItems != null)
            {
                connections.AddRange(from ConnectionManagerItem connectionManagerItem in project.ConnectionManagerItems select connectionManagerItem.ConnectionManager);
            }

            var connectionManagerItems = new CarbonObject("ConnectionManagers", typeof(ConnectionManagerItems));
            connections.AddChildren<ConnectionManager>(connectionManagerItems, x => CreateObject(x, variables, null, filterProvider),
                x => x.ID, filterProvider);
            projectObject.AddIfNotNull(connectionManagerItems);

            projectObject.Properties.Set("CreatorComputerName", project.CreatorComputerName);
            projectObject.Properties.Set("CreatorName", project.CreatorName);
            projectObject.Properties.Set("Description", project.Description);
            projectObject.Properties.Set("FormatVersion", project.FormatVersion);
            projectObject.Properties.Set("ID", project.ID);
            projectObject.Properties.Set("Name", project.Name);
            projectObject.Properties.Set("OfflineMode", project.OfflineMode);
            projectObject.AddIfNotNull(Helpers.CreateWithChildren<Parameter>(project.Parameters, "Parameters", ReadParameter, x => x.ID,
                filterProvider));
            projectObject.Properties.SetEnum("ProtectionLevel", project.ProtectionLevel);
            projectObject.Properties.Set("VersionBuild", project.VersionBuild);
            projectObject.Properties.Set("VersionComments", project.VersionComments);
            projectObject.Properties.Set("VersionMajor", project.VersionMajor);
            projectObject.Properties.Set("VersionMinor", project.VersionMinor);

            var existingVariables = variables.ToList();

            var packagesProject = new CarbonObject("Packages", typeof(PackageCollection));
            projectObject.Add(packagesProject);

            this._currentParentPackagesRead = 0;
            // The progress counters are reset for each project to its own package count. The
            // template counters are left unchanged.
            this._currentParentPackagesCount = project.PackageItems.Count;
            foreach (PackageItem packageItem in project.PackageItems.Cast<PackageItem>())
            {
                if (filterProvider is SsisBrowseSkeletonFilterProvider)
                {
                    var packageItemObject = CreatePackageObject(GetPackageName(packageItem.StreamName));
                    var fullPath = getFullPath(packageItem.StreamName);
                    packageItemObject.Properties.Set(FullPathPropertyName, fullPath);
                    // Even in a skeleton read, the designer file of each project package is
                    // registered so that templates can be resolved later.
                    this.AssociatePackageWithDesigner(fullPath, packageItem.Package);
                    packagesProject.Add(packageItemObject);
                }
                else
                {
                    // Packages in a project load lazily and are loaded on demand before reading.
                    // Each is disposed once it has been read.
                    if (packageItem.State != PackageItemState.Loaded)
                    {
                        packageItem.LoadPackage(null);
                    }

                    using (var package = packageItem.Package)
                    {
                        if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(Package).FullName, GetPackageName(packageItem.StreamName), packagesProject))
                        {
                            this.AddPackageItemAndUpdateProgress(package, existingVariables, currentMessageNode, packagesProject, filterProvider, GetPackageName(packageItem.StreamName));
                        }
                    }
                }
            }
        }

        private static ICarbonObject ReadParameter(Parameter parameter)
        {
            var child = new CarbonObject(parameter.Name, parameter.GetType());
            child.Properties.Set("CreationName", parameter.CreationName);
            child.Properties.Set("DataType", parameter.DataType);
            child.Properties.Set("Description", parameter.Description);
            child.Properties.Set("ID", parameter.ID);
            child.Properties.Set("IncludeInDebugDump", parameter.IncludeInDebugDump);
            child.Properties.Set("Name", parameter.Name);
            child.Properties.Set("Required", parameter.Required);
            child.Properties.Set("Sensitive", parameter.Sensitive);
            // A sensitive value is never copied and is stored as empty. Values that throw when
            // read are also stored as empty instead of failing the parameter.
            if (parameter.Sensitive)
            {
                child.Properties.Set("Value", string.Empty);
            }
            else
            {
                try
                {
                    child.Properties.Set("Value", parameter.Value?.ToString() ?? string.Empty);
                }
                catch (ArgumentException)
                {
                    child.Properties.Set("Value", string.Empty);
                }
                catch (DtsTaskException)
                {
                    child.Properties.Set("Value", string.Empty);
                }
            }

            return child;
        }

        private void ResetPackageCount(FileSystemObject fileSystemObject)
        {
            this._currentParentPackagesRead = 0;
            // Only children that are packages or files and count as packages are included, so the
            // "n of m" progress text matches the children that AddChild will actually read.
            this._currentParentPackagesCount = fileSystemObject.Children.Count(x => (x.SsisLocationType == FileSystemObjectType.File || x.SsisLocationType == FileSystemObjectType.File) && SsisSourceProviderBase.IsPackage(x));
        }

        private void ResetExecutableTemplateCount(FileSystemObject fileSystemObject)
        {
            this._currentExecutableTemplatesRead = 0;
            this._currentExecutableTemplatesCount = fileSystemObject.Children.Count(x => (x.SsisLocationType == FileSystemObjectType.File || x.SsisLocationType == FileSystemObjectType.File) && SsisSourceProviderBase.IsExecutableTemplate(x));
        }

        protected override ICarbonObjectRoot ReadObjectsInternal(IFilterProvider preFilterProvider,
            IReferenceResolver referenceResolver)
        {
            return this.ReadObjectsInternal(preFilterProvider, referenceResolver, this.RootMessageNode);
        }

        /// <summary>
        /// Reads every object to read under one root (versions and protection levels assigned first), then
        /// finishes the tree: a single top-level object becomes the root itself and the filter is applied.
        /// </summary>
        private ICarbonObjectRoot ReadObjectsInternal(IFilterProvider preFilterProvider, IReferenceResolver referenceResolver, ActivityMessageNode rootMessageNode)
        {
            this._rootMessageNode = rootMessageNode;

            var sourceProvider = new SsisSourceProvider(_packageHelper);
            var root = new CarbonObjectRoot(Strings.SsisReader_Objects_Label, typeof(Package), ProviderUniqueId);
            this._objectsToRead.Each(x =>
            {
                sourceProvider.AssignSqlServerVersion(x, true);
                x.IsSqlServerVersionKnown = (int)x.SqlServerVersion >= (int)SqlServerVersion.Sql2000;
                this.ProcessRootItem(x, root, preFilterProvider);
            });

            return this.TransformResult(preFilterProvider, root);
        }

        public ISet<string> GetReadableFileSystemObjects(IFilterProvider preFilterProvider, IList<FileSystemObject> fileSystemObjects)
        {
            // The skeleton read changes the filter, the list of objects and the transform flag on
            // this instance. The finally block puts all of them back, even when the read throws.
            var originalRootMessageNode = this._rootMessageNode;
            var originalPreFilterProvider = this.GetFilterProvider();
            var originalSkipFinalTransform = this._skipFinalTransform;
            var originalObjectsToRead = this._objectsToRead;
            try
            {
                this.SetFilterProvider(new SsisBrowseSkeletonFilterProvider(Enumerable.Empty<string>()));
                this._skipFinalTransform = true;
                this._objectsToRead = fileSystemObjects.ToList();

                var rootObject = this.ReadObjectsInternal(this.GetFilterProvider(), new ReferenceResolver(), null);

                if (preFilterProvider != null)
                {
                    // Transformer expects Carbon.Virtual.Ssis.Solution and Carbon.Virtual.Ssis.Project to be siblings.
                    // However with the skinned read, Carbon.Virtual.Ssis.Project will be a sibling of Carbon.Virtual.Ssis.Solution
                    // We are ok with this since we are trying to get file path anyway
                    TreeTransformer.Transform(rootObject, preFilterProvider);
                }

                // The result is the distinct set of full paths that remain after filtering.
                return new HashSet<string>(rootObject.GetAllDescendents().Where(x => x.Properties.HasProperty(FullPathPropertyName))
                    .Select(x => x.Properties.GetString(FullPathPropertyName)));
            }
            finally
            {
                // Restore original settings
                this._objectsToRead = originalObjectsToRead;
                this.SetFilterProvider(originalPreFilterProvider);
                this._skipFinalTransform = originalSkipFinalTransform;
                this._rootMessageNode = originalRootMessageNode;
            }
        }

        private ICarbonObjectRoot TransformResult(IFilterProvider preFilterProvider, ICarbonObjectRoot rootObject)
        {
            // Change withRoot = true to false
            if (rootObject.Count == 1)
            {
                rootObject = CarbonReader.ConvertTree(CarbonWriter.ConvertTree(rootObject.First()));
            }
            // Transformer expects Carbon.Virtual.Ssis.Solution and Carbon.Virtual.Ssis.Project to be siblings.
            // However with the skinned read, Carbon.Virtual.Ssis.Project will be a sibling of Carbon.Virtual.Ssis.Solution
            // We are ok with this since we are trying to get file path anyway
            if (preFilterProvider != null && !this._skipFinalTransform)
            {
                TreeTransformer.Transform(rootObject, preFilterProvider);
            }

            return rootObject;
        }

        private void ProcessRootItem(FileSystemObject fileSystemObject, ICarbonObject rootObject, IFilterProvider preFilterProvider)
        {
            var variables = new HashSet<string>();
            // Passwords collected from the descendants that require them are pushed down to every
            // descendant with the same full path. They also stay in the instance-wide lookup for
            // later roots.
            fileSystemObject.DescendantsRequiringPasswords.Each(x => this._passwordLookup[x.FullPath] = x.Password);
            fileSystemObject.GetAllDescendants().Each(descendent =>
            {
                string password;
                if (this._passwordLookup.TryGetValue(descendent.FullPath, out password))
                {
                    descendent.Password = password;
                }
            });

            if (SsisSourceProviderBase.IsExecutableTemplate(fileSystemObject))
            {
                this.AddTemplateChild(fileSystemObject, rootObject, variables, this._rootMessageNode, preFilterProvider);
            }
            else
            {
                this.AddChild(fileSystemObject, rootObject, variables, this._rootMessageNode, preFilterProvider);
            }
        }

        private ICarbonObject AddItemAndUpdateProgress(Package package, IEnumerable<string> variables,
            ActivityMessageNode currentMessageNode, ICollection<ICarbonObject> parent, IFilterProvider filterProvider, string name, bool isPackage)
        {
            if (isPackage)
            {
                this._packagesRead += 1;
                this._currentParentPackagesRead += 1;
                currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture,
                    SqlStrings.SsisReader_Reading_package___0_____1__of__2_____, name, this._currentParentPackagesRead,
                    this._currentParentPackagesCount), StatusMessageType.Progress);
            }
            else
            {
                this._executableTemplatesRead += 1;
                this._currentExecutableTemplatesRead += 1;
                currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture,
                    SqlStrings.SsisReader_Reading_template___0_____1__of__2_____, name, this._currentExecutableTemplatesRead,
                    this._currentExecutableTemplatesCount), StatusMessageType.Progress);
            }

            var packageObject = CreatePackageObject(name);
            parent.Add(packageObject);
            // The dummy type and name let the filter decide whether package content is wanted at
            // all for this object.
            if (filterProvider == null || filterProvider.ShouldIncludeObject("DummyType", "DummyName", packageObject))
            {
                ReadPackageContent(package, variables, packageObject, filterProvider);
            }

            // Overall progress is a percentage, for example 3 packages read out of 12 gives 25. It
            // is skipped when the total is zero, which avoids a division by zero.
            if (this._packageCount > 0)
            {
                this.OnProgressUpdated(this._packagesRead * 100 / this._packageCount);
            }

            // When a designer file is registered and still on disk, it is loaded as a package and
            // its replacement tasks are listed as template references with their connections.
            if (!PackageDesigners.ContainsKey(package.ID))
            {
                return packageObject;
            }

            if (!File.Exists(PackageDesigners.FirstOrDefault(x => x.Key == package.ID).Value.FullPath))
            {
                return packageObject;
            }

            var templateReferences = new CarbonObject("TemplateReferences", "Carbon.Virtual.Ssis.ExecutableTemplates.ReferenceCollection");
            packageObject.Add(templateReferences);
            var replacementTasks = ObjectPathResolver.FindObjectsByPath(
                ReadPackage(ReadLockedContent(PackageDesigners.FirstOrDefault(x => x.Key == package.ID).Value), filterProvider),
                "//[@CreationName == \"SSIS.ReplacementTask\"]").ToList();

            templateReferences.Properties.Set("Count", replacementTasks.Count);
            foreach (var replacementTask in replacementTasks)
            {
                var reference = new CarbonObject(replacementTask.ObjectName, "Carbon.Virtual.Ssis.ExecutableTemplates.Reference");
                reference.Properties.Set("ID", replacementTask.Properties.GetString("ID"));
                reference.Properties.Set("RefId", replacementTask.Properties.GetString("RefId"));
                reference.Properties.Set("VersionGUID",
                    replacementTask.GetObjectByPath("InstanceData").Properties.GetString("VersionGUID"));
                var connections = replacementTask.GetObjectByPath("InstanceData/Connections");
                reference.Add(connections);
                templateReferences.Add(reference);
            }

            return packageObject;
        }

        private ICarbonObject AddPackageItemAndUpdateProgress(Package package, IEnumerable<string> variables, ActivityMessageNode currentMessageNode,
            ICollection<ICarbonObject> parent, IFilterProvider filterProvider, string name)
        {
            return this.AddItemAndUpdateProgress(package, variables, currentMessageNode, parent, filterProvider,  name, true);
        }
        
        private ICarbonObject AddExecutableTemplateAndUpdateProgress(Package package, IEnumerable<string> variables, ActivityMessageNode currentMessageNode,
            ICollection<ICarbonObject> parent, IFilterProvider filterProvider, string name)
        {
            return this.AddItemAndUpdateProgress(package, variables, currentMessageNode, parent, filterProvider, name, false);
        }

        public static ICarbonObjectRoot ReadPackage(Package package, IFilterProvider filterProvider)
        {
            if (package == null)
            {
                throw new ArgumentNullException(nameof(package));
            }

            var packageObject = new CarbonObjectRoot(package.Name, typeof(Package), ProviderUniqueId);
            IEnumerable<string> variables = new List<string>();
            ReadPackageContent(package, variables, packageObject, filterProvider);
            TreeTransformer.Transform(packageObject, filterProvider);

            return packageObject;
        }

        private static Package ReadLockedContent(FileSystemObject fileSystemObject)
        {
            lock (LockObject)
            {
                return PackageLoader.LoadPackage(fileSystemObject, 0);
            }
        }

        private static void GenerateImage(IDTSSequence sequence, string layoutXml, [Localizable(false)] string nodeBaseName,
            Func<XElement, bool> itemPicker, Action<string> setProperty, SsisReaderContext context, IList<string> annotations)
        {
            var items = new List<SsisItem>();
            var taskLookup = new Dictionary<Guid, SsisItem>();
            PackageItemTraverser.Traverse(sequence, items, taskLookup, PackageLoader.ApplicationInstance);
            // The traversal runs before this check, but without layout XML nothing is rendered and
            // no data-flow information is stored.
            if (string.IsNullOrEmpty(layoutXml))
            {
                // No layout xml
                return;
            }

            SsisPackageParser.ApplyControlAndDataFlowLayout(layoutXml, taskLookup, items, nodeBaseName, itemPicker, annotations);

            RenderImage(setProperty, context, items);

            StoreDataFlowInfo(context, taskLookup);
        }

        private static void RenderImage(Action<string> setProperty, SsisReaderContext context, IList<SsisItem> items)
        {
            // A diagram is drawn only when every item has layout information. Otherwise no image
            // property is set.
            if (items.All(x => x.HasLayoutInfo))
            {
                using (var image = context.Renderer.Render(items))
                {
                    // Rendered diagrams are limited to 2000x2000, stored as PNG, then compressed
                    // and Base64-encoded.
                    var finalImage = ImageHelper.LimitTo(image, new Size(2000, 2000));
                    using (var memoryStream = new MemoryStream())
                    {
                        finalImage.Save(memoryStream, ImageFormat.Png);
                        setProperty(ArrayCompression.CompressToBase64String(memoryStream.ToArray()));
                    }
                }
            }
        }

        private static void StoreDataFlowInfo(SsisReaderContext context, Dictionary<Guid, SsisItem> taskLookup)
        {
            // Only data flows that contain items get an image or annotations, and the results are
            // keyed by the data flow's ID.
            foreach (var dataFlow in taskLookup.Values.OfType<SsisDataFlowTask>().Where(dataFlow => dataFlow.Items.Any()))
            {
                if (context.DataFlowImages != null)
                {
                    if (dataFlow.Items.All(x => x.HasLayoutInfo))
                    {
                        using (var image = context.Renderer.Render(dataFlow.Items))
                        {
                            var finalImage = ImageHelper.LimitTo(image, new Size(2000, 2000));
                            using (var memoryStream = new MemoryStream())
                            {
                                finalImage.Save(memoryStream, ImageFormat.Png);
                                context.DataFlowImages[dataFlow.Id] = ArrayCompression.CompressToBase64String(memoryStream.ToArray());
                            }
                        }
                    }
                }

                if (context.DataFlowAnnotations != null && dataFlow.Annotations != null)
                {
                    context.DataFlowAnnotations[dataFlow.Id] = dataFlow.Annotations;
                }
            }
        }

        #region Create Object Methods

        private static ICarbonObject CreatePackageObject(string name)
        {
            // A null name produces no object.
            return name == null ? null : new CarbonObject(name, typeof(Package));
        }

        private static void ReadPackageContent(Package package, IEnumerable<string> existingVariables,
            ICarbonObject packageObject, IFilterProvider filterProvider)
        {
            var context = new SsisReaderContext(package);
            var packageAnnotations = new List<string>();
            if (filterProvider == null || filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Diagram"))
            {
                // The package-level diagram takes every layout node (the picker always returns
                // true), while event handler diagrams narrow the nodes by design-time name. Both
                // read the same DesignTimeProperties of the owning package.
                GenerateImage(package, package.DesignTimeProperties, "Package", _ => true,
                              value => packageObject.Properties.Set("ControlFlowDiagram", value),
                              context, packageAnnotations);

                ApplyAnnotations(packageObject, packageAnnotations);
            }

            // Each nested scope copies the variable IDs seen so far into a new set. A variable
            // declared on an outer container is listed only once, at the highest level where it is
            // read, and sibling containers do not hide each other's variables.
            var localVariables = new HashSet<string>(existingVariables);

            // Reading package object properties
            Helpers.GetProperties(packageObject.Properties, package);

            // Adding events provider children
            AddEventsProviderChildren(packageObject, package, localVariables, context, filterProvider);

            // Adding I DTS sequence children
            AddIDTSSequenceChildren(packageObject, package, localVariables, context, filterProvider);

            // Reading design-time properties

            Helpers.LoadDesignTimeProperties(packageObject);

            packageObject.AddIfNotNull(Converters.X509Certificate(package.CertificateObject));

            if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(Configurations).FullName))
            {
                packageObject.AddIfNotNull(Helpers.CreateWithChildren<Configuration>(package.Configurations, "Configurations",
                    Converters.Configuration, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            }

            if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(Parameters).FullName))
            {
                packageObject.AddIfNotNull(Helpers.CreateWithChildren<Parameter>(package.Parameters, "Parameters",
                    ReadParameter, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            }

            if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(Connections).FullName))
            {
                packageObject.AddIfNotNull(Helpers.CreateWithChildren<ConnectionManager>(package.Connections, "Connections",
                    x => CreateObject(x, localVariables, context, filterProvider), x => x.ID.ToString(CultureInfo.InvariantCulture),
                    filterProvider));
            }

            if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(ExtendedProperties).FullName))
            {
                packageObject.AddIfNotNull(Helpers.CreateWithChildren<ExtendedProperty>(package.ExtendedProperties, "ExtendedProperties",
                    Converters.ExtendedProperty, x => x.ID.ToString(CultureInfo.InvariantCulture),
                    filterProvider));
            }

            if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(LogProvider).FullName))
            {
                packageObject.AddIfNotNull(
                    Helpers.CreateWithChildren<LogProvider>(package.LogProviders, "LogProviders", x => CreateObject(x, localVariables, context, filterProvider),
                        x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            }

            if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(PackageUpgradeOptions).FullName))
            {
                packageObject.AddIfNotNull(Converters.PackageUpgradeOptions(package.PackageUpgradeOptions));
            }
        }

        private static void ApplyAnnotations(ICollection<ICarbonObject> targetObject, IList<string> annotations)
        {
            // Applying annotations:
            var diagramAnnotations = new CarbonObject("DiagramAnnotations", "Carbon.Virtual.Ssis.DiagramAnnotationCollection");
            targetObject.Add(diagramAnnotations);
            for (var i = 0; i < annotations.Count; i++)
            {
                // Annotations are numbered from 1 in list order: "Annotation 1", "Annotation 2"
                // and so on. An empty list still adds an empty collection.
                var annotationObject = new CarbonObject("Annotation " + (i + 1), "Carbon.Virtual.Ssis.DiagramAnnotation");
                annotationObject.Properties.Set("Value", annotations[i]);
                diagramAnnotations.Add(annotationObject);
            }
        }

        private static Expressions GetExpressions(IDTSPropertiesProvider propertiesProvider, IFilterProvider filterProvider)
        {
            if (propertiesProvider == null)
            {
                return null;
            }

            // When the filter excludes Expressions, the whole set is dropped and null is returned.
            if (filterProvider != null && !filterProvider.ShouldIncludeObject(typeof(Expressions).FullName))
            {
                // Ignoring the entire set of Expressions.
                return null;
            }

            var result = new Expressions();
            var enumerator = propertiesProvider.Properties.GetEnumerator();
            // An expression entry is recorded only for properties that have a non-null expression.
            while (enumerator.MoveNext())
            {
                var property = enumerator.Current;
                var expression = propertiesProvider.GetExpression(property.Name);
                if (expression != null)
                {
                    result.Add(new PropertyExpression { Expression = expression, Property = property.Name });
                }
            }

            return result;
        }

        private static ICarbonObject GetExecutable(Executable executable, IEnumerable<string> existingVariables,
            SsisReaderContext context, IFilterProvider filterProvider)
        {
            var localVariables = new HashSet<string>(existingVariables);
            // Executables are checked in this order: a loop, then a task host, then a nested
            // package. Any other executable falls back to the generic IDTSName reader, and null is
            // returned when it does not implement that interface either.
            var forEachLoop = executable as ForEachLoop;
            if (forEachLoop != null)
            {
                return GetForEachLoop(forEachLoop, localVariables, context, filterProvider);
            }

            var taskHost = executable as TaskHost;
            if (taskHost != null)
            {
                return GetTaskHost(taskHost, localVariables, context, filterProvider);
            }

            var package = executable as Package;
            if (package != null)
            {
                var packageObject = CreatePackageObject(((DtsContainer)package).Name);
                ReadPackageContent(package, localVariables, packageObject, filterProvider);
                return packageObject;
            }

            var dtsNameObject = executable as IDTSName;
            return dtsNameObject != null ? CreateObject(dtsNameObject, localVariables, context, filterProvider) : null;
        }

        private static void AddIDTSSequenceChildren(ICarbonObject parent, IDTSSequence dtsSequence,
            IEnumerable<string> existingVariables, SsisReaderContext context, IFilterProvider filterProvider)
        {
            var localVariables = new HashSet<string>(existingVariables);
            // Executables get a fresh random GUID as their key on every read, so the keys are
            // unique within the collection but do not stay the same from one read to the next.
            parent.AddIfNotNull(Helpers.CreateWithChildren<Executable>(dtsSequence.Executables, "Executables",
                x => GetExecutable(x, localVariables, context, filterProvider), x => Guid.NewGuid().ToString(),
                filterProvider));

            parent.AddIfNotNull(Helpers.CreateWithChildren<PrecedenceConstraint>(dtsSequence.PrecedenceConstraints, "PrecendenceConstraints",
                Converters.PrecedenceConstraint, x => x.ID.ToString(CultureInfo.InvariantCulture),
                filterProvider));
        }

        private static void AddEventsProviderChildren(ICarbonObject parent, EventsProvider eventsProvider, ISet<string> existingVariables,
            SsisReaderContext context, IFilterProvider filterProvider)
        {
            AddDtsContainerChildren(parent, eventsProvider, existingVariables, filterProvider);

            parent.AddIfNotNull(Helpers.CreateWithChildren<DtsEventHandler>(eventsProvider.EventHandlers, "EventHandlers",
                x => CreateEventHandler(existingVariables, x, context, filterProvider), x => x.ID.ToString(CultureInfo.InvariantCulture),
                filterProvider));
            parent.AddIfNotNull(Helpers.CreateWithChildren<EventInfo>(eventsProvider.EventInfos, "EventInfos", Converters.EventInfo,
                x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));

            // The same rule applies as for containers: when the events provider is also a
            // properties provider, DisableEventHandlers is not set explicitly here.
            if (eventsProvider is IDTSPropertiesProvider)
            {
                return;
            }

            parent.Properties.Set("DisableEventHandlers", eventsProvider.DisableEventHandlers);
        }

        private static ICarbonObject CreateEventHandler(IEnumerable<string> existingVariables, DtsEventHandler eventHandler, SsisReaderContext context, IFilterProvider filterProvider)
        {
            var eventHandlerObject = CreateObject(eventHandler, existingVariables, context, filterProvider);
            var id = eventHandler.ID;
            // The diagram is drawn only when there is a context with an owning package. Without
            // one, for example when the object is built through ReadProject's connection path with
            // a null context, the handler is returned with no image or annotations.
            if (context?.LayoutCache == null || context.OwningPackage == null)
            {
                return eventHandlerObject;
            }

            var annotations = new List<string>();

            // The annotations list is created before this filter check, but it is only used when
            // the diagram is included.
            if (filterProvider != null && !filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Diagram"))
            {
                return eventHandlerObject;
            }

            GenerateImage(eventHandler, context.OwningPackage.DesignTimeProperties, "DtsEventHandler",
                          x => IsCorrectEventHandler(x, id),
                          value => eventHandlerObject.Properties.Set("ControlFlowDiagram", value), context, annotations);

            ApplyAnnotations(eventHandlerObject, annotations);
            return eventHandlerObject;
        }

        private static bool IsCorrectEventHandler(XElement x, string id)
        {
            return string.Equals(x.GetChildAttributeValue("design-time-name"), id, StringComparison.OrdinalIgnoreCase);
        }

        private static void AddDtsContainerChildren(ICarbonObject parent, DtsContainer container, ISet<string> existingVariables, IFilterProvider filterProvider)
        {
            var propertiesProvider = container as IDTSPropertiesProvider;
            parent.AddIfNotNull(Helpers.CreateWithChildren<PropertyExpression>(GetExpressions(propertiesProvider, filterProvider), "Expressions",
                Converters.PropertyExpression, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            parent.AddIfNotNull(Converters.LoggingOptions(container.LoggingOptions, filterProvider));
            var variables = new CarbonObject("Variables", typeof(Variables));
            // The variable ID is added to the shared set right after it is read. Later containers
            // that pass through this same set skip it, so a variable inherited from a parent scope
            // is not duplicated under every child. System variables are always left out.
            foreach (var variable in container.Variables.OfType<Variable>().Where(variable => !existingVariables.Contains(variable.ID) && !variable.SystemVariable))
            {
                variables.AddIfNotNull(ReadVariable(variable));
                existingVariables.Add(variable.ID);
            }

            parent.Add(variables);
            parent.AddIfNotNull(Helpers.CreateWithChildren<LogEntryInfo>(container.LogEntryInfos, "LogEntryInfos", Converters.LogEntryInfo,
                x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));

            // Containers that expose IDTSPropertiesProvider return here and skip the explicit
            // execution properties below. They are expected to come through the generic property
            // reading done elsewhere.
            if (propertiesProvider != null)
            {
                return;
            }

            parent.Properties.Set("LocaleID", container.LocaleID);
            parent.Properties.Set("Disable", container.Disable);
            parent.Properties.SetEnum("ForceExecutionResult", container.ForceExecutionResult);
            parent.Properties.Set("ForceExecutionValue", container.ForceExecutionValue);
            // ForcedExecutionValue is stored with its runtime type and its string form because its
            // type varies. ToString is called on the value directly, so a null value would throw
            // at this point.
            parent.Properties.Set(
                new CarbonProperty("ForcedExecutionValue", container.ForcedExecutionValue.GetType(), container.ForcedExecutionValue.ToString()));
            parent.Properties.Set("FailPackageOnFailure", container.FailPackageOnFailure);
            parent.Properties.Set("FailParentOnFailure", container.FailParentOnFailure);
            parent.Properties.Set("MaximumErrorCount", container.MaximumErrorCount);
            parent.Properties.SetEnum("IsolationLevel", container.IsolationLevel);
            parent.Properties.SetEnum("LoggingMode", container.LoggingMode);
            parent.Properties.Set("DelayValidation", container.DelayValidation);
        }

        private static ICarbonObject ReadVariable(Variable variable)
        {
            var child = variable.GetDtsNameObject(x => string.Format(CultureInfo.InvariantCulture, SqlStrings.SsisReader_VariableFormat, x.Namespace, x.Name));
            child.Properties.Set("DataType", (int)variable.DataType);
            // When no Value property was produced, an empty one is added so that every variable
            // has one.
            if (!child.Properties.HasProperty("Value"))
            {
                child.Properties.Set(new CarbonProperty("Value", typeof(object), string.Empty));
            }
            return child;
        }

        private static ICarbonObject CreateObject<T>(T @object, IEnumerable<string> existingVariables,
            SsisReaderContext context, IFilterProvider filterProvider) where T : class, IDTSName
        {
            var child = @object.GetDtsNameObject();
            var localVariables = new HashSet<string>(existingVariables);
            if (child == null)
            {
                return null;
            }

            // Events providers get the full set of children, which already includes the container
            // children. Plain containers get only the container children, so nothing is added
            // twice.
            var provider = @object as EventsProvider;
            if (provider != null)
            {
                AddEventsProviderChildren(child, provider, localVariables, context, filterProvider);
            }
            else
            {
                var dtsContainer = @object as DtsContainer;
                if (dtsContainer != null)
                {
                    AddDtsContainerChildren(child, dtsContainer, localVariables, filterProvider);
                }
            }

            var dtsSequence = @object as IDTSSequence;
            if (dtsSequence != null)
            {
                AddIDTSSequenceChildren(child, dtsSequence, localVariables, context, filterProvider);
            }

            var logProvider = @object as LogProvider;
            if (logProvider != null)
            {
                child.AddIfNotNull(Helpers.CreateWithChildren<PropertyExpression>(GetExpressions(logProvider, filterProvider), "Expressions",
                    Converters.PropertyExpression, x => x.ID.ToString(CultureInfo.InvariantCulture),
                    filterProvider));
            }
            else
            {
                var connectionManager = @object as ConnectionManager;
                if (connectionManager != null)
                {
                    child.AddIfNotNull(Helpers.CreateWithChildren<PropertyExpression>(GetExpressions(connectionManager, filterProvider), "Expressions",
                        Converters.PropertyExpression, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
                }
            }

            var forEachEnumeratorHost = @object as ForEachEnumeratorHost;
            if (forEachEnumeratorHost != null)
            {
                child.AddIfNotNull(Helpers.CreateWithChildren<PropertyExpression>(GetExpressions(forEachEnumeratorHost, filterProvider), "Expressions",
                    Converters.PropertyExpression, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            }

            return child;
        }

        private static ICarbonObject GetForEachLoop(ForEachLoop forEachLoop, IEnumerable<string> existingVariables,
            SsisReader.SsisReaderContext context, IFilterProvider filterProvider)
        {
            var localVariables = new HashSet<string>(existingVariables);
            var forEachLoopObject = CreateObject(forEachLoop, localVariables, context, filterProvider);
            forEachLoopObject.AddIfNotNull(CreateObject(forEachLoop.ForEachEnumerator, localVariables, context, filterProvider));
            forEachLoopObject.AddIfNotNull(Helpers.CreateWithChildren<ForEachVariableMapping>(forEachLoop.VariableMappings, "VariableMappings",
                Converters.ForEachVariableMapping, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));

            return forEachLoopObject;
        }

        private static ICarbonObject GetTaskHost(TaskHost taskHost, IEnumerable<string> existingVariables,
            SsisReader.SsisReaderContext context, IFilterProvider filterProvider)
        {
            var localVariables = new HashSet<string>(existingVariables);
            var taskHostObject = CreateObject(taskHost, localVariables, context, filterProvider);

            Guid id;
            // Data-flow images and annotations are keyed by GUID. A task host whose ID is not a
            // valid GUID, or a read with no context, just gets no DataFlowDiagram property.
            if (context != null && Guid.TryParse(taskHost.ID, out id))
            {
                string image;
                if (context.DataFlowImages != null && context.DataFlowImages.TryGetValue(id, out image))
                {
                    taskHostObject.Properties.Set("DataFlowDiagram", image);
                }

                IList<string> taskAnnotations;
                if (context.DataFlowAnnotations != null && context.DataFlowAnnotations.TryGetValue(id, out taskAnnotations))
                {
                    ApplyAnnotations(taskHostObject, taskAnnotations);
                }
            }

            taskHostObject.AddIfNotNull(taskHost.ExecValueVariable.GetDtsNameObject());
            ProcessInnerObject(taskHost, taskHostObject, filterProvider);

            return taskHostObject;
        }

        private static void ProcessInnerObject(TaskHost taskHost, ICollection<ICarbonObject> taskHostObject, IFilterProvider filterProvider)
        {
            // A data-flow task is read through the pipeline API and returns early. Every other
            // inner task is serialized to XML and handed to a converter chosen by the namespace of
            // its element.
            var dataFlow = taskHost.InnerObject as MainPipe;
            if (dataFlow != null)
            {
                var dataFlowObject = GetDataFlow(dataFlow, filterProvider);
                if (dataFlowObject != null)
                {
                    taskHostObject.Add(dataFlowObject);
                }
                return;
            }

            if (filterProvider != null && !filterProvider.ShouldIncludeObject(typeof(XElement).FullName))
            {
                return;
            }

            var document = new XmlDocument();
            XElement unknownTaskHostDocument = null;
            // A DtsException during SaveToXML is swallowed. The document stays null, no inner
            // object is added, and reading the rest of the package carries on.
            try
            {
                taskHost.SaveToXML(ref document, null, new DefaultEvents());
                unknownTaskHostDocument = XDocument.Load(document.CreateNavigator().ReadSubtree()).Root;
            }
            catch (DtsException)
            {
            }

            var objectData = unknownTaskHostDocument?.Elements().FirstOrDefault(x => x.Name.LocalName == "ObjectData");
            var taskElement = objectData?.Elements().FirstOrDefault();
            var taskObject = taskElement == null
                ? null
                : InnerObjectConverters.GetConverter(taskElement.Name.NamespaceName)(taskElement);

            // The check is on taskElement rather than taskObject, so whatever the converter
            // returns, including null, is added whenever an element was found.
            if (taskElement != null)
            {
                taskHostObject.Add(taskObject);
            }
        }

        private static ICarbonObject GetDataFlow(IDTSPipeline100 dataFlow, IFilterProvider filterProvider)
        {
            if (filterProvider != null && !filterProvider.ShouldIncludeObject(typeof(MainPipe).FullName))
            {
                return null;
            }

            var dataFlowObject = new CarbonObject("DataFlow", typeof(MainPipe));
            dataFlowObject.Add(Helpers.CreateWithChildren(dataFlow.ComponentMetaDataCollection, "Components",
                (IDTSComponentMetaData100 x) => DataFlowConverters.Component(x, filterProvider),
                x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            dataFlowObject.Add(Helpers.CreateWithChildren<IDTSPath100>(dataFlow.PathCollection, "Paths", DataFlowConverters.Path,
                x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));

            var properties = dataFlowObject.Properties;
            properties.Set("AutoGenerateIDForNewObjects", dataFlow.AutoGenerateIDForNewObjects);
            properties.Set("BLOBTempStoragePath", dataFlow.BLOBTempStoragePath);
            properties.Set("BufferTempStoragePath", dataFlow.BufferTempStoragePath);
            properties.Set("DefaultBufferMaxRows", dataFlow.DefaultBufferMaxRows);
            properties.Set("DefaultBufferSize", dataFlow.DefaultBufferSize);
            properties.Set("EngineThreads", dataFlow.EngineThreads);
            properties.Set("RunInOptimizedMode", dataFlow.RunInOptimizedMode);
            return dataFlowObject;
        }
        #endregion Create Object Methods
        #endregion Methods

        #region SsisReaderContext

        /// <summary>
        /// This holds the per-package state for one read: the renderer, the owning package, and the
        /// data-flow images and annotations keyed by task GUID.
        /// </summary>
        private class SsisReaderContext
        {
            #region Constructors

            public SsisReaderContext(Package owningPackage)
            {
                this.Renderer = new Ssis2012PackageRenderer();
                this.OwningPackage = owningPackage;
                this.DataFlowImages = new Dictionary<Guid, string>();
                this.DataFlowAnnotations = new Dictionary<Guid, IList<string>>();
                this.LayoutCache = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            }

            #endregion Constructors

            #region Properties

            public IDictionary<Guid, IList<string>> DataFlowAnnotations { get; }

            public IDictionary<Guid, string> DataFlowImages { get; }

            public IDictionary<string, string> LayoutCache { get; }

            public IPackageRenderer Renderer { get; }

            public Package OwningPackage { get; }

            #endregion Properties
        }

        #endregion SsisReaderContext
    }
}
