using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml;
using System.Xml.Linq;
using App;
using log4net;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Management.IntegrationServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Providers.Ssis.Interfaces;
using GarbeNix.Common.Providers.Ssis2012.Parser;
using GarbeNix.Common.Sql.Models;
using GarbeNix.Common.Wrappers;
using GarbeNix.Common.Providers.Ssis;
using GarbeNix.UI.Activities;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Sql.Properties;
using PackageCrypto;
using GarbeNix.Common.Providers.Ssis2017;

namespace GarbeNix.Common.Providers.Ssis2012
{
    [Localizable(false)]
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling",
        Justification = "Blame the SSIS guys.")]
    public partial class SsisReader : ObjectReaderBase, ISsisReader
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(SsisReader).FullName);
        /// <summary>
        /// SQL Server versions this reader accepts. Folder and instance children are read only when
        /// their version is in this array or is Unknown; instances also accept
        /// UnknownDueToPasswordEncryption.
        /// </summary>
        private static readonly SqlServerVersion[] Version = new[] { SqlServerVersion.Sql2012 };

        /// <summary>
        /// Static lock taken by LoadPackageWrapper, so package loads from every SsisReader instance
        /// run one at a time.
        /// </summary>
        private static readonly object SyncLock = new object();

        /// <summary>
        /// Maps package ids to their designer properties files.
        /// </summary>
        private static readonly Dictionary<string, FileSystemObject> PackageDesigners = new Dictionary<string, FileSystemObject>();

        /// <summary>
        /// Root nodes to read. GetReadableFileSystemObjects swaps in its own list for the length of
        /// a browse pass and restores this one in its finally block.
        /// </summary>
        private List<FileSystemObject> _objectsToRead;
        /// <summary>
        /// Maps a node's full path to its password, ignoring case. ProcessRootItem fills it and
        /// copies it onto matching descendants; AssociatePackageWithDesigner reuses it for designer
        /// files. Entries stay for the reader's lifetime, so a later root with the same path picks
        /// up the same password.
        /// </summary>
        private readonly Dictionary<string, string> _passwordLookup = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Static field, so the helper passed to the most recently constructed reader is the one
        /// every instance sees.
        /// </summary>
        private static IPackageHelper _packageHelper;

        /// <summary>
        /// Denominator for overall progress. ReadPackage reports a percentage only while this is
        /// greater than zero.
        /// </summary>
        private int _packageCount;
        /// <summary>
        /// Running count of packages read across the whole pass. Templates are counted separately
        /// and never raise this value.
        /// </summary>
        private int _packagesRead;
        private int _executableTemplatesRead;

        /// <summary>
        /// Progress numerator shown as "n of m" in package messages. It is reset to zero whenever a
        /// new container begins, by ResetPackageCount or by ReadProject.
        /// </summary>
        private int _currentParentPackagesRead;
        private int _currentExecutableTemplatesRead;
        /// <summary>
        /// Denominator shown in template progress messages. It pairs with the numerator on the line
        /// above it.
        /// </summary>
        private int _currentExecutableTemplatesCount;
        /// <summary>
        /// Denominator of the package "n of m" message. ResetPackageCount sets it to the number of
        /// package files directly under a container; ReadProject sets it to the project's package
        /// item count.
        /// </summary>
        private int _currentParentPackagesCount;

        #region Temporary Package Properties

        /// <summary>
        /// Property placed only on browse-mode placeholder package objects. It holds the package's
        /// full path, which GetReadableFileSystemObjects collects from the finished tree.
        /// </summary>
        private const string PackageItemKeyPropertyName = "$$ReaderInternal_FullPath$$";

        #endregion Temporary Package Properties

        /// <summary>
        /// Message node that ProcessRootItem reports each root under. GetReadableFileSystemObjects
        /// saves it and restores it afterwards.
        /// </summary>
        private ActivityMessageNode _rootMessageNode;

        /// <summary>
        /// When true, FinalizeObjects skips the filter transform. Only GetReadableFileSystemObjects
        /// sets it, because it applies its own pre-filter to the unfiltered tree.
        /// </summary>
        private bool _skipFinalTransform;

        public SsisReader(IEnumerable<FileSystemObject> objectsToRead, IFilterProvider filterProvider, IPackageHelper packageHelper)
            : base(filterProvider, new DummyReferenceResolver())
        {
            // Copies the caller's sequence into a new list, so later changes to that sequence do
            // not change what is read.
            _objectsToRead = new List<FileSystemObject>(objectsToRead);
            _packageHelper = packageHelper;
        }

        /// <summary>
        /// Identifier stamped onto the root that the public static ReadPackage creates.
        /// </summary>
        private static Guid ProviderUniqueId { get { return Ssis2012CarbonProviderEntry.UniqueId; } }

        private void AddChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables,
            ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            // Reads the node as a package, so ReadPackage advances the package counters rather
            // than the template counters.
            AddChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider, true);
        }

        private void AddTemplateChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables,
            ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            // Reads the node as an executable template, so ReadPackage advances the template
            // counters and posts the template progress message.
            AddChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider, false);
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "External exception types unknown.")]
        private void AddChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables,
            ActivityMessageNode currentMessageNode, IFilterProvider filterProvider, bool isPackage)
        {
            // The outer catch adds any failure from a branch to the message node. One bad node
            // therefore becomes a message and its siblings are still read.
            try
            {
                // Location types not listed in this switch are ignored without a message.
                switch (fileSystemObject.SsisLocationType)
                {
                    case FileSystemObjectType.File:
                        Log.InfoFormat("Adding file child '{0}'", fileSystemObject.FullPath);

                        // A compiled project file is opened as a whole project by
                        // AddCompiledProjectChild rather than loaded as a single package.
                        if (fileSystemObject.Location == PackageLocation.CompiledProject)
                        {
                            AddCompiledProjectChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                            break;
                        }

                        // A node with no password of its own may still be protected by one. The
                        // next lines work out whether such a package must be skipped. Browse mode
                        // never skips, because it does not load packages.
                        var mustUseProjectPassword = string.IsNullOrEmpty(fileSystemObject.Password);
                        var forCatalog = filterProvider is SsisBrowseSkeletonFilterProvider;
                        var mustUsePackagePassword = false;
                        if (!forCatalog && mustUseProjectPassword)
                        {
                            var foreFileStorageOrFile = fileSystemObject.Location == PackageLocation.SqlServer ||
                                                        fileSystemObject.Location == PackageLocation.SqlPackageStore;
                            // Here && binds tighter than ||. EncryptAllWithPassword always needs
                            // the password; EncryptSensitiveWithPassword needs it only for the
                            // SqlServer and SqlPackageStore locations. For example, a file-system
                            // package with EncryptSensitiveWithPassword and no password is read,
                            // while the same package in a package store is skipped.
                            mustUsePackagePassword = (fileSystemObject.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptAllWithPassword ||
                                                     fileSystemObject.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptSensitiveWithPassword && foreFileStorageOrFile);
                        }

                        // Only packages and executable templates are read. A package that needs a
                        // password it lacks is skipped here without any message.
                        if (!mustUsePackagePassword &&
                            SsisSourceProviderBase.IsPackageOrExecutableTemplate(fileSystemObject))
                        {
                            try
                            {
                                // The filter sees the name without its ".dtsx" suffix, the same
                                // name later given to the package object.
                                if (filterProvider == null ||
                                    filterProvider.ShouldIncludeObject(typeof(Package).FullName, GetObjectName(fileSystemObject.Name), parent))
                                {
                                    // Browse mode adds an empty placeholder tagged with the full
                                    // path and does not load the package at all.
                                    if (forCatalog)
                                    {
                                        var packageCarbonObject = Create(GetObjectName(fileSystemObject.Name));
                                        packageCarbonObject.Properties.Set(PackageItemKeyPropertyName, fileSystemObject.FullPath);
                                        parent.Add(packageCarbonObject);
                                    }
                                    else
                                    {
                                        // The package is loaded under the shared lock and disposed
                                        // after reading. The designer must be associated first,
                                        // because ReadPackage looks it up by this package's ID.
                                        using (var package = LoadPackageWrapper(fileSystemObject))
                                        {
                                            AssociatePackageWithDesigner(fileSystemObject.FullPath, package);

                                            // The isPackage flag from the calling overload chooses
                                            // between package and template counting. Both paths
                                            // add the new object to parent.
                                            ICarbonObject packageObject = isPackage ?
                                                ReadPackage(
                                                    package,
                                                    variables,
                                                    currentMessageNode,
                                                    parent,
                                                    filterProvider,
                                                    GetObjectName(fileSystemObject.Name)) :
                                                ReadExecutableTemplate(
                                                    package,
                                                    variables,
                                                    currentMessageNode,
                                                    parent,
                                                    filterProvider,
                                                    GetObjectName(fileSystemObject.Name));

                                            // The location is set only when reading has not
                                            // already done so. For example, a FileSystem package
                                            // at C:\p\a.dtsx gets "file:C:\p\a.dtsx" and an
                                            // SsisServer package gets a "sql:" prefix; locations
                                            // not listed here get no property.
                                            if (!packageObject.Properties.HasProperty("PackageLocation"))
                                            {
                                                switch (fileSystemObject.Location)
                                                {
                                                    case PackageLocation.Unknown:
                                                    case PackageLocation.FileSystem:
                                                    case PackageLocation.SsisProject:
                                                        packageObject.Properties.Set("PackageLocation", "file:" + fileSystemObject.FullPath);
                                                        break;

                                                    case PackageLocation.SqlServer:
                                                    case PackageLocation.SqlPackageStore:
                                                    case PackageLocation.SsisServer:
                                                        packageObject.Properties.Set("PackageLocation", "sql:" + fileSystemObject.FullPath);
                                                        break;
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                            catch (OutOfMemoryException)
                            {
                                throw;
                            }
                            catch (ThreadAbortException)
                            {
                                throw;
                            }
                            catch (DtsException dtsException)
                            {
                                // This one DTS error code is reported with the localized
                                // incorrect-password message. Every other DtsException is added as
                                // the exception itself.
                                if (dtsException.ErrorCode == -1073659849)
                                {
                                    currentMessageNode.Add(
                                        Strings.SsisReader_The_package_could_not_be_loaded_because_the_package_password_was_incorrect_,
                                        StatusMessageType.Error);
                                }
                                else
                                {
                                    currentMessageNode.Add(dtsException);
                                }
                            }
                            catch (Exception ex)
                            {
                                currentMessageNode.Add(ex);
                            }
                        }
                        // Reached also when the node was skipped above or rejected by the filter;
                        // nothing is added to parent in those cases.
                        break;

                    case FileSystemObjectType.SqlServerInstance:
                        Log.InfoFormat("Adding sql server instance child '{0}'", fileSystemObject.FullPath);

                        AddSqlServerInstanceChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;

                    case FileSystemObjectType.Folder:
                        Log.InfoFormat("Adding folder child '{0}'", fileSystemObject.FullPath);

                        AddFolderChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;

                    case FileSystemObjectType.SsisCatalog:
                        Log.InfoFormat("Adding catalog child '{0}'", fileSystemObject.FullPath);

                        AddCatalogChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;

                    case FileSystemObjectType.SsisCatalogFolder:
                        Log.InfoFormat("Adding catalog folder child '{0}'", fileSystemObject.FullPath);

                        AddCatalogFolderChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;

                    case FileSystemObjectType.CatalogProject:
                        Log.InfoFormat("Adding catalog project child '{0}'", fileSystemObject.FullPath);

                        AddCatalogProjectChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;

                    case FileSystemObjectType.SsisProject:
                        Log.InfoFormat("Adding project child '{0}'", fileSystemObject.FullPath);

                        AddProjectChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;

                    case FileSystemObjectType.SsisSolution:
                        Log.InfoFormat("Adding solution child '{0}'", fileSystemObject.FullPath);

                        AddSolutionChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
                        break;
                }
            }
            catch (Exception ex)
            {
                currentMessageNode.Add(ex);
            }
        }

        private void AssociatePackageWithDesigner(string packageFullPath, Package package)
        {
            // The designer file sits beside the package with ".designer" appended to its full
            // name; for example, C:\p\a.dtsx pairs with C:\p\a.dtsx.designer.
            var designerFile = packageFullPath + ".designer";
            if (!File.Exists(designerFile))
            {
                return;
            }

            var designerFileInfo = new FileInfo(designerFile);

            // A new FileSystemObject is built from the designer file's own size and timestamps so
            // that LoadPackageWrapper can later load it like a package.
            var designerFso = new FileSystemObject(designerFileInfo.FullName, designerFileInfo.Name, designerFileInfo.Length,
                FileSystemObjectType.File, designerFileInfo.CreationTime, designerFileInfo.LastWriteTime, false);

            if (_passwordLookup.TryGetValue(packageFullPath, out var dtsxPassword))
            {
                // Set the password from the designer file to that of the dtsx file that it was actually associated with
                designerFso.Password = dtsxPassword;
            }

            // Stored in the static map under the package ID. A later package with the same ID
            // replaces the entry, for this and every other reader instance.
            PackageDesigners[package.ID] = designerFso;
        }

        private static string GetObjectName(string value)
        {
            // Cuts the name at the first ".dtsx", ignoring case. "Load.dtsx" gives "Load" and
            // "A.DTSX.bak" gives "A"; a name without the suffix, or one that starts with it (index
            // 0), is returned unchanged.
            var index = value.IndexOf(".dtsx", StringComparison.OrdinalIgnoreCase);
            if (index < 1)
            {
                return value;
            }

            return value.Substring(0, index);
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope",
            Justification = "Cannot dispose the project source stream otherwise IS complains")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "filterProvider",
            Justification = "Is used in 2012+")]
        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic",
            Justification = "Cannot be static in 2012+")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "variables",
            Justification = "Is used in 2012+")]
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "External exception types unknown.")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "parent",
            Justification = "Is used in 2012+")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "currentMessageNode",
            Justification = "Is used in 2012+")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "fileSystemObject",
            Justification = "Is used in 2012+")]
        private void AddCompiledProjectChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables,
            ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            // Both the real Project type and the virtual project type must pass the filter; if
            // either is rejected, the compiled project is skipped.
            if (filterProvider != null && (!filterProvider.ShouldIncludeObject(typeof(Project).FullName, fileSystemObject.Name, parent) ||
                                           !filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Project", fileSystemObject.Name, parent)))
            {
                return;
            }

            // The status message becomes the parent node for every message posted while this
            // project is read.
            var message = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_project___0_____, fileSystemObject.Name), StatusMessageType.Info);
            // The whole file is read into memory before opening. An empty password is passed as
            // null, so a project without a password opens without one.
            using (var project = Project.OpenProject(
                    new MemoryStream(File.ReadAllBytes(fileSystemObject.FullPath)),
                    Project.AccessMode.Default,
                    string.IsNullOrEmpty(fileSystemObject.Password) ? null : fileSystemObject.Password,
                    null))
            {
                if (!project.OfflineMode)
                {
                    project.OfflineMode = true;
                }

                var carbonObject = new CarbonObject(fileSystemObject.Name, typeof(Project));

                parent.Add(carbonObject);
                carbonObject.Properties.Set("ProjectName", fileSystemObject.Name);
                carbonObject.Properties.Set("FullPath", fileSystemObject.FullPath);

                // Package stream names are resolved against the compiled project's directory. The
                // resulting path is the browse placeholder's key and the path used to look for a
                // designer file.
                ReadProject(carbonObject, variables, message, project, filterProvider, fullPath => Path.Combine(Path.GetDirectoryName(fileSystemObject.FullPath), fullPath));
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "External exception types unknown.")]
        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic",
            Justification = "Cannot be static in 2012+")]
        private void AddProjectChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables,
            ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            if (filterProvider != null && (!filterProvider.ShouldIncludeObject(typeof(Project).FullName, fileSystemObject.Name, parent) ||
                                           !filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Project", fileSystemObject.Name, parent)))
            {
                return;
            }

            // The counters are reset before reading, so package progress messages count from one
            // within this project.
            ResetPackageCount(fileSystemObject);
            ResetExecutableTemplateCount(fileSystemObject);

            var message = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_project___0_____, fileSystemObject.Name), StatusMessageType.Info);
            // Maps each child's full path to its password, so ProjectReader can open individually
            // protected packages.
            var packagePasswords = new Dictionary<string, string>();

            // A later child with the same full path overwrites an earlier one's password in this
            // map.
            fileSystemObject.Children.Each(x => { packagePasswords[x.FullPath] = x.Password; });

            Project project;

            // A CrawlerException propagates to AddChild. Any other failure is logged and leaves
            // project null, which triggers the fallback below.
            try
            {
                project = ProjectReader.Read(fileSystemObject.FullPath, fileSystemObject.Password, packagePasswords, message);
            }
            catch (CrawlerException)
            {
                throw;
            }
            catch (Exception ex)
            {
                Log.Error($"Cannot read project {fileSystemObject.Name}", ex);
                project = null;
            }

            if (project != null)
            {
                var projectObject = new CarbonObject(fileSystemObject.Name, typeof(Project));

                parent.Add(projectObject);
                projectObject.Properties.Set("ProjectName", fileSystemObject.Name);
                projectObject.Properties.Set("FullPath", fileSystemObject.FullPath);

                // Materialized once, because the same sequence is passed to both ReadProject and
                // AddExecutableTemplates.
                var lst = variables as IList<string> ?? variables.ToList();
                // Path.GetDirectoryName gives null or empty for a bare file name; the stream name
                // is then used unchanged as the full path.
                ReadProject(projectObject, lst, message, project, filterProvider, fullPath =>
                {
                    var directory = Path.GetDirectoryName(fileSystemObject.FullPath);
                    return !string.IsNullOrEmpty(directory) ? Path.Combine(directory, fullPath) : fullPath;
                });

                AddExecutableTemplates(fileSystemObject, lst, filterProvider, message, projectObject);
                return;
            }

            // Fallback when the project itself cannot be read. A virtual project object still
            // exposes each package file, read one by one through AddChild.
            var errorProject = new CarbonObject(fileSystemObject.Name, "Carbon.Virtual.Ssis.Project");

            parent.Add(errorProject);
            errorProject.Properties.Set("ProjectName", fileSystemObject.Name);
            errorProject.Properties.Set("FullPath", fileSystemObject.FullPath);

            var packagesObj = new CarbonObject("Packages", "Carbon.Virtual.Ssis.PackageCollection");

            errorProject.Add(packagesObj);
            // Only children that are packages go under the Packages collection; other children are
            // not read in the fallback.
            fileSystemObject.Children.Each(x => { if (SsisSourceProviderBase.IsPackage(x)) { AddChild(x, packagesObj, variables, message, filterProvider); } });

            AddExecutableTemplates(fileSystemObject, variables, filterProvider, message, errorProject);
        }

#pragma warning disable 1591

        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "fileSystemObject",
            Justification = "Is used in 2016+")]
        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic",
            Justification = "Cannot be static in 2012+")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "newParent",
            Justification = "Is used in 2016+")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "variables",
            Justification = "Is used in 2016+")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "messageNode",
            Justification = "Is used in 2016+")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "filterProvider",
            Justification = "Is used in 2016+")]
        private void AddExecutableTemplates(FileSystemObject fileSystemObject, IEnumerable<string> variables,
            IFilterProvider filterProvider, ActivityMessageNode messageNode, CarbonObject newParent)
        {
        }
#pragma warning restore 1591

        private void AddSolutionChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables,
            ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            // Solutions are filtered only as the virtual solution type, and their children go
            // under a virtual "Projects" collection.
            if (filterProvider != null && !filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Solution", fileSystemObject.Name, parent))
            {
                return;
            }

            ResetPackageCount(fileSystemObject);
            ResetExecutableTemplateCount(fileSystemObject);

            var message = currentMessageNode.Add(
                string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_solution___0_____,
                    fileSystemObject.Name),
                StatusMessageType.Info);

            var carbonObject = new CarbonObject(fileSystemObject.Name, "Carbon.Virtual.Ssis.Solution");

            carbonObject.Properties.Set("SolutionName", fileSystemObject.Name);
            carbonObject.Properties.Set("FullPath", fileSystemObject.FullPath);
            parent.Add(carbonObject);

            var projectsObject = new CarbonObject("Projects", "Carbon.Virtual.Ssis.ProjectCollection");

            carbonObject.Add(projectsObject);

            // No version check is applied to a solution's children; each one is dispatched through
            // AddChild on its own location type.
            fileSystemObject.Children.Each(x => AddChild(x, projectsObject, variables, message, filterProvider));
        }

        private void AddFolderChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables,
            ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            if (filterProvider != null && !filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Folder", fileSystemObject.Name, parent))
            {
                return;
            }

            ResetPackageCount(fileSystemObject);
            ResetExecutableTemplateCount(fileSystemObject);

            var message = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_folder___0_____, fileSystemObject.Name), StatusMessageType.Info);
            var folderObject = new CarbonObject(fileSystemObject.Name, "Carbon.Virtual.Ssis.Folder");

            folderObject.Properties.Set("FullPath", fileSystemObject.FullPath);
            parent.Add(folderObject);
            // Keeps children whose version is accepted or Unknown. For example, a package of
            // another SQL Server version is skipped in a normal read but listed in browse mode,
            // where the test accepts everything.
            var test = new Func<FileSystemObject, bool>(x => Version.Contains(x.SqlServerVersion) || x.SqlServerVersion == SqlServerVersion.Unknown);
            if (filterProvider is SsisBrowseSkeletonFilterProvider)
            {
                test = x => true;
            }
            // Subfolders always pass, whatever their version, so the walk can reach packages
            // nested deeper.
            fileSystemObject.Children.Where(x => x.SsisLocationType == FileSystemObjectType.Folder || test(x)).Each(
                x =>
                {
                    // Executable templates are routed to template counting; everything else,
                    // including subfolders, goes through the package path.
                    if (SsisSourceProviderBase.IsExecutableTemplate(x))
                    {
                        AddTemplateChild(x, folderObject, variables, message, filterProvider);
                    }
                    else
                    {
                        AddChild(x, folderObject, variables, message, filterProvider);
                    }
                });
        }

        private void AddSqlServerInstanceChild(FileSystemObject fileSystemObject, ICarbonObject parent,
            IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            // The same method serves SQL Server instances and package stores. Only the location
            // decides the message text and the virtual type name used for filtering.
            var forSqlServer = fileSystemObject.Location == PackageLocation.SqlServer;

            var readingFormatString = forSqlServer
                ? global::GarbeNix.UI.Sql.Properties.Strings.SsisReader_Reading_SQL_Server___0_____
                : global::GarbeNix.UI.Sql.Properties.Strings.SsisReader_Reading_package_store___0_____;

            var objectTypeName = forSqlServer
                ? "Carbon.Virtual.Ssis.SqlServer"
                : "Carbon.Virtual.Ssis.PackageStore";

            if (filterProvider != null && !filterProvider.ShouldIncludeObject(objectTypeName, fileSystemObject.Name, parent))
            {
                return;
            }

            ResetPackageCount(fileSystemObject);
            ResetExecutableTemplateCount(fileSystemObject);

            var message =
                currentMessageNode.Add(
                string.Format(CultureInfo.CurrentCulture, readingFormatString, fileSystemObject.Name),
                    StatusMessageType.Info);

            var carbonObject = new CarbonObject(fileSystemObject.Name, objectTypeName);

            carbonObject.Properties.Set("FullPath", fileSystemObject.FullPath);
            // InstanceName is the DataSource parsed from the node's connection string. A malformed
            // connection string makes the builder throw, and AddChild records the exception.
            carbonObject.Properties.Set("InstanceName",
            new global::System.Data.SqlClient.SqlConnectionStringBuilder(fileSystemObject.ConnectionString).DataSource);
            parent.Add(carbonObject);

            // Unlike folders, UnknownDueToPasswordEncryption is accepted here, so encrypted
            // packages whose version could not be determined still reach AddChild.
            fileSystemObject.Children
                .Where(x => Version.Contains(x.SqlServerVersion) || x.SqlServerVersion == SqlServerVersion.Unknown || x.SqlServerVersion == SqlServerVersion.UnknownDueToPasswordEncryption)
                .Each(x => AddChild(x, carbonObject, variables, message, filterProvider));
        }

        private void AddCatalogProjectChild(FileSystemObject fileSystemObject, ICarbonObject parent,
            IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            // Catalog projects are filtered only as the real Project type. There is no
            // virtual-type check here, unlike file projects.
            if (filterProvider != null && !filterProvider.ShouldIncludeObject(typeof(Project).FullName, fileSystemObject.Name, parent))
            {
                return;
            }

            ResetPackageCount(fileSystemObject);
            ResetExecutableTemplateCount(fileSystemObject);

            var message =
                currentMessageNode.Add(
                    string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_project___0_____,
                        fileSystemObject.Name), StatusMessageType.Info);
            var carbonObject = new CarbonObject(fileSystemObject.Name, typeof(Project));

            parent.Add(carbonObject);
            // The wrapper is built from the node and names the instance, catalog, folder and
            // project used to load the project from the catalog.
            var wrapper = SsisCatalogPackageLocationWrapper.Create(fileSystemObject);

            // Package names become the project path, then "|||", then the stream name. For
            // example, project X with stream "a.dtsx" yields "X|||a.dtsx", which browse mode uses
            // as the placeholder key.
            ReadProject(carbonObject, variables, message, wrapper, fileSystemObject.Password, filterProvider, a => fileSystemObject.FullPath + @"|||" + a);
        }

        private void AddCatalogFolderChild(FileSystemObject fileSystemObject, ICarbonObject parent,
            IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            if (filterProvider != null && !filterProvider.ShouldIncludeObject(typeof(CatalogFolder).FullName, fileSystemObject.Name, parent))
            {
                return;
            }

            ResetPackageCount(fileSystemObject);
            ResetExecutableTemplateCount(fileSystemObject);

            var message =
                currentMessageNode.Add(
                    string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_folder___0_____,
                        fileSystemObject.Name), StatusMessageType.Info);
            var carbonObject = new CarbonObject(fileSystemObject.Name, typeof(CatalogFolder));
            // The wrapper supplies the instance, catalog and folder names. They are recorded as
            // properties and used by ReadCatalogFolder to locate the folder.
            var wrapper = SsisCatalogPackageLocationWrapper.Create(fileSystemObject);

            carbonObject.Properties.Set("InstanceName", wrapper.SsisInstance);
            carbonObject.Properties.Set("CatalogName", wrapper.CatalogName);
            carbonObject.Properties.Set("FolderName", wrapper.FolderName);
            parent.Add(carbonObject);
            // Folder details, such as environments, are read before the Projects collection is
            // added and its children are walked.
            ReadCatalogFolder(carbonObject, wrapper, filterProvider);

            var projectsObject = new CarbonObject("Projects", typeof(ProjectCollection));

            carbonObject.Add(projectsObject);
            fileSystemObject.Children.Each(x => AddChild(x, projectsObject, variables, message, filterProvider));
        }

        private void AddCatalogChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables,
            ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
        {
            if (filterProvider != null && !filterProvider.ShouldIncludeObject(typeof(Catalog).FullName, fileSystemObject.Name, parent))
            {
                return;
            }

            ResetPackageCount(fileSystemObject);
            ResetExecutableTemplateCount(fileSystemObject);

            var message = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_catalog___0_____, fileSystemObject.Name), StatusMessageType.Info);
            var carbonObject = new CarbonObject(fileSystemObject.Name, typeof(Catalog));
            var wrapper = SsisCatalogPackageLocationWrapper.Create(fileSystemObject);

            carbonObject.Properties.Set("InstanceName", wrapper.SsisInstance);
            carbonObject.Properties.Set("CatalogName", wrapper.CatalogName);
            parent.Add(carbonObject);
            // Catalog settings are read before the Folders collection is added and the catalog's
            // children are walked.
            ReadCatalog(carbonObject, wrapper, filterProvider);

            var foldersObject = new CarbonObject("Folders", typeof(CatalogFolderCollection));

            carbonObject.Add(foldersObject);
            fileSystemObject.Children.Each(x => AddChild(x, foldersObject, variables, message, filterProvider));
        }

        private static void ReadCatalog(ICarbonObject catalogObject, SsisCatalogPackageLocationWrapper wrapper, IFilterProvider filterProvider)
        {
            // Locates the catalog named by the wrapper and copies its settings. Operations and
            // validations become child trees keyed by their numeric Id in invariant culture.
            var element = SsisCatalogWrapper.FindCatalog(wrapper);

            catalogObject.Properties.SetEnum("EncyrptionAlgorithm", element.EncryptionAlgorithm);
            catalogObject.Properties.Set("MaxProjectVersions", element.MaxProjectVersions);
            catalogObject.Properties.Set("Name", element.Name);
            catalogObject.Properties.Set("OperationCleanupEnabled", element.OperationCleanupEnabled);
            catalogObject.Properties.Set("OperationLogNumberOfRecords", element.OperationLogNumberOfRecords);
            catalogObject.Properties.Set("OperationLogRetentionTime", element.OperationLogRetentionTime);
            catalogObject.Properties.Set("OperationLogSize", element.OperationLogSize);
            // Each operation becomes a child object named by its ObjectName. The tree is passed to
            // AddIfNotNull, so a null tree adds nothing.
            catalogObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<Operation>(element.Operations, "Operations", x =>
            {
                var obj = new CarbonObject(x.ObjectName, typeof(Operation));

                AddOperationProperties(x, obj);
                return obj;
            }, x => x.Id.ToString(CultureInfo.InvariantCulture), filterProvider));
            catalogObject.Properties.Set("SchemaBuild", element.SchemaBuild);
            catalogObject.Properties.Set("SchemaVersion", element.SchemaVersion);
            catalogObject.Properties.SetEnum("ServerLoggingLevel", element.ServerLoggingLevel);
            catalogObject.Properties.Set("Urn", element.Urn);
            // Validations carry the operation properties plus the folder and project they
            // validated. They are passed as Operation to AddOperationProperties, so they share
            // those property names.
            catalogObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<ValidationOperation>(element.Validations, "Validations", x =>
            {
                var obj = new CarbonObject(x.ObjectName, typeof(ValidationOperation));

                AddOperationProperties(x, obj);
                obj.Properties.Set("FolderName", x.FolderName);
                obj.Properties.Set("ProjectName", x.ProjectName);

                return obj;
            }, x => x.Id.ToString(CultureInfo.InvariantCulture), filterProvider));
            catalogObject.Properties.Set("VersionCleanupEnabled", element.VersionCleanupEnabled);
            catalogObject.Properties.Set("VersionLogNumberOfRecords", element.VersionLogNumberOfRecords);
            catalogObject.Properties.Set("VersionLogSize", element.VersionLogSize);
        }

        private static void AddOperationProperties(Operation operation, ICarbonObject obj)
        {
            // Shared property mapping for catalog operations and validations. Enum values are
            // stored through SetEnum.
            obj.Properties.Set("CallerName", operation.CallerName);
            obj.Properties.Set("Completed", operation.Completed);
            obj.Properties.Set("Id", operation.Id);
            obj.Properties.Set("ObjectName", operation.ObjectName);
            obj.Properties.SetEnum("OperationType", operation.OperationType);
            obj.Properties.SetEnum("Status", operation.Status);
            obj.Properties.Set("StoppedByName", operation.StoppedByName);
            obj.Properties.Set("Urn", operation.Urn);
        }

        private static void ReadCatalogFolder(ICarbonObject catalogObject, SsisCatalogPackageLocationWrapper wrapper, IFilterProvider filterProvider)
        {
            // Finds the catalog first and then the folder inside it, both from the same wrapper.
            var element = SsisCatalogWrapper.FindFolder(SsisCatalogWrapper.FindCatalog(wrapper), wrapper);

            catalogObject.Properties.Set("Description", element.Description);
            // Environments are keyed by EnvironmentId, and each is built with its variables by
            // CreateEnvironmentInfo.
            catalogObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<EnvironmentInfo>(element.Environments, "Environments", x => CreateEnvironmentInfo(x, filterProvider), x => x.EnvironmentId.ToString(CultureInfo.InvariantCulture), filterProvider));
            catalogObject.Properties.Set("FolderId", element.FolderId);
            catalogObject.Properties.Set("Name", element.Name);
        }

        private static ICarbonObject CreateEnvironmentInfo(EnvironmentInfo obj, IFilterProvider filterProvider)
        {
            var environmentInfoObject = new CarbonObject(obj.Name, typeof(EnvironmentInfo));

            environmentInfoObject.Properties.Set("Description", obj.Description);
            environmentInfoObject.Properties.Set("EnvironmentId", obj.EnvironmentId);
            environmentInfoObject.Properties.Set("Name", obj.Name);
            environmentInfoObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<EnvironmentVariable>(
                obj.Variables,
                "Variables",
                x =>
                {
                    var variableObject = new CarbonObject(x.Name, typeof(EnvironmentVariable));

                    variableObject.Properties.Set("Description", x.Description);
                    variableObject.Properties.Set("Name", x.Name);
                    variableObject.Properties.Set("Sensitive", x.Sensitive);
                    variableObject.Properties.Set("Type", x.Type);
                    // A null variable value is stored as an empty string rather than omitted.
                    variableObject.Properties.Set("Value", x.Value?.ToString() ?? string.Empty);
                    variableObject.Properties.Set("VariableId", x.VariableId);
                    return variableObject;
                },
                x => x.VariableId.ToString(CultureInfo.InvariantCulture), filterProvider));
            return environmentInfoObject;
        }

        private void ReadProject(ICarbonObject projectObject, IEnumerable<string> variables,
            ActivityMessageNode currentMessageNode, SsisCatalogPackageLocationWrapper wrapper, string projectPassword, IFilterProvider filterProvider, Func<string, string> getFullPath)
        {
            // Loads the project from the catalog with the given password. The catalog location is
            // recorded before the shared ReadProject fills in the rest.
            using (var project = new SsisCatalogWrapper().LoadProject(wrapper.SsisInstance, wrapper.CatalogName, wrapper.FolderName, wrapper.ProjectName, projectPassword, 0) as Project)
            {
                projectObject.Properties.Set("InstanceName", wrapper.SsisInstance);
                projectObject.Properties.Set("CatalogName", wrapper.CatalogName);
                projectObject.Properties.Set("FolderName", wrapper.FolderName);
                projectObject.Properties.Set("ProjectName", wrapper.ProjectName);

                ReadProject(projectObject, variables, currentMessageNode, project, filterProvider, getFullPath);
            }
        }

        /// <summary>
        /// Builds a carbon object out of all the projects parameters.
        /// </summary>
        /// <param name="project">The project to read parameters from.</param>
        /// <returns>A carbon object that represents the project parameter collection.</returns>
        public static ICarbonObject ReadProjectParameters(Project project)
        {
            if (project == null)
            {
                throw new ArgumentNullException(nameof(project));
            }

            // Uses a new SsisSessionFilterProvider rather than a caller-supplied filter, and keys
            // each parameter by its ID.
            return SsisTaskCatalog.CreateObjectTree<Parameter>(project.Parameters, "Parameters", CreateParameter, x => x.ID, new SsisSessionFilterProvider());
        }

        private void ReadProject(ICarbonObject projectObject, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, Project project, IFilterProvider filterProvider, Func<string, string> getFullPath)
        {
            var connectionManagers = new List<ConnectionManager>();

            // When ConnectionManagerItems is null, the project simply gets an empty connection
            // list.
            if (project.ConnectionManagerItems != null)
            {
                connectionManagers.AddRange(project.ConnectionManagerItems.Select(p => p.ConnectionManager));
            }

            var connectionsObject = new CarbonObject("ConnectionManagers", typeof(ConnectionManagerItems));

            // Project-level connection managers are built with no render context, so no diagrams
            // are produced for them. Each is keyed by its ID.
            SsisTaskCatalog.AddChildren<ConnectionManager>(connectionManagers, connectionsObject, x => CreateObject(x, variables, null, filterProvider), x => x.ID, filterProvider);
            projectObject.AddIfNotNull(connectionsObject);

            projectObject.Properties.Set("CreatorComputerName", project.CreatorComputerName);
            projectObject.Properties.Set("CreatorName", project.CreatorName);
            projectObject.Properties.Set("Description", project.Description);
            projectObject.Properties.Set("FormatVersion", project.FormatVersion);
            projectObject.Properties.Set("ID", project.ID);
            projectObject.Properties.Set("Name", project.Name);
            projectObject.Properties.Set("OfflineMode", project.OfflineMode);
            projectObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<Parameter>(project.Parameters, "Parameters", CreateParameter, x => x.ID, filterProvider));
            projectObject.Properties.SetEnum("ProtectionLevel", project.ProtectionLevel);
            projectObject.Properties.Set("VersionBuild", project.VersionBuild);
            projectObject.Properties.Set("VersionComments", project.VersionComments);
            projectObject.Properties.Set("VersionMajor", project.VersionMajor);
            projectObject.Properties.Set("VersionMinor", project.VersionMinor);

            // Copied once into a list that every package in the project shares as its starting set
            // of known variables.
            var variableList = variables.ToList();
            var packagesObject = new CarbonObject("Packages", typeof(PackageCollection));

            projectObject.Add(packagesObject);

            // The per-parent counters are set to the project's package item count. This replaces
            // the count from ResetPackageCount, so "n of m" matches the items in the project.
            _currentParentPackagesRead = 0;
            _currentParentPackagesCount = project.PackageItems.Count;

            foreach (var packageItem in project.PackageItems)
            {
                // Browse mode records a placeholder with the resolved full path and still
                // associates any designer file, using the package held by the item.
                if (filterProvider is SsisBrowseSkeletonFilterProvider)
                {
                    var packageCarbonObject = Create(GetObjectName(packageItem.StreamName));
                    var fullPath = getFullPath(packageItem.StreamName);
                    packageCarbonObject.Properties.Set(PackageItemKeyPropertyName, fullPath);

                    AssociatePackageWithDesigner(fullPath, packageItem.Package);
                    packagesObject.Add(packageCarbonObject);
                }
                else
                {
                    // Packages not yet loaded are loaded on demand before reading.
                    if (packageItem.State != PackageItemState.Loaded)
                    {
                        packageItem.LoadPackage(null);
                    }

                    // Each package is disposed once it has been read, whether or not the filter
                    // accepted it.
                    using (var package = packageItem.Package)
                    {
                        if (filterProvider == null ||
                            filterProvider.ShouldIncludeObject(typeof(Package).FullName, GetObjectName(packageItem.StreamName), packagesObject))
                        {
                            ReadPackage(package, variableList, currentMessageNode, packagesObject, filterProvider, GetObjectName(packageItem.StreamName));
                        }
                    }
                }
            }
        }

        private static ICarbonObject CreateParameter(Parameter parameterInfo)
        {
            // The object type is the parameter's runtime type, so project and package parameters
            // keep their own types.
            var parameter = new CarbonObject(parameterInfo.Name, parameterInfo.GetType());

            parameter.Properties.Set("CreationName", parameterInfo.CreationName);
            parameter.Properties.Set("DataType", parameterInfo.DataType);
            parameter.Properties.Set("Description", parameterInfo.Description);
            parameter.Properties.Set("ID", parameterInfo.ID);
            parameter.Properties.Set("IncludeInDebugDump", parameterInfo.IncludeInDebugDump);
            parameter.Properties.Set("Name", parameterInfo.Name);
            parameter.Properties.Set("Required", parameterInfo.Required);
            parameter.Properties.Set("Sensitive", parameterInfo.Sensitive);

            // Sensitive parameter values are never copied; an empty string is stored in their
            // place.
            if (parameterInfo.Sensitive)
            {
                parameter.Properties.Set("Value", string.Empty);
            }
            else
            {
                try
                {
#pragma warning disable S3655 // Optional values should be checked before being used
                    parameter.Properties.Set("Value", parameterInfo.Value?.ToString() ?? string.Empty);
#pragma warning restore S3655 // Optional values should be checked before being used
                }
                catch (ArgumentException) //A parameter that has DataType of []
                {
                    parameter.Properties.Set("Value", string.Empty);
                }
                catch (DtsTaskException) //A parameter that has DataType of []
                {
                    parameter.Properties.Set("Value", string.Empty);
                }
            }

            return parameter;
        }

        /// <summary>
        /// Counts only the container's direct children that are package files. For example, a
        /// folder holding three packages and one subfolder gives 3. Each container entered resets
        /// the pair, so the counters always describe the most recently entered container.
        /// </summary>
        private void ResetPackageCount(FileSystemObject fileSystemObject)
        {
            _currentParentPackagesRead = 0;
            _currentParentPackagesCount = fileSystemObject.Children.Count(x => { return x.SsisLocationType == FileSystemObjectType.File && SsisSourceProviderBase.IsPackage(x); });
        }

        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic",
            Justification = "Used in 2016+")]
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "fileSystemObject",
            Justification = "Used in 2016+")]
        private void ResetExecutableTemplateCount(FileSystemObject fileSystemObject)
        {
        }

        protected override ICarbonObjectRoot ReadObjectsInternal(IFilterProvider preFilterProvider, IReferenceResolver referenceResolver)
        {
            // Base-class entry point. It reads the stored root objects with the reader's root
            // message node.
            return ReadObjectsWithStoredFiles(preFilterProvider, referenceResolver, RootMessageNode);
        }

        public ISet<string> GetReadableFileSystemObjects(IFilterProvider preFilterProvider, IList<FileSystemObject> fileSystemObjects)
        {
            // Every field changed below is captured first, so the finally block can restore the
            // reader for its normal read.
            var oldRootMessageNode = _rootMessageNode;
            var oldFilterProvider = GetFilterProvider();
            var oldSkipFinalTransform = _skipFinalTransform;
            var oldObjectsToRead = _objectsToRead;

            try
            {
                // Switches to browse mode, which makes every branch create placeholders instead of
                // loading packages.
                SetFilterProvider(new SsisBrowseSkeletonFilterProvider(Enumerable.Empty<string>()));
                // Keeps FinalizeObjects from filtering the tree, so only the caller's
                // preFilterProvider shapes the result.
                _skipFinalTransform = true;
                _objectsToRead = fileSystemObjects.ToList();

                // Passes a null message node, so this pass reports no root status message.
                var objs = ReadObjectsWithStoredFiles(GetFilterProvider(), new ReferenceResolver(), null);
                if (preFilterProvider != null)
                {
                    // When a pre-filter is given, the tree is transformed by it; any placeholder
                    // it removes is left out of the result.
                    TreeTransformer.Transform(objs, preFilterProvider);
                }

                // Collects every placeholder's full path. The set removes duplicates, for example
                // a package reachable from two roots.
                return new HashSet<string>(
                    objs.GetAllDescendents()
                        .Where(x => x.Properties.HasProperty(PackageItemKeyPropertyName))
                        .Select(x => x.Properties.GetString(PackageItemKeyPropertyName)));
            }
            finally
            {
                // Runs even when reading throws, so a failed browse pass still leaves the reader's
                // state as it was.
                _objectsToRead = oldObjectsToRead;
                SetFilterProvider(oldFilterProvider);
                _skipFinalTransform = oldSkipFinalTransform;
                _rootMessageNode = oldRootMessageNode;
            }
        }

        private ICarbonObjectRoot FinalizeObjects(IFilterProvider filterProvider, ICarbonObjectRoot carbonPackageObjects)
        {
            // With exactly one top-level object, the tree is rebuilt from that object by
            // converting it with CarbonWriter.ConvertTree and reading the result back with
            // CarbonReader.ConvertTree. With none or several, the collection is kept as is.
            if (carbonPackageObjects.Count == 1)
            {
                carbonPackageObjects = CarbonReader.ConvertTree(CarbonWriter.ConvertTree(carbonPackageObjects.First()));
            }

            // Filtering is skipped when there is no filter or during a browse pass.
            if (filterProvider != null && !_skipFinalTransform)
            {
                TreeTransformer.Transform(carbonPackageObjects, filterProvider);
            }

            return carbonPackageObjects;
        }

        private void ProcessRootItem(FileSystemObject fileSystemObject, ICarbonObject rootObject, IFilterProvider preFilterProvider)
        {
            // Each root starts with an empty set of known variables.
            var variables = new HashSet<string>();

            // Passwords must be recorded before reading, because AssociatePackageWithDesigner also
            // reads this lookup. Every descendant whose path matches then receives the recorded
            // password.
            fileSystemObject.DescendantsRequiringPasswords.Each(x => { _passwordLookup[x.FullPath] = x.Password; });
            fileSystemObject.GetAllDescendants().Each(descendent => {
                if (_passwordLookup.TryGetValue(descendent.FullPath, out var password))
                {
                    descendent.Password = password;
                }
            });

            // A root that is itself an executable template uses template counting; every other
            // root goes through AddChild as a package.
            if (SsisSourceProviderBase.IsExecutableTemplate(fileSystemObject))
            {
                AddTemplateChild(fileSystemObject, rootObject, variables, _rootMessageNode, preFilterProvider);
            }
            else
            {
                AddChild(fileSystemObject, rootObject, variables, _rootMessageNode, preFilterProvider);
            }
        }

        private ICarbonObject ReadPackage(Package package, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, ICollection<ICarbonObject> parent, IFilterProvider filterProvider, string packageName, bool isPackage)
        {
            // Packages advance the overall and per-parent package counters; templates advance only
            // their own pair. Each read posts a progress message with the current "n of m".
            if (isPackage)
            {
                _packagesRead++;
                _currentParentPackagesRead++;

                currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_package___0_____1__of__2_____, packageName, _currentParentPackagesRead, _currentParentPackagesCount), StatusMessageType.Progress);
            }
            else
            {
                _executableTemplatesRead++;
                _currentExecutableTemplatesRead++;

                currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_template___0_____1__of__2_____, packageName, _currentExecutableTemplatesRead, _currentExecutableTemplatesCount), StatusMessageType.Progress);
            }

            var carbonObject = Create(packageName);

            parent.Add(carbonObject);

            // The filter is probed with placeholder type and name against the new object. When it
            // declines, the package object is still added but left empty.
            if (filterProvider == null || filterProvider.ShouldIncludeObject("DummyType", "DummyName", carbonObject))
            {
                ReadPackageContent(package, variables, carbonObject, filterProvider);
            }

            // Overall progress uses integer division. For example, 3 of 8 packages gives 3 * 100 /
            // 8 = 37.
            if (_packageCount > 0)
            {
                OnProgressUpdated(_packagesRead * 100 / _packageCount);
            }

            // Template references are built only when a designer file was associated with this
            // package ID and still exists on disk.
            if (!PackageDesigners.ContainsKey(package.ID))
            {
                return carbonObject;
            }

            var fso = PackageDesigners.FirstOrDefault(x => x.Key == package.ID).Value;
            if (!File.Exists(fso.FullPath))
            {
                return carbonObject;
            }

            var refs = new CarbonObject("TemplateReferences", "Carbon.Virtual.Ssis.ExecutableTemplates.ReferenceCollection");

            carbonObject.Add(refs);

            var tempPackage = PackageDesigners.FirstOrDefault(x => x.Key == package.ID).Value;
            // The designer is loaded and read as a package through the static ReadPackage with the
            // current filter. Every object in it whose CreationName is SSIS.ReplacementTask
            // becomes a reference.
            var references = ObjectPathResolver.FindObjectsByPath(ReadPackage(LoadPackageWrapper(tempPackage), filterProvider), "//[@CreationName == \"SSIS.ReplacementTask\"]").ToList();

            // Count records how many references were found.
            refs.Properties.Set("Count", references.Count);
            foreach (var reference in references)
            {
                var referenceObject = new CarbonObject(reference.ObjectName, "Carbon.Virtual.Ssis.ExecutableTemplates.Reference");

                referenceObject.Properties.Set("ID", reference.Properties.GetString("ID"));
                referenceObject.Properties.Set("RefId", reference.Properties.GetString("RefId"));
                // VersionGUID comes from each reference's InstanceData child. Its Connections
                // subtree is attached to the reference object as is.
                referenceObject.Properties.Set("VersionGUID", reference.GetObjectByPath("InstanceData").Properties.GetString("VersionGUID"));
                var connections = reference.GetObjectByPath("InstanceData/Connections");
                referenceObject.Add(connections);
                refs.Add(referenceObject);
            }
            return carbonObject;
        }

        private ICarbonObject ReadPackage(Package package, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, ICollection<ICarbonObject> parent, IFilterProvider filterProvider, string packageName)
        {
            // Package variant; it counts toward overall progress.
            return ReadPackage(package, variables, currentMessageNode, parent, filterProvider, packageName, true);
        }

        private ICarbonObject ReadExecutableTemplate(Package package, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, ICollection<ICarbonObject> parent, IFilterProvider filterProvider, string packageName)
        {
            // Template variant; it uses the template counters and does not change overall
            // progress.
            return ReadPackage(package, variables, currentMessageNode, parent, filterProvider, packageName, false);
        }

        public static ICarbonObjectRoot ReadPackage(Package package, IFilterProvider filterProvider)
        {
            if (package == null)
            {
                // A null package is rejected before any object is created.
                throw new ArgumentNullException(nameof(package));
            }

            // Produces a standalone root stamped with this provider's identifier, starting with no
            // known variables. The filter transform is applied before the root is returned.
            var root = new CarbonObjectRoot(package.Name, typeof(Package), ProviderUniqueId);
            var variables = new List<string>();

            ReadPackageContent(package, variables, root, filterProvider);

            TreeTransformer.Transform(root, filterProvider);

            return root;
        }

        private static Package LoadPackageWrapper(FileSystemObject fileSystemObject)
        {
            lock (SyncLock)
            {
                // Every package and designer load goes through this lock, so two loads never
                // overlap, even across reader instances.
                return PackageLoader.LoadPackage(fileSystemObject, 0);
            }
        }

        private static void GenerateImage(IDTSSequence sequence, string layoutXml,
        [Localizable(false)] string nodeBaseName, Func<XElement, bool> itemPicker,
        Action<string> setProperty, RenderContext context,
        IList<string> annotations)
        {
            var items = new List<SsisItem>();
            var taskLookup = new Dictionary<Guid, SsisItem>();

            // The item list and the Guid lookup are filled from the sequence before any layout is
            // applied, because the layout loader positions these same items.
            SsisTreeBuilder.Traverse(sequence, items, taskLookup, new Application());

            // Without layout XML nothing is rendered, and the annotations list stays as the caller
            // passed it.
            if (string.IsNullOrEmpty(layoutXml))
            {
                return;
            }

            // Apply the layout.
            GraphLayoutLoader.ApplyControlAndDataFlowLayout(layoutXml, taskLookup, items, nodeBaseName,
                itemPicker, annotations);

            // The control flow image is rendered first. Data flow images and annotations are then
            // stored in the context, where CreateTaskHost reads them.
            RenderImage(setProperty, context, items);
            StoreDataFlowInfo(context, taskLookup);
        }

        private static void RenderImage(Action<string> setProperty, RenderContext context, IList<SsisItem> items)
        {
            // An image is produced only when every item has layout info; otherwise setProperty is
            // never called.
            if (items.All(x => x.HasLayoutInfo))
            {
                using (var image = context.Renderer.Render(items))
                {
                    // The rendered image is limited to 2000 by 2000, saved as PNG and passed to
                    // setProperty as a compressed base64 string.
                    var limitedImage = GarbeNix.UI.Helper.ImageHelper.LimitTo(image, new Size(2000,2000));
                    using (var stream = new MemoryStream())
                    {
                        limitedImage.Save(stream, ImageFormat.Png);
                        setProperty(ArrayCompression.CompressToBase64String(stream.ToArray()));
                    }
                }
            }
        }

        private static void StoreDataFlowInfo(RenderContext context, Dictionary<Guid, SsisItem> taskLookup)
        {
            // Only data flows that contain items are considered. Results are keyed by data flow
            // Id, which CreateTaskHost matches against a task host's ID parsed as a Guid.
            foreach (var dataFlow in taskLookup.Values.OfType<SsisDataFlowTask>().Where(dataFlow => dataFlow.Items.Any()))
            {
                if (context.DataFlowImages != null)
                {
                    // A data flow image is stored only when every component has layout info;
                    // annotations are stored independently of that.
                    if (dataFlow.Items.All(x => x.HasLayoutInfo))
                    {
                        using (var image = context.Renderer.Render(dataFlow.Items))
                        {
                            var limitedImage = GarbeNix.UI.Helper.ImageHelper.LimitTo(image, new Size(2000, 2000));
                            using (var stream = new MemoryStream())
                            {
                                limitedImage.Save(stream, ImageFormat.Png);
                                context.DataFlowImages[dataFlow.Id] = ArrayCompression.CompressToBase64String(stream.ToArray());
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

        private static ICarbonObject Create(string name)
        {
            // A null name yields a null object, which AddIfNotNull then skips.
            return name == null ? null : new CarbonObject(name, typeof(Package));
        }

        private static void ReadPackageContent(Package package, IEnumerable<string> existingVariables, ICarbonObject packageObject, IFilterProvider filterProvider)
        {
            // A new context is created per package, holding the images and annotations of that
            // package's data flows.
            var context = new RenderContext(package);
            var variables = new List<string>();

            // The diagram is generated before the children are built, so the context already holds
            // data flow images when task hosts are created.
            if (filterProvider == null || filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Diagram"))
            {
                GenerateImage(package, package.DesignTimeProperties, "Package", x => true, x => packageObject.Properties.Set("ControlFlowDiagram", x),
                    context, variables);
                // Adds the DiagramAnnotations collection even when no annotations were found.
                ApplyAnnotations(packageObject, variables);
            }

            // A single set is shared by the event and executable readers. Variables listed at
            // package level are added to it, so nested containers do not list them again.
            var allVariables = new HashSet<string>(existingVariables);

            SsisTaskCatalog.GetProperties(packageObject.Properties, package);
            AddEventsProviderChildren(packageObject, package, allVariables, context, filterProvider);
            AddIDTSSequenceChildren(packageObject, package, allVariables, context, filterProvider);
            SsisTaskCatalog.LoadDesignTimeProperties(packageObject);
            packageObject.AddIfNotNull(CarbonObjectMapper.MapCertificate(package.CertificateObject));

            if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(Configurations).FullName))
            {
                // Each optional collection is read only when no filter is set or the filter
                // includes its type, and then only if the built tree is not null.
                packageObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<Configuration>(package.Configurations, "Configurations", CarbonObjectMapper.MapConfiguration, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            }

            if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(Parameters).FullName))
            {
                packageObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<Parameter>(package.Parameters, "Parameters", CreateParameter, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            }

            if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(Connections).FullName))
            {
                packageObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<ConnectionManager>(package.Connections, "Connections", x => CreateObject(x, allVariables, context, filterProvider), x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            }

            if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(ExtendedProperties).FullName))
            {
                packageObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<ExtendedProperty>(package.ExtendedProperties, "ExtendedProperties", CarbonObjectMapper.MapExtendedProperty, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            }

            if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(LogProvider).FullName))
            {
                packageObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<LogProvider>(package.LogProviders, "LogProviders", x => CreateObject(x, allVariables, context, filterProvider), x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            }

            if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(PackageUpgradeOptions).FullName))
            {
                packageObject.AddIfNotNull(CarbonObjectMapper.MapPackageUpgradeOptions(package.PackageUpgradeOptions));
            }
        }

        private static void ApplyAnnotations(ICollection<ICarbonObject> targetObject, IList<string> annotations)
        {
            var diagramAnnotationsObject = new CarbonObject("DiagramAnnotations",
                "Carbon.Virtual.Ssis.DiagramAnnotationCollection");

            targetObject.Add(diagramAnnotationsObject);

            // Add annotations to package metadata
            for (var i = 0; i < annotations.Count; i++)
            {
                // Annotations are named from one. For example, two annotations give "Annotation 1"
                // and "Annotation 2", each holding its text as Value.
                var annotationObject = new CarbonObject("Annotation " + (i + 1),
                    "Carbon.Virtual.Ssis.DiagramAnnotation");

                annotationObject.Properties.Set("Value", annotations[i]);

                diagramAnnotationsObject.Add(annotationObject);
            }
        }

        private static Expressions GetExpressionCollection(IDTSPropertiesProvider expressionableObject, IFilterProvider filterProvider)
        {
            // Returns null for a null object or when the filter excludes Expressions; callers pass
            // this straight into CreateObjectTree.
            if (expressionableObject == null)
            {
                return null;
            }

            if (filterProvider != null)
            {
                if (!filterProvider.ShouldIncludeObject(typeof(Expressions).FullName))
                {
                    return null;
                }
            }

            var expressionCollection = new Expressions();
            var propertyEnumerator = expressionableObject.Properties.GetEnumerator();

            // Walks every property and keeps only those for which GetExpression returns a non-null
            // string.
            while (propertyEnumerator.MoveNext())
            {
                var property = propertyEnumerator.Current;
                var expressionString = expressionableObject.GetExpression(property.Name);

                if (expressionString != null)
                {
                    expressionCollection.Add(new PropertyExpression { Expression = expressionString, Property = property.Name });
                }
            }

            return expressionCollection;
        }

        private static ICarbonObject Create(Executable executable, IEnumerable<string> variables,
                                            RenderContext context, IFilterProvider filterProvider)
        {
            // The known variables are copied, so variables added while reading this executable do
            // not affect its siblings.
            var existingVariables = new HashSet<string>(variables);

            // The order of type checks matters. Loops and task hosts need their extra children, a
            // nested Package is read in full, and any other named executable gets the generic
            // mapping.
            if (executable is ForEachLoop forEachLoop)
            {
                return CreateForEachLoop(forEachLoop, existingVariables, context, filterProvider);
            }

            if (executable is TaskHost taskHost)
            {
                return CreateTaskHost(taskHost, existingVariables, context, filterProvider);
            }

            if (executable is Package package)
            {
                var containerObject = Create(package.Name);

                ReadPackageContent(package, existingVariables, containerObject, filterProvider);

                return containerObject;
            }

            if (executable is IDTSName named)
            {
                return CreateObject(named, existingVariables, context, filterProvider);
            }

            // Executables that are none of these types produce null and are left out of the tree.
            return null;
        }

        private static void AddIDTSSequenceChildren(ICarbonObject parent, IDTSSequence dtsSequence,
            IEnumerable<string> existingVariables, RenderContext context, IFilterProvider filterProvider)
        {
            var allVariables = new HashSet<string>(existingVariables);

            // Executables are keyed by a new Guid on every read, so these keys differ between two
            // reads of the same package.
            parent.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<Executable>(dtsSequence.Executables, "Executables", x => Create(x, allVariables, context, filterProvider), x => Guid.NewGuid().ToString(), filterProvider));
            // Precedence constraints are keyed by their ID. The collection name is kept exactly as
            // written here.
            parent.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<PrecedenceConstraint>(dtsSequence.PrecedenceConstraints, "PrecendenceConstraints", CarbonObjectMapper.MapPrecedenceConstraint, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
        }

        private static void AddEventsProviderChildren(ICarbonObject parent, EventsProvider eventsProvider,
            ISet<string> existingVariables, RenderContext context, IFilterProvider filterProvider)
        {
            // Container children, including variables, are added first. This also records their
            // IDs in existingVariables before event handlers are read.
            AddDtsContainerChildren(parent, eventsProvider, existingVariables, filterProvider);
            parent.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<DtsEventHandler>(eventsProvider.EventHandlers, "EventHandlers", x =>
            {
                var registry = CreateObject(x, existingVariables, context, filterProvider);

                // Create diagram
                var eventHandlerID = x.ID;

                // An event handler gets its own diagram only when a context with a layout cache
                // and owning package exists and the Diagram type passes the filter.
                if (context?.LayoutCache == null || context.OwningPackage == null)
                {
                    return registry;
                }

                var list = new List<string>();

                if (filterProvider != null)
                {
                    if (!filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Diagram"))
                    {
                        return registry;
                    }
                }

                // The layout comes from the owning package's design-time properties.
                // IsCorrectEventHandler picks the entries whose design-time-name equals this
                // handler's ID.
                GenerateImage(x, context.OwningPackage.DesignTimeProperties, "DtsEventHandler",
                    m => IsCorrectEventHandler(m, eventHandlerID),
                    d => registry.Properties.Set("ControlFlowDiagram", d), context, list);
                ApplyAnnotations(registry, list);
                return registry;
            },
            x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            parent.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<EventInfo>(eventsProvider.EventInfos, "EventInfos", CarbonObjectMapper.MapEventInfo, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));

            // Providers that also implement IDTSPropertiesProvider return here without
            // DisableEventHandlers being set.
            if (eventsProvider is IDTSPropertiesProvider)
                return;
                
            parent.Properties.Set("DisableEventHandlers", eventsProvider.DisableEventHandlers);
        }

        private static ICarbonObject CreateForEachLoop(ForEachLoop forEachLoop, IEnumerable<string> existingVariables, RenderContext context, IFilterProvider filterProvider)
        {
            var allVariables = new HashSet<string>(existingVariables);
            var loopObject = CreateObject(forEachLoop, allVariables, context, filterProvider);

            // The enumerator and the variable mappings are added under the loop object; both go
            // through AddIfNotNull.
            loopObject.AddIfNotNull(CreateObject(forEachLoop.ForEachEnumerator, allVariables, context, filterProvider));
            loopObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<ForEachVariableMapping>(forEachLoop.VariableMappings, "VariableMappings", CarbonObjectMapper.MapForEachVariableMapping, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            return loopObject;
        }

        private static ICarbonObject CreateTaskHost(TaskHost taskHost, IEnumerable<string> existingVariables, RenderContext context, IFilterProvider filterProvider)
        {
            var allVariables = new HashSet<string>(existingVariables);
            var taskHostObject = CreateObject(taskHost, allVariables, context, filterProvider);

            if (context != null)
            {
                // Diagram data is attached only when the task host ID parses as a Guid and the
                // context holds a matching entry.
                if (Guid.TryParse(taskHost.ID, out var taskHostId))
                {
                    if (context.DataFlowImages != null)
                    {
                        if (context.DataFlowImages.TryGetValue(taskHostId, out var image))
                        {
                            taskHostObject.Properties.Set("DataFlowDiagram", image);
                        }
                    }

                    if (context.DataFlowAnnotations != null)
                    {
                        if (context.DataFlowAnnotations.TryGetValue(taskHostId, out var annotations))
                        {
                            ApplyAnnotations(taskHostObject, annotations);
                        }
                    }
                }
            }

            // The execution value variable is added as a child when one is set.
            taskHostObject.AddIfNotNull(SsisTaskCatalog.CreateCarbonObject<Variable>(taskHost.ExecValueVariable));
            // The inner task object is mapped after the diagrams and the execution value variable.
            ProcessInnerObject(taskHost, taskHostObject, filterProvider);
            return taskHostObject;
        }

        private static void ProcessInnerObject(TaskHost taskHost, ICollection<ICarbonObject> taskHostObject, IFilterProvider filterProvider)
        {
            // Data flow tasks are mapped from their pipeline directly; every other inner task is
            // serialized to XML and converted.
            if (taskHost.InnerObject is MainPipe mainPipe)
            {
                var mainPipeObject = Create(mainPipe, filterProvider);
                if (mainPipeObject != null)
                {
                    taskHostObject.Add(mainPipeObject);
                }
            }
            else
            {
                if (filterProvider != null)
                {
                    // Non-pipeline inner objects are read only when the filter includes XElement.
                    if (!filterProvider.ShouldIncludeObject(typeof(XElement).FullName))
                    {
                        return;
                    }
                }

                var xml = new XmlDocument();
                XElement xObjectData = null;

                try
                {
                    // The task host is saved to XML and reloaded as an XDocument. A DtsException
                    // leaves xObjectData null, so no child is added.
                    taskHost.SaveToXML(ref xml, null, new DefaultEvents());
                    xObjectData = XDocument.Load(xml.CreateNavigator().ReadSubtree()).Root;
                }
                catch (DtsException)
                {
                    // This will occur if the inner object of a 
                    // task is not supported in the DTS Object Model.
                }

                // Takes the first child element of the ObjectData element; a task with no such
                // element adds nothing.
                var xExtendedElement = xObjectData?.Elements().FirstOrDefault(x => x.Name.LocalName == "ObjectData")?.Elements().FirstOrDefault();

                if (xExtendedElement != null)
                {
                    // The converter is chosen by that element's XML namespace and produces the
                    // child object.
                    taskHostObject.Add(ConverterRegistry.GetConverter(xExtendedElement.Name.NamespaceName)(xExtendedElement));
                }
            }
        }

        private static ICarbonObject Create(IDTSPipeline100 dataFlow, IFilterProvider filterProvider)
        {
            if (filterProvider != null)
            {
                // Returns null when the filter excludes MainPipe, so the task host gets no
                // DataFlow child.
                if (!filterProvider.ShouldIncludeObject(typeof(MainPipe).FullName))
                {
                    return null;
                }
            }

            var obj = new CarbonObject("DataFlow", typeof(MainPipe));

            // Components and paths are keyed by their IDs. Each component is built with the same
            // filter.
            obj.Add(SsisTaskCatalog.CreateObjectTree<IDTSComponentMetaData100>(dataFlow.ComponentMetaDataCollection, "Components", x => PipelineComponentMapper.BuildComponentObject(x, filterProvider), x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            obj.Add(SsisTaskCatalog.CreateObjectTree<IDTSPath100>(dataFlow.PathCollection, "Paths", PipelineComponentMapper.BuildPathObject, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            obj.Properties.Set("AutoGenerateIDForNewObjects", dataFlow.AutoGenerateIDForNewObjects);
            obj.Properties.Set("BLOBTempStoragePath", dataFlow.BLOBTempStoragePath);
            obj.Properties.Set("BufferTempStoragePath", dataFlow.BufferTempStoragePath);
            obj.Properties.Set("DefaultBufferMaxRows", dataFlow.DefaultBufferMaxRows);
            obj.Properties.Set("DefaultBufferSize", dataFlow.DefaultBufferSize);
            obj.Properties.Set("EngineThreads", dataFlow.EngineThreads);
            obj.Properties.Set("RunInOptimizedMode", dataFlow.RunInOptimizedMode);
            return obj;
        }

        private static bool IsCorrectEventHandler(XElement x, string id)
        {
            // Compares the design-time-name child attribute with the handler ID, ignoring case.
            var value = x.GetChildAttributeValue("design-time-name");

            return String.Equals(value, id, StringComparison.OrdinalIgnoreCase);
        }

        private static void AddDtsContainerChildren(ICarbonObject parent, DtsContainer container, ISet<string> existingVariables, IFilterProvider filterProvider)
        {
            var expressionableObject = container as IDTSPropertiesProvider;

            // Expressions and logging options are added first, each skipped when null.
            parent.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<PropertyExpression>(GetExpressionCollection(expressionableObject, filterProvider), "Expressions", CarbonObjectMapper.MapPropertyExpression, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            parent.AddIfNotNull(CarbonObjectMapper.MapLoggingOptions(container.LoggingOptions, filterProvider));
            var allVariableCarbonObject = new CarbonObject("Variables", typeof(Microsoft.SqlServer.Dts.Runtime.Variables));

            // Lists only non-system variables whose ID is not already known. Each ID is then added
            // to the shared set, so nested containers do not repeat it.
            foreach (var variable in container.Variables.OfType<Variable>().Where(variable => !existingVariables.Contains(variable.ID) && !variable.SystemVariable))
            {
                allVariableCarbonObject.AddIfNotNull(CreateSsisVariableObject(variable));
                existingVariables.Add(variable.ID);
            }

            // The Variables collection is always added, even when it is empty.
            parent.Add(allVariableCarbonObject);
            parent.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<LogEntryInfo>(container.LogEntryInfos, "LogEntryInfos", CarbonObjectMapper.MapLogEntryInfo, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));

            // Containers that implement IDTSPropertiesProvider stop here, and the general
            // container properties below are not set for them.
            if (expressionableObject != null)
                return;

            parent.Properties.Set("LocaleID", container.LocaleID);
            parent.Properties.Set("Disable", container.Disable);
            parent.Properties.SetEnum("ForceExecutionResult", container.ForceExecutionResult);
            parent.Properties.Set("ForceExecutionValue", container.ForceExecutionValue);
            // ForcedExecutionValue is stored with its runtime type and its ToString text.
            parent.Properties.Set(new CarbonProperty("ForcedExecutionValue", container.ForcedExecutionValue.GetType(), container.ForcedExecutionValue.ToString()));
            parent.Properties.Set("FailPackageOnFailure", container.FailPackageOnFailure);
            parent.Properties.Set("FailParentOnFailure", container.FailParentOnFailure);
            parent.Properties.Set("MaximumErrorCount", container.MaximumErrorCount);
            parent.Properties.SetEnum("IsolationLevel", container.IsolationLevel);
            parent.Properties.SetEnum("LoggingMode", container.LoggingMode);
            parent.Properties.Set("DelayValidation", container.DelayValidation);
        }

        private static ICarbonObject CreateSsisVariableObject(Variable variable)
        {
            // The name comes from the Strings.SsisReader_VariableFormat string with the variable's
            // namespace and name. DataType is stored as its integer value.
            var variableObject = SsisTaskCatalog.CreateCarbonObject<Variable>(variable, x => string.Format(CultureInfo.InvariantCulture, Strings.SsisReader_VariableFormat, x.Namespace, x.Name));

            variableObject.Properties.Set("DataType", (int)variable.DataType);

            // Ensures every variable object has a Value property, defaulting to an empty string of
            // type object.
            if (!variableObject.Properties.HasProperty("Value"))
            {
                variableObject.Properties.Set(new CarbonProperty("Value", typeof(object), string.Empty));
            }

            return variableObject;
        }

        private static ICarbonObject CreateObject<T>(T forObject, IEnumerable<string> variables, RenderContext context, IFilterProvider filterProvider) where T : class, IDTSName
        {
            // Returns null when the catalog cannot build an object for this type. The variable set
            // is copied, so additions stay local to this object.
            var tempObject = SsisTaskCatalog.CreateCarbonObject<T>(forObject);
            var existingVariables = new HashSet<string>(variables);

            if (tempObject == null)
            {
                return null;
            }

            // Events providers get event handlers plus container children; other containers get
            // container children only. Sequences then also get executables and constraints.
            if (forObject is EventsProvider eventsProvider)
                AddEventsProviderChildren(tempObject, eventsProvider, existingVariables, context, filterProvider);
            else if (forObject is DtsContainer container)
                AddDtsContainerChildren(tempObject, container, existingVariables, filterProvider);

            if (forObject is IDTSSequence dtsSequence)
                AddIDTSSequenceChildren(tempObject, dtsSequence, existingVariables, context, filterProvider);

            // Log providers, connection managers and enumerator hosts additionally get their
            // property expressions.
            if (forObject is LogProvider logProvider)
                tempObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<PropertyExpression>(GetExpressionCollection(logProvider, filterProvider), "Expressions", CarbonObjectMapper.MapPropertyExpression, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
            else if (forObject is ConnectionManager connectionManager)
                tempObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<PropertyExpression>(GetExpressionCollection(connectionManager, filterProvider), "Expressions", CarbonObjectMapper.MapPropertyExpression, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));

            if (forObject is ForEachEnumeratorHost enumeratorHost)
                tempObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<PropertyExpression>(GetExpressionCollection(enumeratorHost, filterProvider), "Expressions", CarbonObjectMapper.MapPropertyExpression, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));

            return tempObject;
        }

        /// <summary>
        /// Per-package state that is shared while one package is read: the renderer, the owning
        /// package, and dictionaries of data flow images and annotations keyed by data flow Id.
        /// </summary>
        private class RenderContext
        {
            private readonly IPackageRenderer _renderer;
            private readonly Package _owningPackage;

            public RenderContext(Package owningPackage)
            {
                _renderer = new Ssis2012PackageRenderer();
                _owningPackage = owningPackage;
                DataFlowImages = new Dictionary<Guid, string>();
                DataFlowAnnotations = new Dictionary<Guid, IList<string>>();
                // The layout cache is created empty and compares keys ignoring case. Event handler
                // diagrams are drawn only when it is present.
                LayoutCache = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            }

            public IDictionary<Guid, IList<string>> DataFlowAnnotations { get; }

            public IDictionary<Guid, string> DataFlowImages { get; }

            public IDictionary<string, string> LayoutCache { get; }

            public IPackageRenderer Renderer
            {
                get { return _renderer; }
            }

            public Package OwningPackage
            {
                get { return _owningPackage; }
            }
        }
    }
}
