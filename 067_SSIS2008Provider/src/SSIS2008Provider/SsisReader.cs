/*
 * Reads SSIS packages from files, folders, projects, solutions, SQL Server instances and package
 * stores, and builds a tree of CarbonObject nodes that mirrors each package's control flow, data
 * flow, variables, connections, configurations and rendered diagrams. ReadObjects walks each root
 * FileSystemObject and copies its passwords into a lookup. AddChild then dispatches on the
 * location type to the folder, project, solution and instance handlers, which recurse back into
 * AddChild. Package files are loaded under a process-wide lock and handed to ReadPackageObject,
 * whose static helpers walk the SSIS object model. GetReadableFileSystemObjects reuses the same
 * walk with a BrowseSkeletonFilterProvider, so packages become placeholders tagged with their
 * path, and it restores the swapped instance state in a finally block.
 */
#define CODE_ANALYSIS

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml;
using System.Xml.Linq;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Providers.Ssis.Interfaces;
using GarbeNix.Common.Wrappers;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.UI.Activities;
using DtsObject = Microsoft.SqlServer.Dts.Runtime.DtsObject;
using TaskHost = Microsoft.SqlServer.Dts.Runtime.TaskHost;
using GarbeNix.Common.Providers.Ssis;
using GarbeNix.UI.Sql.Properties;
using GarbeNix.UI.Helper;
using FileSystemObject = GarbeNix.Common.Wrappers.FileSystemObject;
using SSIS2008Provider.Parser;
using PackageCrypto;
using App;
using GarbeNix.Common.Providers.Ssis2017;

namespace SSIS2008Provider
{
	[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Blame the SSIS guys.")]
	[Localizable(false)]
	public class SsisReader : ObjectReaderBase, ISsisReader
	{
		private static readonly log4net.ILog Logger = log4net.LogManager.GetLogger(typeof(SsisReader).FullName);
		/// <summary>
		/// Roots walked by ReadObjects, one ProcessRootItem call each. GetReadableFileSystemObjects
		/// replaces this list for its own pass and puts the old list back afterwards.
		/// </summary>
		private List<FileSystemObject> _objectsToRead;
		private static IPackageHelper PackageHelper;

		/// <summary>
		/// Only SQL Server version accepted by the folder and instance child filters. Unknown
		/// versions are admitted separately by each of those filters.
		/// </summary>
		private static readonly SqlServerVersion[] Version = new[] { SqlServerVersion.Sql2008 };

		/// <summary>
		/// Divisor for the percentage sent to OnProgressUpdated. Progress is only reported while
		/// this is above zero, so the division cannot be by zero.
		/// </summary>
		private int _packageCount;
		/// <summary>
		/// Running total of packages read across the whole walk, not reset per folder. It is the
		/// numerator of the progress percentage.
		/// </summary>
		private int _packagesRead;
		private int _executableTemplatesRead;
		/// <summary>
		/// Per-parent counter for the "n of m" package message. ResetPackageCount sets it back to
		/// zero whenever a folder, project, solution or instance is entered.
		/// </summary>
		private int _currentParentPackagesRead;
		private int _currentExecutableTemplatesRead;
		private int _currentExecutableTemplatesCount;
		/// <summary>
		/// Number of package files directly under the current parent, as counted by
		/// ResetPackageCount. It is used as the "m" in the package progress message.
		/// </summary>
		private int _currentParentPackagesCount;

		/// <summary>
		/// Static, so package loads are serialized across every SsisReader in the process, not just
		/// within one reader.
		/// </summary>
		private static readonly object FileLock = new object();
		/// <summary>
		/// Maps an SSIS package ID to the FileSystemObject of its ".designer" file. It is static
		/// and shared by all readers, and nothing in this class removes entries, so a later package
		/// with the same ID overwrites the earlier one.
		/// </summary>
		private static readonly Dictionary<string, FileSystemObject> PackageDesigners = new Dictionary<string, FileSystemObject>();

		/// <summary>
		/// Property written onto placeholder packages during the skeleton pass.
		/// GetReadableFileSystemObjects collects its values to learn which package files survive
		/// filtering.
		/// </summary>
		private const string FullPathKey = "$$ReaderInternal_FullPath$$";

		/// <summary>
		/// Stamped on every CarbonObjectRoot this reader creates.
		/// </summary>
		private static Guid ProviderUniqueId
		{
			get { return SSIS2008CarbonProviderEntry.UniqueId; }
		}

		/// <summary>
		/// Case-insensitive map from a full path to its password. ProcessRootItem fills it and
		/// AssociatePackageWithDesigner reads it. Entries persist across root items, so a password
		/// registered under one root also reaches a later root's object with the same path.
		/// </summary>
		private readonly Dictionary<string, string> _passwordLookup = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
		/// <summary>
		/// Message node passed to root items. ReadObjects sets it, and GetReadableFileSystemObjects
		/// saves and restores it around its own pass.
		/// </summary>
		private ActivityMessageNode _currentMessageNode;
		/// <summary>
		/// When true, FinalizeRoot does not apply the pre-filter transform. The skeleton pass sets
		/// it because it applies that transform itself after the read.
		/// </summary>
		private bool _skipFinalTransform;

		/// <summary>
		/// The input sequence is copied into a list, so it is enumerated only once here. The static
		/// PackageHelper is overwritten by each new reader, so the most recently constructed
		/// reader's helper is the one held.
		/// </summary>
		public SsisReader(IEnumerable<FileSystemObject> objectsToRead, IFilterProvider filterProvider, IPackageHelper packageHelper)
			: base(filterProvider, new DummyReferenceResolver())
		{
			_objectsToRead = new List<FileSystemObject>(objectsToRead);
			PackageHelper = packageHelper;
		}

		#region GetObjects Methods
		/// <summary>
		/// Reads the item as a package, so ReadPackageObject updates the package counters and the
		/// package progress message.
		/// </summary>
		private void AddChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
		{
			AddChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider, true);
		}

		/// <summary>
		/// Same as AddChild, but the item is read as an executable template, which uses the
		/// template counters and the template message instead of the package ones.
		/// </summary>
		private void AddTemplateChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
		{
			AddChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider, false);
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exception types unknown.")]
		private void AddChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider, bool isPackage)
		{
			try
			{
				// File and SqlServer items are single packages. Instance, folder, project and
				// solution items create a virtual container and recurse back into this method for
				// their children.
				switch (fileSystemObject.SsisLocationType)
				{
					case FileSystemObjectType.File:
					case FileSystemObjectType.SqlServer:
						Logger.InfoFormat("Adding file child '{0}'", fileSystemObject.FullPath);
						// Items whose location is an SSIS project take a separate path and skip
						// the password check and loading below.
						if (fileSystemObject.Location == PackageLocation.SsisProject)
						{
							AddCompiledProjectChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
							break;
						}
						// this has never been updated to work with projects
						bool isFilterProvide = filterProvider is BrowseSkeletonFilterProvider;
						// Despite its name, true here means the item is skipped without loading
						// it.
						bool isDecrypted = false;

						// If no password was given, a package protected with a password is not
						// loaded and is left out silently. This covers
						// EncryptSensitiveWithPassword from any location, and
						// EncryptAllWithPassword only for the SqlServer or SqlPackageStore locations. Loading
						// it could throw or block on a password prompt. Other protection levels
						// still load without a password.
						if ((!isFilterProvide) && String.IsNullOrEmpty(fileSystemObject.Password))
						{
							// we cannot and should not attempt to decrypt an object with an empty password
							// this will often result in exceptions being thrown or worse blocking the application on modal dialogs.
							var isSql = fileSystemObject.Location == PackageLocation.SqlServer || fileSystemObject.Location == PackageLocation.SqlPackageStore;
							isDecrypted = fileSystemObject.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptSensitiveWithPassword
										  || (fileSystemObject.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptAllWithPassword && isSql);
						}

						// Files that are neither packages nor executable templates fall through
						// silently and add nothing to the tree.
						if (!isDecrypted && SsisSourceProviderBase.IsPackageOrExecutableTemplate(fileSystemObject))
						{
							try
							{
								// The filter sees the name with its ".dtsx" suffix cut off, and a
								// null filter includes everything.
								if (filterProvider == null
									|| filterProvider.ShouldIncludeObject(
										typeof(Package).FullName, // this argument was ignored by the provider so we just pass the package type
										OriginalPackageName(fileSystemObject.Name),
										parent))
								{
									if (isFilterProvide)
									{
										// The placeholder records the file's full path under
										// FullPathKey, so the skeleton pass can map surviving
										// nodes back to files without loading any package.
										ICarbonObject virtualPackage = CreateVirtualPackage(OriginalPackageName(fileSystemObject.Name));
										virtualPackage.Properties.Set(FullPathKey, fileSystemObject.FullPath);
										parent.Add(virtualPackage);
									}
									else
									{
										// The loaded SSIS package is disposed when this block
										// ends, after ReadPackage or ReadPackageTemplate has built
										// its object from it.
										using (Package package = LoadPackage(fileSystemObject))
										{
											// This must run before the read, because
											// ReadPackageObject looks up the designer in
											// PackageDesigners by this package's ID.
											AssociatePackageWithDesigner(fileSystemObject.FullPath, package);
											ICarbonObject packageObject = isPackage
																			  ? ReadPackage(package, variables, currentMessageNode, parent, filterProvider,
																							OriginalPackageName(fileSystemObject.Name))
																			  : ReadPackageTemplate(package, variables, currentMessageNode, parent, filterProvider,
																									OriginalPackageName(
																										fileSystemObject.Name));
											// The location prefix is only added if reading did not
											// already set it. For example, a file item gets
											// "file:" followed by its full path, and SqlServer,
											// SqlPackageStore and SsisServer items get "sql:". Any
											// other location leaves the property unset.
											if (!packageObject.Properties.HasProperty("PackageLocation"))
											{
												switch (fileSystemObject.Location)
												{
													case PackageLocation.FileSystem:
													case PackageLocation.File:
														packageObject.Properties.Set("PackageLocation",
																					 String.Concat("file:", fileSystemObject.FullPath));
														break;

													case PackageLocation.SqlServer:
													case PackageLocation.SqlPackageStore:
													case PackageLocation.SsisServer:
														packageObject.Properties.Set("PackageLocation",
																					 String.Concat("sql:", fileSystemObject.FullPath));
														break;
												}
											}
										}
									}
								}
							}
							catch (OutOfMemoryException)
							{
								// Out-of-memory is rethrown rather than turned into a message on
								// the node.
								throw;
							}
							catch (ThreadAbortException)
							{
								// Thread aborts are rethrown rather than turned into a message on
								// the node.
								throw;
							}
							catch (DtsException dtsException)
							{
								// This one DTS error code is reported as the localized
								// incorrect-password message. Every other DtsException is added to
								// the node as it is.
								if (dtsException.ErrorCode == -1073659849L)
								{
									currentMessageNode.Add(Strings.SsisReader_The_package_could_not_be_loaded_because_the_package_password_was_incorrect_,
														   StatusMessageType.Error);
								}
								else
								{
									currentMessageNode.Add(dtsException);
								}
							}
							catch (Exception exception)
							{
								currentMessageNode.Add(exception);
							}
						}
						break;

					// The instance handler picks between the SQL Server and package store aliases
					// based on the item's Location.
					case FileSystemObjectType.SqlServerInstance:
						Logger.InfoFormat("Adding sql server instance child '{0}'", fileSystemObject.FullPath);
						AddSqlServerInstanceChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
						break;
					case FileSystemObjectType.Folder:
						Logger.InfoFormat("Adding folder child '{0}'", fileSystemObject.FullPath);
						AddFolderChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
						break;
					case FileSystemObjectType.SsisProject:
						Logger.InfoFormat("Adding project child '{0}'", fileSystemObject.FullPath);
						AddProjectChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
						break;
					case FileSystemObjectType.SsisSolution:
						Logger.InfoFormat("Adding solution child '{0}'", fileSystemObject.FullPath);
						AddSolutionChild(fileSystemObject, parent, variables, currentMessageNode, filterProvider);
						break;
				}
			}
			catch (Exception exception)
			{
				currentMessageNode.Add(exception);
			}
		}

		/// <summary>
		/// Looks for a sibling file named after the package with ".designer" appended; for example,
		/// "Load.dtsx" is paired with "Load.dtsx.designer". If no such file exists, nothing is
		/// recorded.
		/// </summary>
		private void AssociatePackageWithDesigner(string packageFullPath, Package package)
		{
			var designerFullPath = packageFullPath + ".designer";
			if (!File.Exists(designerFullPath)) // have to check package for Ssis2000
			{
				return; //no designer or it is SSIS 2000
			}

			var designerFile = new FileInfo(designerFullPath);
			// convert designer to corresponding fileSystemObject
			var fileSystemDesigner = new FileSystemObject(
				designerFile.FullName, designerFile.Name, designerFile.Length, FileSystemObjectType.File, designerFile.CreationTime,
				designerFile.LastWriteTime, false);

			string password;
			// The designer inherits the package's password from the lookup, so it can later be
			// loaded the same way the package was.
			if (_passwordLookup.TryGetValue(packageFullPath, out password))
			{
				fileSystemDesigner.Password = password;
			}
			// Keyed by package ID, so ReadPackageObject can find the designer from the loaded
			// Package alone.
			PackageDesigners[package.ID] = fileSystemDesigner;
		}

		/// <summary>
		/// Cuts the name at the first ".dtsx", ignoring case. "Load.dtsx" gives "Load" and
		/// "Load.DTSX.bak" gives "Load". A name with no match, or one that starts with ".dtsx"
		/// (index 0), is returned unchanged.
		/// </summary>
		private static string OriginalPackageName(string maybeMutatedName)
		{
			var dtsxIndex = maybeMutatedName.IndexOf(".dtsx", StringComparison.OrdinalIgnoreCase);

			if (dtsxIndex < 1)
			{
				return maybeMutatedName;
			}

			return maybeMutatedName.Substring(0, dtsxIndex);

		}

		// Add children for the current Project node (supports SQL Server 2012, CTP3 version).
		[SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "variables", Justification = "Is used in 2012+")]
		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exception types unknown.")]
		[SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "currentMessageNode", Justification = "Is used in 2012+")]
		[SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic", Justification = "Cannot be static in 2012+")]
		[SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Cannot dispose the project source stream otherwise IS complains")]
		[SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "fileSystemObject", Justification = "Is used in 2012+")]
		[SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "parent", Justification = "Is used in 2012+")]
		[SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "filterProvider", Justification = "Is used in 2012+")]
		private void AddCompiledProjectChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
		{
		}

		// Add children for the current Project node.
		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exception types unknown.")]
		[SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic", Justification = "Cannot be static in 2012+")]
		private void AddProjectChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
		{
			// Unlike the folder and solution handlers, no filter check is made for the project
			// itself, and every child goes through AddChild as a package.
			ResetPackageCount(fileSystemObject);
			ResetExecutableTemplateCount(fileSystemObject);

			// Progress messages for the project's packages nest under this node.
			var projectNode = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_project___0_____, fileSystemObject.Name), StatusMessageType.Info);

			// The project becomes a Project object with a Packages collection. The children are
			// attached to that collection, not to the project.
			var projectObject = new CarbonObject(fileSystemObject.Name, "Carbon.Virtual.Ssis.Project");
			parent.Add(projectObject);
			projectObject.Properties.Set("ProjectName", fileSystemObject.Name);
			projectObject.Properties.Set("FullPath", fileSystemObject.FullPath);

			var packagesObject = new CarbonObject("Packages", "Carbon.Virtual.Ssis.PackageCollection");
			projectObject.Add(packagesObject);

			fileSystemObject.Children.Each(x => AddChild(x, packagesObject, variables, projectNode, filterProvider));
		}

		// Add virtual executable templates to the specified new parent.
		[SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "filterProvider", Justification = "Is used in 2016+")]
		[SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "fileSystemObject", Justification = "Is used in 2016+")]
		[SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic", Justification = "Cannot be static in 2012+")]
		[SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "variables", Justification = "Is used in 2016+")]
		[SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "newParent", Justification = "Is used in 2016+")]
		[SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "messageNode", Justification = "Is used in 2016+")]
		private void AddExecutableTemplates(FileSystemObject fileSystemObject, IEnumerable<string> variables, IFilterProvider filterProvider, ActivityMessageNode messageNode, CarbonObject newParent)
		{
			// no-op
		}

		// Add children for the current Solution node.
		private void AddSolutionChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
		{
			// A solution excluded by the filter adds nothing, and its projects are never visited.
			if (filterProvider != null && !filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Solution", fileSystemObject.Name, parent))
			{
				return;
			}

			ResetPackageCount(fileSystemObject);
			ResetExecutableTemplateCount(fileSystemObject);

			// Messages for the solution's projects nest under this node.
			var solutionNode = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_solution___0_____, fileSystemObject.Name), StatusMessageType.Info);

			var solutionObject = new CarbonObject(fileSystemObject.Name, "Carbon.Virtual.Ssis.Solution");
			solutionObject.Properties.Set("SolutionName", fileSystemObject.Name);
			solutionObject.Properties.Set("FullPath", fileSystemObject.FullPath);
			parent.Add(solutionObject);

			// Projects are attached under a Projects collection object, not directly under the
			// solution.
			var projectsObject = new CarbonObject("Projects", "Carbon.Virtual.Ssis.ProjectCollection");
			solutionObject.Add(projectsObject);

			fileSystemObject.Children.Each(x => AddChild(x, projectsObject, variables, solutionNode, filterProvider));
		}

		// Add children for the current Folder node.
		private void AddFolderChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
		{
			// A folder excluded by the filter is skipped together with everything beneath it.
			if (filterProvider != null && !filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Folder", fileSystemObject.Name, parent))
			{
				return;
			}

			ResetPackageCount(fileSystemObject);
			ResetExecutableTemplateCount(fileSystemObject);

			var folderNode = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_folder___0_____, fileSystemObject.Name), StatusMessageType.Info);

			var folderObject = new CarbonObject(fileSystemObject.Name, "Carbon.Virtual.Ssis.Folder");
			folderObject.Properties.Set("FullPath", fileSystemObject.FullPath);
			parent.Add(folderObject);

			// Folder children are kept when their version is Sql2008 or unknown for its password encryption. Subfolders are
			// always kept, so the filter is applied again at each level. A name-only read keeps
			// everything.
			Func<FileSystemObject, bool> projectFilter = x => Version.Contains(x.SqlServerVersion) || x.SqlServerVersion == SqlServerVersion.UnknownDueToPasswordEncryption;
			// In the skeleton pass every child is kept, so the version check cannot hide files
			// from GetReadableFileSystemObjects.
			if (filterProvider is BrowseSkeletonFilterProvider)
			{
				projectFilter = x => true;
			}

			fileSystemObject.Children
				.Where(x => x.SsisLocationType == FileSystemObjectType.Folder || projectFilter(x))
				.Each(x =>
						  {
							  // Children recognized as executable templates are read as templates,
							  // and everything else is read as a package or container.
							  if (SsisSourceProviderBase.IsExecutableTemplate(x))
							  {
								  AddTemplateChild(x, folderObject, variables, folderNode, filterProvider);
							  }
							  else
							  {
								  AddChild(x, folderObject, variables, folderNode, filterProvider);
							  }
						  });
		}

		// Add children for the current SqlServerInstance node.
		private void AddSqlServerInstanceChild(FileSystemObject fileSystemObject, ICarbonObject parent, IEnumerable<string> variables, ActivityMessageNode currentMessageNode, IFilterProvider filterProvider)
		{
			// Any Location other than SqlServer is treated as a package store, both for the
			// message and for the object alias.
			bool isSql = fileSystemObject.Location == PackageLocation.SqlServer;
			string message = isSql ? Strings.SsisReader_Reading_SQL_Server___0_____ : Strings.SsisReader_Reading_package_store___0_____;
			var objectAlias = isSql ? "Carbon.Virtual.Ssis.SqlServer" : "Carbon.Virtual.Ssis.PackageStore";
			if (filterProvider != null && !filterProvider.ShouldIncludeObject(objectAlias, fileSystemObject.Name, parent))
			{
				return;
			}

			ResetPackageCount(fileSystemObject);
			ResetExecutableTemplateCount(fileSystemObject);

			var sqlServerInstanceNode = currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture, message, fileSystemObject.Name), StatusMessageType.Info);

			var sqlServerInstanceObject = new CarbonObject(fileSystemObject.Name, objectAlias);
			sqlServerInstanceObject.Properties.Set("FullPath", fileSystemObject.FullPath);
			// The instance name is the DataSource parsed from the connection string. A malformed
			// string makes SqlConnectionStringBuilder throw, which AddChild's outer catch records
			// on the message node.
			sqlServerInstanceObject.Properties.Set("InstanceName", new SqlConnectionStringBuilder(fileSystemObject.ConnectionString).DataSource);
			parent.Add(sqlServerInstanceObject);

			// This filter also admits the plain Unknown version, and unlike the folder filter it
			// has no folder exception and no skeleton-pass override.
			fileSystemObject.Children.Where(x => Version.Contains(x.SqlServerVersion) || x.SqlServerVersion == SqlServerVersion.UnknownDueToPasswordEncryption || x.SqlServerVersion == SqlServerVersion.Unknown)
				.Each(x =>
						  {
							  if (SsisSourceProviderBase.IsExecutableTemplate(x))
							  {
								  AddTemplateChild(x, sqlServerInstanceObject, variables, sqlServerInstanceNode, filterProvider);
							  }
							  else
							  {
								  AddChild(x, sqlServerInstanceObject, variables, sqlServerInstanceNode, filterProvider);
							  }
						  });
		}

		/// <summary>
		/// Counts only the direct File or SqlServer children that are packages; templates are
		/// excluded. For example, a folder with three package files and a subfolder holding five
		/// gives a count of 3.
		/// </summary>
		private void ResetPackageCount(FileSystemObject fileSystemObject)
		{
			// This count is not recursive it assumes that the children have been identified (if they are folders).
			_currentParentPackagesRead = 0;
			// Children are not descended into, so packages inside subfolders are counted when that
			// subfolder is entered.
			_currentParentPackagesCount = fileSystemObject.Children.Count(x => (x.SsisLocationType == FileSystemObjectType.SqlServer || x.SsisLocationType == FileSystemObjectType.File)
																			   && SsisSourceProviderBase.IsPackage(x));
		}

		// Reset executable template count.
		[SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic", Justification = "Used in 2016+")]
		[SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "fileSystemObject", Justification = "Used in 2016+")]
		private void ResetExecutableTemplateCount(FileSystemObject fileSystemObject)
		{
			// no-op
		}
		#endregion

		#region ObjectReaderBase Methods
		/// <summary>
		/// Normal read entry point. It uses the base class's root message node for progress
		/// reporting.
		/// </summary>
		protected override ICarbonObjectRoot ReadObjectsInternal(IFilterProvider preFilterProvider, IReferenceResolver referenceResolver)
		{
			return ReadObjects(preFilterProvider, referenceResolver, RootMessageNode);
		}
		#endregion

		#region ISsisReader Methods
		/// <summary>
		/// Returns the full paths of the package files that would survive preFilterProvider,
		/// without loading any package. It does this by running a skeleton read that produces
		/// placeholder packages and then filtering that skeleton tree.
		/// </summary>
		public ISet<string> GetReadableFileSystemObjects(IFilterProvider preFilterProvider, IList<FileSystemObject> fileSystemObjects)
		{
			// The message node, filter provider, skip flag and object list are all saved, so the
			// finally block can put the reader back exactly as it was.
			var oldMessageNode = _currentMessageNode;
			var oldFilterProvider = GetFilterProvider();

			var oldSkip = _skipFinalTransform;

			var oldObjectsToRead = _objectsToRead;

			try
			{
				SetFilterProvider(new BrowseSkeletonFilterProvider(Enumerable.Empty<string>()));
				_skipFinalTransform = true;
				_objectsToRead = fileSystemObjects.ToList();
				// A null message node is passed here, so this pass reports no progress.
				// BrowseSkeletonFilterProvider makes AddChild create placeholder packages instead of
				// loading them.
				var root = ReadObjects(GetFilterProvider(), new ReferenceResolver(), null);

				// The pre-filter is applied here rather than in FinalizeRoot, which is suppressed
				// by _skipFinalTransform, so the transform runs only once.
				if (preFilterProvider != null)
				{
					TreeTransformer.Transform(root, preFilterProvider);
				}

				// Only placeholder packages carry FullPathKey, so this yields the paths of
				// packages still in the tree, and the HashSet collapses duplicates.
				var allDescendents = root.GetAllDescendents().Where(x => x.Properties.HasProperty(FullPathKey)).Select(x => x.Properties.GetString(FullPathKey));

				return new HashSet<string>(allDescendents);
			}
			finally
			{
				// Restoring in finally keeps a normal read correct after this method, even if the
				// skeleton read throws.
				_objectsToRead = oldObjectsToRead;
				SetFilterProvider(oldFilterProvider);
				_skipFinalTransform = oldSkip;
				_currentMessageNode = oldMessageNode;
			}

		}
		#endregion

		private ICarbonObjectRoot ReadObjects(IFilterProvider preFilterProvider, IReferenceResolver referenceResolver, ActivityMessageNode rootMessageNode)
		{
			// Stored in a field because ProcessRootItem reads the node from there rather than as a
			// parameter.
			_currentMessageNode = rootMessageNode;

			// A new source provider is created for each read and is used only to assign SQL Server
			// versions to the roots.
			var sourceProvider = new SsisSourceProvider();
			var root = new CarbonObjectRoot(ResourceStrings.SsisReader_Objects_Label, typeof(Package), ProviderUniqueId);
			_objectsToRead.Each(x =>
									{
										sourceProvider.AssignSqlServerVersion(x, true);
										// IsSqlServerVersionKnown compares enum values
										// numerically, so every version ordered at or above
										// Sql2000 counts as known and anything ordered below it,
										// such as Unknown or UnknownDueToPasswordEncryption, does not.
										// AssignSqlServerVersion must run first, because this flag
										// reads the version it assigns.
										x.IsSqlServerVersionKnown = (int)x.SqlServerVersion >= (int)SqlServerVersion.Sql2000;
										// By this point each root has its version and known flag
										// set, so the folder and instance filters can rely on
										// them.
										ProcessRootItem(x, root, preFilterProvider);
									});

			// If we have only a single root node just return that root.
			var _root = FinalizeRoot(preFilterProvider, root);
			// References are created only after the whole tree, including the final transform, is
			// built.
			referenceResolver.CreateReferences();
			return _root;
		}

		/// <summary>
		/// With exactly one top-level child, that child is written out and read back, which yields
		/// a root built from the child instead of the wrapper created in ReadObjects.
		/// </summary>
		private ICarbonObjectRoot FinalizeRoot(IFilterProvider preFilterProvider, ICarbonObjectRoot root)
		{
			if (root.Count == 1)
			{
				root = CarbonReader.ConvertTree(CarbonWriter.ConvertTree(root.First()));
			}

			// Skipped during the skeleton pass, whose caller applies the filter itself.
			if (preFilterProvider != null && !_skipFinalTransform)
			{
				TreeTransformer.Transform(root, preFilterProvider);
			}
			return (root);
		}

		/// <summary>
		/// Propagates passwords to every descendant whose path has one, then reads the root either
		/// as a template or through the general dispatcher.
		/// </summary>
		private void ProcessRootItem(FileSystemObject fileSystemObject, ICarbonObject rootObject, IFilterProvider preFilterProvider)
		{
			// Starts empty, so the root item's reads treat no variable as already emitted.
			var passwordVariables = new HashSet<string>();

			fileSystemObject.DescendantsRequiringPasswords.Each(
				x =>
					{
						// A later entry for the same path, compared case-insensitively, replaces
						// the earlier password.
						_passwordLookup[x.FullPath] = x.Password;
					});

			fileSystemObject.GetAllDescendants().Each(
				descendent =>
					{
						string password;
						// Every descendant whose path is in the lookup gets that password, even
						// when it was not itself marked as requiring one.
						if (_passwordLookup.TryGetValue(descendent.FullPath, out password))
						{
							descendent.Password = password;
						}
					});

			if (SsisSourceProviderBase.IsExecutableTemplate(fileSystemObject))
			{
				AddTemplateChild(fileSystemObject, rootObject, passwordVariables, _currentMessageNode, preFilterProvider);
				return;
			}

			AddChild(fileSystemObject, rootObject, passwordVariables, _currentMessageNode, preFilterProvider);
		}
		#region SSIS Methods
		private ICarbonObject ReadPackage(Package package, IEnumerable<string> existingVariables, ActivityMessageNode currentMessageNode, ICollection<ICarbonObject> parentCollection, IFilterProvider filterProvider, string originalPath)
		{
			return ReadPackageObject(package, existingVariables, currentMessageNode, parentCollection, filterProvider, originalPath, true);
		}

		private ICarbonObject ReadPackageTemplate(Package package, IEnumerable<string> existingVariables, ActivityMessageNode currentMessageNode, ICollection<ICarbonObject> parentCollection, IFilterProvider filterProvider, string originalPath)
		{
			return ReadPackageObject(package, existingVariables, currentMessageNode, parentCollection, filterProvider, originalPath, false);
		}

		/// <summary>
		/// Adds a virtual package to the parent and fills it from the SSIS package, then records
		/// executable-template references found in the package's designer file.
		/// </summary>
		private ICarbonObject ReadPackageObject(Package sourcePackage, IEnumerable<string> existingVariables, ActivityMessageNode currentMessageNode, ICollection<ICarbonObject> parentCollection, IFilterProvider filterProvider, string packageName, bool isPackage)
		{
			if (isPackage)
			{
				_packagesRead++;
				_currentParentPackagesRead++;
				// Message shows, for example, "Load (2 of 5)" when the second of five packages in
				// the current parent is read.
				currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_package___0_____1__of__2_____, packageName, _currentParentPackagesRead, _currentParentPackagesCount), StatusMessageType.Info);
			}
			else
			{
				_executableTemplatesRead++;
				_currentExecutableTemplatesRead++;
				currentMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Strings.SsisReader_Reading_template___0_____1__of__2_____, packageName, _currentExecutableTemplatesRead, _currentExecutableTemplatesCount), StatusMessageType.Info);
			}
			var package = CreateVirtualPackage(packageName);
			// The virtual package is attached before its content is read, so it stays in the tree
			// even when the filter excludes its content.
			parentCollection.Add(package);
			// The filter is asked with placeholder type and name, and only the package object
			// itself carries meaning for the decision.
			if (filterProvider == null || filterProvider.ShouldIncludeObject("DummyType", "DummyName", package))
			{
				ReadPackageContent(sourcePackage, existingVariables, package, filterProvider);
			}
			if (this._packageCount > 0)
			{
				// Integer percentage; for example, 3 packages read out of 8 gives 37. This is
				// reported for templates too, though only packages advance the numerator.
				OnProgressUpdated(_packagesRead * 100 / _packageCount);
			}
			if (PackageDesigners.ContainsKey(sourcePackage.ID))
			{
				// The designer may have been moved or deleted since AssociatePackageWithDesigner
				// ran, in which case no template references are added.
				if (!File.Exists(PackageDesigners.FirstOrDefault(x => x.Key == sourcePackage.ID)
								 .Value.FullPath))
				{
					return package; // most likely SSIS 2000 package
				}
				var templateReferencesCollection = new CarbonObject("TemplateReferences", "Carbon.Virtual.Ssis.ExecutableTemplates.ReferenceCollection");
				package.Add(templateReferencesCollection);
				// The designer is loaded as a package and read in full by the static ReadPackage.
				// Every object whose CreationName is SSIS.ReplacementTask is then taken as a
				// template reference.
				var templateReferences =
					ObjectPathResolver.FindObjectsByPath(ReadPackage(LoadPackage(PackageDesigners.FirstOrDefault(x => x.Key == sourcePackage.ID).Value), filterProvider),
														 @"//[@CreationName == ""SSIS.ReplacementTask""]").ToList(); // Task
				templateReferencesCollection.Properties.Set("Count", templateReferences.Count); // Note: This is not compared to the SSIS version, designer file will have all
				foreach (var templateReference in templateReferences)
				{
					var templateReferenceObject = new CarbonObject(templateReference.ObjectName, "Carbon.Virtual.Ssis.ExecutableTemplates.Reference");
					templateReferenceObject.Properties.Set("ID", templateReference.Properties.GetString("ID")); // instance specific, not unique
					templateReferenceObject.Properties.Set("RefId", templateReference.Properties.GetString("RefId")); // full hierarchy path specific, not unique
					// VersionGUID is read from the reference's InstanceData child, and the
					// InstanceData/Connections object is moved under the new reference object.
					templateReferenceObject.Properties.Set("VersionGUID", templateReference.GetObjectByPath("InstanceData").Properties.GetString("VersionGUID"));
					var connections = templateReference.GetObjectByPath("InstanceData/Connections");
					templateReferenceObject.Add(connections);
					templateReferencesCollection.Add(templateReferenceObject);
				}
			}
			return package;
		}

		// Read the specified package.
		public static ICarbonObjectRoot ReadPackage(Package package, IFilterProvider filterProvider)
		{
			if (package == null)
			{
				throw new ArgumentNullException("package");
			}

			var rootObject = new CarbonObjectRoot(package.Name, typeof(Package), ProviderUniqueId);
			// Starts empty, so every non-system variable in the package is emitted.
			IEnumerable<string> existingVariables = new List<string>();

			ReadPackageContent(package, existingVariables, rootObject, filterProvider);

			TreeTransformer.Transform(rootObject, filterProvider);

			return rootObject;
		}

		/// <summary>
		/// Every load, whether of a package or a designer, goes through this lock, so only one load
		/// runs at a time process-wide.
		/// </summary>
		private static Package LoadPackage(FileSystemObject fileSystemObject)
		{
			lock (FileLock)
			{
				return PackageLoader.LoadPackage(fileSystemObject, 0);
			}
		}

		/// <summary>
		/// Traverses the sequence into layout items, applies the cached layout for this id, renders
		/// the control-flow image through setProperty, and stores data-flow images and annotations
		/// in the context.
		/// </summary>
		private static void GenerateImage(IDTSSequence sequence, string id, Action<string> setProperty, RenderContext context, IList<string> annotations)
		{
			var items = new List<SsisItem>();
			var taskLookup = new Dictionary<Guid, SsisItem>();
			PackageTraverser.Traverse(sequence, items, taskLookup, new Application());

			// Layout must be applied before rendering, because RenderImage only renders when every
			// item has layout info. The annotations list passed here is the one the caller later
			// turns into DiagramAnnotation objects.
			SsisPackageParser.ApplyControlAndDataFlowLayout(context.LayoutCache, taskLookup, id, annotations);

			RenderImage(setProperty, context, items);

			StoreDataFlowInfo(context, taskLookup);
		}

		private static void RenderImage(Action<string> setProperty, RenderContext context, IList<SsisItem> items)
		{
			// If any item lacks layout, no image property is set at all. An empty item list passes
			// this check.
			if (items.All(x => x.HasLayoutInfo))
			{
				using (var image = context.Renderer.Render(items))
				{
					// Images are capped at 2000 by 2000, then saved as PNG and passed on as a
					// compressed Base64 string.
					var limitedSizeImage = ImageHelper.LimitTo(image, new Size(2000, 2000));
					using (var imageData = new MemoryStream())
					{
						limitedSizeImage.Save(imageData, ImageFormat.Png);
						setProperty(ArrayCompression.CompressToBase64String(imageData.ToArray()));
					}
				}
			}
		}

		private static void StoreDataFlowInfo(RenderContext context, Dictionary<Guid, SsisItem> taskLookup)
		{
			// Data flows with no items are skipped. Results are keyed by data-flow Id, and
			// ConstructTaskObject later looks them up by the task host's parsed Guid.
			foreach (DataFlowDiagram dataFlow in taskLookup.Values.OfType<DataFlowDiagram>()
				.Where(x => x.Items.Any()))
			{
				if (context.DataFlowImages != null)
				{
					if (dataFlow.Items.All(x => x.HasLayoutInfo))
					{
						using (var image = context.Renderer.Render(dataFlow.Items))
						{
							var limitedSizeImage = ImageHelper.LimitTo(image, new Size(2000, 2000));
							using (var imageData = new MemoryStream())
							{
								limitedSizeImage.Save(imageData, ImageFormat.Png);
								context.DataFlowImages[dataFlow.Id] = ArrayCompression.CompressToBase64String(imageData.ToArray());
							}
						}
					}
				}

				if (context.DataFlowAnnotations != null && dataFlow.Annotations != null)
				{
					// Stored by reference, so ConstructTaskObject later reads the same list that
					// the data flow holds.
					context.DataFlowAnnotations[dataFlow.Id] = dataFlow.Annotations;
				}
			}
		}

		/// <summary>
		/// Always adds the collection, even when it is empty. Entries are numbered from 1, so two
		/// strings give "Annotation 1" and "Annotation 2".
		/// </summary>
		private static void ApplyAnnotations(ICollection<ICarbonObject> targetObject, IList<string> annotations)
		{
			var diagramAnnotationCollection = new CarbonObject("DiagramAnnotations", "Carbon.Virtual.Ssis.DiagramAnnotationCollection");
			targetObject.Add(diagramAnnotationCollection);

			for (var i = 0; i < annotations.Count; i++)
			{
				var annotation = new CarbonObject("Annotation " + (i + 1), "Carbon.Virtual.Ssis.DiagramAnnotation");
				annotation.Properties.Set("Value", annotations[i]);
				diagramAnnotationCollection.Add(annotation);
			}
		}

		/// <summary>
		/// Per-package rendering state shared by the package's diagram and every event handler and
		/// task read beneath it. It carries the layout cache in, and the data-flow images and
		/// annotations from StoreDataFlowInfo out to ConstructTaskObject.
		/// </summary>
		private class RenderContext
		{
			private readonly IPackageRenderer _packageRenderer;
			private readonly Package _owningPackage;

			public RenderContext(Package owningPackage)
			{
				_packageRenderer = new SquareBorderNodeStyle();
				_owningPackage = owningPackage;
				DataFlowImages = new Dictionary<Guid, string>();
				DataFlowAnnotations = new Dictionary<Guid, IList<string>>();
				// Case-insensitive, so layout keys differing only in case collapse into one entry
				// and the last value wins.
				LayoutCache = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			}

			public IDictionary<Guid, IList<string>> DataFlowAnnotations
			{
				get;
			}
			public IDictionary<Guid, string> DataFlowImages
			{
				get;
			}
			public IDictionary<string, string> LayoutCache
			{
				get;
			}
			public IPackageRenderer Renderer
			{
				get { return _packageRenderer; }
			}
			public Package OwningPackage
			{
				get { return _owningPackage; }
			}
		}

		// Add virtual package.
		private static ICarbonObject CreateVirtualPackage(string name)
		{
			return name == null
					   ? null
					   : new CarbonObject(name, typeof(Package));
		}

		// Read the package content.
		private static void ReadPackageContent(Package package, IEnumerable<string> existingVariables, ICarbonObject packageObject, IFilterProvider filterProvider)
		{
			var context = new RenderContext(package);
			var packageVariables = new List<string>();
			// The diagram must be generated before the executables are read, because
			// ConstructTaskObject takes data-flow images from the context. When diagrams are
			// filtered out, tasks get no DataFlowDiagram.
			if (filterProvider == null || filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Diagram"))
			{
				// load designer diagram layout
				foreach (ExtendedProperty property in package.ExtendedProperties.OfType<ExtendedProperty>().Where(property => property.Value != null))
				{
					// Extended properties with a null value are left out of the layout cache.
					context.LayoutCache[property.Name] = property.Value.ToString();
				}

				GenerateImage(package, package.ID, x => packageObject.Properties.Set("ControlFlowDiagram", x), context, packageVariables);

				ApplyAnnotations(packageObject, packageVariables);
			}

			// AddDtsContainerChildren adds the ID of each variable it emits to this set. Deeper
			// reads copy the set, so package-level variables are not repeated under child objects.
			var variableSet = new HashSet<string>(existingVariables);
			SsisTaskCatalog.GetProperties(packageObject.Properties, package);
			AddEventsProviderChildren(packageObject, package, variableSet, context, filterProvider);
			AddIDTSSequenceChildren(packageObject, package, variableSet, context, filterProvider);
			// Runs only after the events and executables have been added to the package object.
			SsisTaskCatalog.LoadDesignTimeProperties(packageObject);

			packageObject.AddIfNotNull(CarbonObjectMapper.MapCertificate(package.CertificateObject));
			if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(Configurations).FullName))
			{
				packageObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<Configuration>(package.Configurations, "Configurations",
																				CarbonObjectMapper.MapConfiguration, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
			}
			if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(Connections).FullName))
			{
				packageObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<ConnectionManager>(package.Connections, "Connections",
																				x => ReadSequenceObject(x, variableSet, context, filterProvider), x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
			}
			if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(ExtendedProperties).FullName))
			{
				packageObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<ExtendedProperty>(package.ExtendedProperties, "ExtendedProperties", CarbonObjectMapper.MapExtendedProperty, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
			}
			if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(LogProvider).FullName))
			{
				packageObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<LogProvider>(package.LogProviders, "LogProviders",
																				x => ReadSequenceObject(x, variableSet, context, filterProvider), x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
			}

			if (filterProvider == null || filterProvider.ShouldIncludeObject(typeof(PackageUpgradeOptions).FullName))
			{
				packageObject.AddIfNotNull(CarbonObjectMapper.MapPackageUpgradeOptions(package.PackageUpgradeOptions));
			}
		}

		/// <summary>
		/// Returns null for a null sender or a filtered-out type. Otherwise it returns only the
		/// properties that carry an expression, which may be an empty collection.
		/// </summary>
		private static Expressions ReadExpressions(IDTSPropertiesProvider sender, IFilterProvider filterProvider)
		{
			if (sender == null)
			{
				return null;
			}

			if (filterProvider != null && !filterProvider.ShouldIncludeObject(typeof(Expressions).FullName))
			{
				return null;
			}

			var result = new Expressions();
			foreach (DtsProperty property in sender.Properties)
			{
				String expression = sender.GetExpression(property.Name);
				if (expression != null)
				{
					result.Add(new PropertyExpression { Expression = expression, Property = property.Name });
				}
			}
			return result;
		}

		private static ICarbonObject ProcessInnerObjectPlaceholder()
		{
			return null;
		}

		/// <summary>
		/// A data-flow task gets a DataFlow structure. Any other task is saved to XML, and the
		/// first child of its ObjectData element is converted by the converter registered for that
		/// element's namespace.
		/// </summary>
		private static void ProcessInnerObject(TaskHost taskHost, ICollection<ICarbonObject> taskHostObject, IFilterProvider filterProvider)
		{
			var innerObject = taskHost.InnerObject as MainPipe;
			if (innerObject != null)
			{
				var extraInformation = CreateMainPipeStructure(innerObject, filterProvider);
				if (extraInformation != null)
				{
					taskHostObject.Add(extraInformation);
				}
			}
			else
			{
				// This filter check applies only to the XML path, while data-flow tasks are
				// filtered inside CreateMainPipeStructure.
				if (filterProvider != null && !filterProvider.ShouldIncludeObject(typeof(XElement).FullName))
				{
					return;
				}
				var xmlDocument = new XmlDocument();
				XElement xElement = null;
				try
				{
					taskHost.SaveToXML(ref xmlDocument, null, new DefaultEvents());
					xElement = XDocument.Load(xmlDocument.CreateNavigator().ReadSubtree()).Root;
				}
				catch (DtsException)
				{
					// Catch any saving exception, the saving is only for Reporting purposes
				}
				// If saving failed or there is no ObjectData element, nothing is added for the
				// inner object.
				var computedValue = xElement?.Elements().FirstOrDefault(x => x.Name.LocalName == "ObjectData")?.Elements().FirstOrDefault();
				if (computedValue != null)
				{
					taskHostObject.Add(ConverterRegistry.GetConverter(computedValue.Name.NamespaceName).Invoke(computedValue));
				}
			}
		}

		private static ICarbonObject ConvertToVariables(Variable variable)
		{
			// The object name is built from the resource format with the variable's Namespace and
			// Name, using the invariant culture.
			var result = SsisTaskCatalog.CreateCarbonObject(variable, x => string.Format(CultureInfo.InvariantCulture, Strings.SsisReader_VariableFormat, x.Namespace, x.Name));

			// The data type is stored as its integer enum value.
			result.Properties.Set("DataType", (int)variable.DataType);

			// Make sure the Value is never null (required for the recursive serialization).
			if (!result.Properties.HasProperty("Value"))
			{
				result.Properties.Set(new CarbonProperty("Value", typeof(object), string.Empty));
			}

			return result;
		}

		#region SingleObjectHelper

		/// <summary>
		/// Builds one object for any named SSIS item, then adds whichever children its runtime type
		/// supports: container or event children, sequence children and property expressions.
		/// </summary>
		private static ICarbonObject ReadSequenceObject<T>(T executable, IEnumerable<string> existingVariables, RenderContext context, IFilterProvider filterProvider) where T : class, IDTSName
		{
			var sequenceObject = SsisTaskCatalog.CreateCarbonObject(executable);
			var variableSet = new HashSet<string>(existingVariables);

			if (sequenceObject == null)
			{
				// The inheriting type was registered and not intended to be deserialized.
				// This is some kind of sneaky way to exclude it from the deserialization process...
				return null;
			}

			// EventsProvider handling already adds the container children through
			// AddEventsProviderChildren, so the else branch only runs for plain containers and
			// avoids adding them twice.
			var eventsProvider = executable as EventsProvider;
			if (eventsProvider != null)
			{
				AddEventsProviderChildren(sequenceObject, eventsProvider, variableSet, context, filterProvider);
			}
			else
			{
				var dtsContainer = executable as DtsContainer;
				if (dtsContainer != null)
				{
					AddDtsContainerChildren(sequenceObject, dtsContainer, variableSet, filterProvider);
				}
			}

			// Checked independently of the previous branch, so an item that is both an events
			// provider and a sequence gets both sets of children.
			var idtsSequence = executable as IDTSSequence;
			if (idtsSequence != null)
			{
				AddIDTSSequenceChildren(sequenceObject, idtsSequence, variableSet, context, filterProvider);
			}

			// Processing for log providers, for example.
			var logProvider = executable as LogProvider;
			// Log providers and connection managers each get an Expressions tree. An item matching
			// neither of those is still checked as a ForEach enumerator host below.
			if (logProvider != null)
			{
				ICarbonObject expressionsCollection = SsisTaskCatalog.CreateObjectTree<PropertyExpression>(ReadExpressions(logProvider, filterProvider), "Expressions", CarbonObjectMapper.MapPropertyExpression, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider);
				sequenceObject.AddIfNotNull(expressionsCollection);
			}
			else
			{
				var connection = executable as ConnectionManager;
				if (connection != null)
				{
					ICarbonObject expressionsCollection = SsisTaskCatalog.CreateObjectTree<PropertyExpression>(ReadExpressions(connection, filterProvider), "Expressions", CarbonObjectMapper.MapPropertyExpression, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider);
					sequenceObject.AddIfNotNull(expressionsCollection);
				}
			}

			var forEach = executable as ForEachEnumeratorHost;
			if (forEach != null)
			{
				ICarbonObject expressionsCollection = SsisTaskCatalog.CreateObjectTree<PropertyExpression>(ReadExpressions(forEach, filterProvider), "Expressions", CarbonObjectMapper.MapPropertyExpression, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider);
				sequenceObject.AddIfNotNull(expressionsCollection);
			}

			return sequenceObject;
		}

		/// <summary>
		/// A ForEach loop object holds its enumerator host as a child object, plus a
		/// VariableMappings tree.
		/// </summary>
		private static ICarbonObject ConstructForEachObject(ForEachLoop forEachLoop, IEnumerable<string> existingVariables, RenderContext context, IFilterProvider filterProvider)
		{
			var variableSet = new HashSet<string>(existingVariables);
			var forEachLoopObject = ReadSequenceObject(forEachLoop, variableSet, context, filterProvider);
			forEachLoopObject.AddIfNotNull(ReadSequenceObject(forEachLoop.ForEachEnumerator, variableSet, context, filterProvider));

			forEachLoopObject.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<ForEachVariableMapping>(forEachLoop.VariableMappings, "VariableMappings",
																				CarbonObjectMapper.MapForEachVariableMapping, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));

			return forEachLoopObject;
		}

		#endregion
		#endregion

		#region Structure

		/// <summary>
		/// Container children come first, then event handlers and event infos. Each handler is read
		/// through ReadEventHandler, which can render its own diagram from the shared context.
		/// </summary>
		private static void AddEventsProviderChildren(ICarbonObject parent, EventsProvider eventsProvider, ISet<string> existingVariables, RenderContext context, IFilterProvider filterProvider)
		{
			AddDtsContainerChildren(parent, eventsProvider, existingVariables, filterProvider);

			parent.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<DtsEventHandler>(eventsProvider.EventHandlers, "EventHandlers",
																	 x => ReadEventHandler(x, existingVariables, context, filterProvider), x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));

			parent.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<EventInfo>(eventsProvider.EventInfos, "EventInfos",
																	 CarbonObjectMapper.MapEventInfo, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));

			// DisableEventHandlers is only set directly when the provider is not an
			// IDTSPropertiesProvider.
			if (!(eventsProvider is IDTSPropertiesProvider))
			{
				parent.Properties.Set("DisableEventHandlers", eventsProvider.DisableEventHandlers);
			}
		}

		/// <summary>
		/// Reads the event handler.
		/// </summary>
		/// <param name="dtsEventHandler">The DTS event handler to generate from.</param>
		/// <param name="existingVariables">Existing variables to skip</param>
		private static ICarbonObject ReadEventHandler(DtsEventHandler dtsEventHandler, IEnumerable<string> existingVariables, RenderContext context, IFilterProvider filterProvider)
		{
			var eventHandlerObject = ReadSequenceObject(dtsEventHandler, existingVariables, context, filterProvider);

			string id = dtsEventHandler.ID;
			// The handler's own ID is the layout key. A filter that excludes diagrams returns the
			// handler without an image or annotations.
			if (context?.LayoutCache != null && context.OwningPackage != null)
			{
				var packageObjects = new List<string>();
				if (filterProvider != null && !filterProvider.ShouldIncludeObject("Carbon.Virtual.Ssis.Diagram"))
				{
					return eventHandlerObject;
				}
				GenerateImage(dtsEventHandler, id, x => eventHandlerObject.Properties.Set("ControlFlowDiagram", x), context, packageObjects);

				ApplyAnnotations(eventHandlerObject, packageObjects);
			}

			return eventHandlerObject;
		}

		// Add children for the specified DTS container.
		private static void AddDtsContainerChildren(ICarbonObject parent, DtsContainer container, ISet<string> existingVariables, IFilterProvider filterProvider)
		{
			var taskHost = container as IDTSPropertiesProvider;

			parent.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<PropertyExpression>(ReadExpressions(taskHost, filterProvider), "Expressions", CarbonObjectMapper.MapPropertyExpression, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
			parent.AddIfNotNull(CarbonObjectMapper.MapLoggingOptions(container.LoggingOptions, filterProvider));

			// Note: Possible performance improvements could be made if we process
			//		 these variables in parallel (or at least in a thread).
			var vars = new CarbonObject("Variables", typeof(Variables));
			// System variables and variables already in the set are skipped, and each emitted ID
			// is added so nested reads of this set skip it.
			foreach (
				var variable in
					container.Variables.OfType<Variable>().Where(variable => !existingVariables.Contains(variable.ID) && !variable.SystemVariable))
			{
				vars.AddIfNotNull(ConvertToVariables(variable));
				existingVariables.Add(variable.ID);
			}
			// The Variables object is added even when it has no entries.
			parent.Add(vars);

			parent.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<LogEntryInfo>(container.LogEntryInfos, "LogEntryInfos",
																	 CarbonObjectMapper.MapLogEntryInfo, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
			// Containers that are IDTSPropertiesProvider stop here, so the scalar execution
			// properties below are set only for the rest.
			if (taskHost != null)
			{
				return;
			}
			parent.Properties.Set("LocaleID", container.LocaleID);
			parent.Properties.Set("Disable", container.Disable);
			parent.Properties.SetEnum("ForceExecutionResult", container.ForceExecutionResult);
			parent.Properties.Set("ForceExecutionValue", container.ForceExecutionValue);
			// The forced execution value is stored as a string, together with its runtime type.
			parent.Properties.Set(new CarbonProperty("ForcedExecutionValue", container.ForcedExecutionValue.GetType(),
													 container.ForcedExecutionValue.ToString()));
			parent.Properties.Set("FailPackageOnFailure", container.FailPackageOnFailure);
			parent.Properties.Set("FailParentOnFailure", container.FailParentOnFailure);
			parent.Properties.Set("MaximumErrorCount", container.MaximumErrorCount);
			parent.Properties.SetEnum("IsolationLevel", container.IsolationLevel);
			parent.Properties.SetEnum("LoggingMode", container.LoggingMode);
			parent.Properties.Set("DelayValidation", container.DelayValidation);
		}

		// Add children for the specified DTS executable.
		private static ICarbonObject ReadExecutable(Executable executable, IEnumerable<string> existingVariables, RenderContext context, IFilterProvider filterProvider)
		{
			var variableSet = new HashSet<string>(existingVariables);

			var forEachLoop = executable as ForEachLoop;
			if (forEachLoop != null)
			{
				return ConstructForEachObject(forEachLoop, variableSet, context, filterProvider);
			}

			var taskHost = executable as TaskHost;
			if (taskHost != null)
			{
				return ConstructTaskObject(taskHost, variableSet, context, filterProvider);
			}

			var package = executable as Package;
			if (package != null)
			{
				// A nested package gets a fresh RenderContext inside ReadPackageContent, so its
				// diagrams use its own layout.
				ICarbonObject packageObject = CreateVirtualPackage(package.Name);
				ReadPackageContent(package, variableSet, packageObject, filterProvider);
				return packageObject;
			}

			var idtsName = executable as IDTSName;
			if (idtsName != null)
			{
				return ReadSequenceObject(idtsName, variableSet, context, filterProvider);
			}
			return null;
		}

		/// <summary>
		/// Adds the data-flow image and annotations stored for this task, then the exec-value
		/// variable and the inner-object content.
		/// </summary>
		private static ICarbonObject ConstructTaskObject(TaskHost taskHost, IEnumerable<string> existingVariables, RenderContext context, IFilterProvider filterProvider)
		{
			var variableSet = new HashSet<string>(existingVariables);
			var taskHostObject = ReadSequenceObject(taskHost, variableSet, context, filterProvider);
			if (context != null)
			{
				Guid id;
				// Task IDs that do not parse as a Guid get no data-flow image or annotations.
				if (Guid.TryParse(taskHost.ID, out id))
				{
					if (context.DataFlowImages != null)
					{
						string image;
						if (context.DataFlowImages.TryGetValue(id, out image))
						{
							taskHostObject.Properties.Set("DataFlowDiagram", image);
						}
					}

					if (context.DataFlowAnnotations != null)
					{
						IList<string> annotations;
						if (context.DataFlowAnnotations.TryGetValue(id, out annotations))
						{
							ApplyAnnotations(taskHostObject, annotations);
						}
					}
				}
			}
			taskHostObject.AddIfNotNull(SsisTaskCatalog.CreateCarbonObject(taskHost.ExecValueVariable));
			ProcessInnerObject(taskHost, taskHostObject, filterProvider);
			return taskHostObject;
		}

		// Add children for the specified DTS sequence.
		private static void AddIDTSSequenceChildren(ICarbonObject parent, IDTSSequence dtsSequence, IEnumerable<string> existingVariables, RenderContext context, IFilterProvider filterProvider)
		{
			var variableSet = new HashSet<string>(existingVariables);
			// Executables are keyed by a new Guid each time, so keys are unique within a read but
			// differ between reads. Precedence constraints use their stable IDs.
			parent.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<Executable>(dtsSequence.Executables, "Executables",
																	   x => ReadExecutable(x, variableSet, context, filterProvider), x => Guid.NewGuid().ToString(), filterProvider));

			parent.AddIfNotNull(SsisTaskCatalog.CreateObjectTree<PrecedenceConstraint>(dtsSequence.PrecedenceConstraints, "PrecendenceConstraints",
																	   CarbonObjectMapper.MapPrecedenceConstraint, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
		}
		#endregion

		#region MainPipe PreWrap Only
		/// <summary>
		/// Returns null when the filter excludes MainPipe. Otherwise it returns a DataFlow object
		/// with Components and Paths trees plus the pipeline-level buffer and threading settings.
		/// </summary>
		private static ICarbonObject CreateMainPipeStructure(IDTSPipeline100 altMainPipe, IFilterProvider filterProvider)
		{
			if (filterProvider != null && !filterProvider.ShouldIncludeObject(typeof(MainPipe).FullName))
			{
				return null;
			}

			var result = new CarbonObject("DataFlow", typeof(MainPipe));
			result.Add(SsisTaskCatalog.CreateObjectTree<IDTSComponentMetaData100>(altMainPipe.ComponentMetaDataCollection, "Components", x => PipelineComponentMapper.BuildComponentObject(x, filterProvider), x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
			result.Add(SsisTaskCatalog.CreateObjectTree<IDTSPath100>(altMainPipe.PathCollection, "Paths", PipelineComponentMapper.BuildPathObject, x => x.ID.ToString(CultureInfo.InvariantCulture), filterProvider));
			var pipeProperties = result.Properties;
			pipeProperties.Set("AutoGenerateIDForNewObjects", altMainPipe.AutoGenerateIDForNewObjects);
			pipeProperties.Set("BLOBTempStoragePath", altMainPipe.BLOBTempStoragePath);
			pipeProperties.Set("BufferTempStoragePath", altMainPipe.BufferTempStoragePath);
			pipeProperties.Set("DefaultBufferMaxRows", altMainPipe.DefaultBufferMaxRows);
			pipeProperties.Set("DefaultBufferSize", altMainPipe.DefaultBufferSize);
			pipeProperties.Set("EngineThreads", altMainPipe.EngineThreads);
			pipeProperties.Set("RunInOptimizedMode", altMainPipe.RunInOptimizedMode);
			return result;
		}
		#endregion
	}
}
