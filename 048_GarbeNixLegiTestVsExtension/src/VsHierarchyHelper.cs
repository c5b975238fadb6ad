/*
 * Connects Visual Studio shell services (running document table, selection monitor, DTE) to
 * project edits: finding a hierarchy's project, listing .legitest files, placing generated files
 * in an output folder, renaming generated classes and folders, and adding assembly references. The
 * main path, AddFilesToProject, resolves the project file through IVsHierarchy, then finds the
 * matching EnvDTE Project. It builds one ProjectItemCandidate per file, ensures the output folder
 * item exists, and reconciles existing items with CleanProjectAndPrepareTarget before
 * GroupAndAddFiles nests and adds them. Those candidates are shared mutable state: their
 * ProjectItem and ShouldCopyContent values, set in earlier steps, decide what later steps add or
 * copy, so the call order matters.
 */
namespace GarbeNix.LegiTest.VsExtension
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    // Mono's System.Core has no System.Management.Instrumentation.InstanceNotFoundException.
    using InstanceNotFoundException = System.InvalidOperationException;
    using System.Runtime.InteropServices;
    using GarbeNix.Common.Helper;
    using Contracts.Generation;
    using EnvDTE;
    using Helper;
    using Microsoft.VisualStudio;
    using Microsoft.VisualStudio.Shell;
    using Microsoft.VisualStudio.Shell.Interop;
    using VSLangProj;
    using VSLangProj80;

    /// <summary>
    /// The class keeps no state between calls; members either resolve Visual Studio objects from
    /// the global service provider or work on EnvDTE objects passed in.
    /// </summary>
    [ExcludeFromCodeCoverage]
    internal static class VsHierarchyHelper
    {
        /// <summary>
        /// Finds the hierarchy that owns an open document by asking the running document table for
        /// it. A read lock is taken only to make the lookup and is released at once; the hierarchy
        /// reference is all that is returned.
        /// </summary>
        public static IVsHierarchy GetVsHierarchyFromFilepath(string filepath)
        {
            if (string.IsNullOrWhiteSpace(filepath))
            {
                throw new ArgumentException(Resources.TheFilepathMustNotBeEmptyNullOrWhitespace, "filepath");
            }

            if (string.IsNullOrWhiteSpace(filepath))
            {
                return null;
            }

            IVsRunningDocumentTable rdt = (IVsRunningDocumentTable)Package.GetGlobalService(typeof(SVsRunningDocumentTable));
            uint cookie;
            IVsHierarchy ivsHierarchy;
            IntPtr docDataPtr = IntPtr.Zero;
            try
            {
                // On success the table hands back a locked entry and an AddRef'd document data
                // pointer, and both must be given back.
                if (rdt.FindAndLockDocument(
                        (uint)_VSRDTFLAGS.RDT_ReadLock,
                        filepath,
                        out ivsHierarchy,
                        out _,
                        out docDataPtr,
                        out cookie) == VSConstants.S_OK)
                {
                    // If unlocking fails, this throws, but the finally block still releases the
                    // document data pointer.
                    ErrorHandler.ThrowOnFailure(rdt.UnlockDocument((uint)_VSRDTFLAGS.RDT_ReadLock, cookie));
                }
            }
            finally
            {
                // Balances the reference returned in docDataPtr, whether or not the lookup
                // succeeded.
                if (docDataPtr != IntPtr.Zero)
                {
                    Marshal.Release(docDataPtr);
                }
            }

            // RenameFiles treats a null result as meaning the file is not open in any project and
            // stops.
            return ivsHierarchy;
        }

        /// <summary>
        /// Returns true only when a single node is selected and that node's automation object is an
        /// EnvDTE.Project, as it is for a project node. Both out values start as null, but
        /// hierarchy can already be set when the result is false because the node was not a
        /// project.
        /// </summary>
        public static bool IsSingleProjectItemSelection(out IVsHierarchy hierarchy, out Project project)
        {
            project = null;
            hierarchy = null;
            if (Package.GetGlobalService(typeof(SVsShellMonitorSelection)) is IVsMonitorSelection monitorSelection && Package.GetGlobalService(typeof(SVsSolution)) is IVsSolution solution)
            {
                IntPtr hierarchyPtr = IntPtr.Zero;
                IntPtr selectionContainerPtr = IntPtr.Zero;
                try
                {
                    // A failed call, a selection outside any hierarchy (zero pointer) or an empty
                    // selection (VSITEMID_NIL) all count as no usable selection.
                    if (ErrorHandler.Failed(monitorSelection.GetCurrentSelection(out hierarchyPtr, out uint projectItemId, out IVsMultiItemSelect multiItemSelect, out selectionContainerPtr)) ||
                        hierarchyPtr == IntPtr.Zero || projectItemId == VSConstants.VSITEMID_NIL)
                    {
                        return false;
                    }

                    // A non-null multi-select object means several items are selected, which this
                    // method rejects.
                    if (multiItemSelect != null)
                    {
                        return false;
                    }

                    // The runtime callable wrapper takes its own reference, so releasing
                    // hierarchyPtr in the finally block does not invalidate the returned
                    // hierarchy.
                    hierarchy = Marshal.GetObjectForIUnknown(hierarchyPtr) as IVsHierarchy;
                    if (hierarchy == null)
                    {
                        return false;
                    }

                    // The HRESULT is not checked here; the cast to Project below decides the
                    // result.
                    hierarchy.GetProperty(projectItemId, (int)__VSHPROPID.VSHPROPID_ExtObject, out object extObject);
                    project = extObject as Project;

                    return project != null;
                }
                finally
                {
                    // Both pointers come back AddRef'd from GetCurrentSelection and are released
                    // on every path out of the try block, including the early returns.
                    if (selectionContainerPtr != IntPtr.Zero)
                    {
                        Marshal.Release(selectionContainerPtr);
                    }

                    if (hierarchyPtr != IntPtr.Zero)
                    {
                        Marshal.Release(hierarchyPtr);
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Walks the whole item tree breadth-first with a queue and lazily yields the full path of
        /// each physical file item that has exactly one file ending in ".legitest", ignoring case.
        /// Because it is an iterator, the walk starts only when the result is enumerated and stops
        /// as soon as the caller stops.
        /// </summary>
        public static IEnumerable<string> GetLegiTestFilenames(Project project)
        {
            Queue<ProjectItem> queue = new Queue<ProjectItem>();
            foreach (ProjectItem item in project.ProjectItems.OfType<ProjectItem>())
            {
                queue.Enqueue(item);
            }

            while (queue.Count > 0)
            {
                ProjectItem item = queue.Dequeue();
                // FileCount == 1 guards the FileNames[0] access; items with several files are
                // skipped even if one is a .legitest file.
                if (item.Kind == EnvDTE.Constants.vsProjectItemKindPhysicalFile &&
                    item.FileCount == 1 &&
                    item.FileNames[0].EndsWith(
                        ".legitest",
                        StringComparison.OrdinalIgnoreCase))
                {
                    yield return item.FileNames[0];
                }

                // Children are queued for every item, not only folders, so files nested under
                // other files are searched as well.
                if (item.ProjectItems != null)
                {
                    foreach (ProjectItem child in item.ProjectItems.OfType<ProjectItem>())
                    {
                        queue.Enqueue(child);
                    }
                }
            }
        }

        /// <summary>
        /// Any stops the lazy walk at the first match, so large projects are not fully traversed
        /// when a suite exists early.
        /// </summary>
        public static bool HasLegiTestSuites(Project project)
        {
            return GetLegiTestFilenames(project).Any();
        }

        /// <summary>
        /// Looks only at the project's top-level items for a physical folder whose name matches
        /// ignoring case, and returns null if there is none. If no loaded project has the
        /// hierarchy's file path, GetCurrentProject throws InvalidOperationException.
        /// </summary>
        public static ProjectItem GetProjectFolderItem(IVsHierarchy hierarchyItem, string destinationFolderName)
        {
            if (hierarchyItem == null)
            {
                throw new ArgumentNullException("hierarchyItem");
            }

            if (destinationFolderName == null)
            {
                throw new ArgumentNullException("destinationFolderName");
            }

            return GetCurrentProject(GetProjectFilepath(hierarchyItem)).ProjectItems.OfType<ProjectItem>().
                FirstOrDefault(x => x.Kind == EnvDTE.Constants.vsProjectItemKindPhysicalFolder && string.Compare(x.Name, destinationFolderName, StringComparison.OrdinalIgnoreCase) == 0);
        }

        /// <summary>
        /// Example: project C:\src\Tests\Tests.csproj, folder "Suite_Output" and source
        /// C:\temp\Login.cs give the target C:\src\Tests\Suite_Output\Login.cs. Existing items in
        /// that folder are reused or removed, then every file is added, nested under its parent
        /// where a groupable extension pair links them. The project file is saved only when
        /// shouldSave is true.
        /// </summary>
        public static void AddFilesToProject(IVsHierarchy hierarchyItem, string destinationFolderName, ICollection<string> filepaths, ICollection<KeyValuePair<string, string>> groupableFileExtensions, bool shouldSave)
        {
            if (hierarchyItem == null)
            {
                throw new ArgumentNullException("hierarchyItem");
            }

            if (destinationFolderName == null)
            {
                throw new ArgumentNullException("destinationFolderName");
            }

            if (filepaths == null)
            {
                throw new ArgumentNullException("filepaths");
            }

            if (groupableFileExtensions == null)
            {
                throw new ArgumentNullException("groupableFileExtensions");
            }

            string projectFilepath = GetProjectFilepath(hierarchyItem);
            string projectFolder = Path.GetDirectoryName(projectFilepath);
            // Path.GetDirectoryName yields null or empty for a root path or one without a
            // directory part, and there is then no folder to combine with.
            if (string.IsNullOrWhiteSpace(projectFolder))
            {
                throw new DirectoryNotFoundException("The project directory could not be determined.");
            }

            string targetFolder = Path.Combine(projectFolder, destinationFolderName);
            Project project = GetCurrentProject(projectFilepath);
            // ToList creates the candidate objects once, so the changes later steps make to them
            // persist through the rest of the method.
            List<ProjectItemCandidate> itemCandidates = filepaths.Select(x => new ProjectItemCandidate(x, GetTargetFilepath(x, targetFolder))).ToList();
            // The folder item must exist before cleaning, because CleanProjectAndPrepareTarget
            // walks its children and GroupAndAddFiles adds items under it.
            ProjectItem projectFolderItem = EnsureProjectFolderExists(destinationFolderName, targetFolder, project);
            // Must run before grouping: it attaches existing items to candidates, and
            // AddProjectItemToProject skips any candidate that already has one.
            CleanProjectAndPrepareTarget(projectFolderItem, itemCandidates);
            GroupAndAddFiles(itemCandidates, groupableFileExtensions, projectFolderItem);

            if (shouldSave)
            {
                project.Save(string.Empty);
            }
        }

        /// <summary>
        /// If a physical file with the same name has already been added, the matching candidate takes over the existing item.
        /// If a physical file has been added that does not belong to the new set, then the old item must be deleted.
        /// </summary>
        private static void CleanProjectAndPrepareTarget(ProjectItem projectFolder, IEnumerable<ProjectItemCandidate> itemCandidates)
        {
            // The lambda runs once for each direct child of the output folder and either keeps the
            // item for a candidate or removes it from the project.
            projectFolder.ProjectItems.OfType<ProjectItem>().Each(projectItem =>
            {
                List<ProjectItem> children = projectItem.ProjectItems.OfType<ProjectItem>().ToList();
                // A nested child ending in ".generated.cs" marks a file whose generated part must
                // be handled separately from the file itself.
                bool hasGeneratedChild = children.Any(i => i.Name.EndsWith(".generated.cs", StringComparison.OrdinalIgnoreCase));
                if (projectItem.FileCount > 0)
                {
                    string fileName = projectItem.FileNames[0];
                    // Matches the item's full path against each candidate's target path, ignoring
                    // case. Example: an existing ...\Suite_Output\Login.cs with a
                    // Login.generated.cs child, matched by a candidate, keeps its item, and its
                    // content is left as it is.
                    ProjectItemCandidate candidate = itemCandidates.FirstOrDefault(item => string.Equals(fileName, item.TargetFileName, StringComparison.OrdinalIgnoreCase));
                    if (candidate != null)
                    {
                        candidate.ProjectItem = projectItem;
                        if (hasGeneratedChild)
                        {
                            candidate.ShouldCopyContent = false;
                        }

                        // Returning from the lambda only ends handling of this item; the loop
                        // moves on to the next child.
                        return;
                    }
                }

                // Unmatched items leave the project: if they have a generated child, only the
                // children are removed and the item itself stays. ProjectItem.Remove drops the
                // item from the project without deleting the file on disk.
                if (hasGeneratedChild)
                {
                    children.Each(i => i.Remove());
                }
                else
                {
                    projectItem.Remove();
                }
            });
        }

        /// <summary>
        /// Locates the suite's output folder, finds the class file and its nested generated file
        /// there, and rewrites "class Old" to "class New" in both. It then renames both items. It
        /// does nothing if the suite file is not open in a project or either file is missing.
        /// </summary>
        public static void RenameFiles(string testSuitePath, string testSuiteName, string oldClassName, string newClassName)
        {
            IVsHierarchy hierarchy = GetVsHierarchyFromFilepath(testSuitePath);
            if (hierarchy == null)
            {
                return;
            }

            Project currentProject = GetProject(hierarchy);
            if (currentProject == null)
            {
                return;
            }

            // Example: the suite "Login Tests" becomes "Login_Tests_Output", provided
            // GetSafeFileName leaves the name unchanged; spaces are turned into underscores after
            // it runs.
            string destinationFolderName = string.Format(CultureInfo.CurrentCulture, "{0}_Output", testSuiteName.GetSafeFileName('_').Replace(' ', '_'));
            ProjectItem projectFolder = currentProject.ProjectItems.OfType<ProjectItem>().
                FirstOrDefault(x => x.Kind == EnvDTE.Constants.vsProjectItemKindPhysicalFolder && string.Compare(x.Name, destinationFolderName, StringComparison.OrdinalIgnoreCase) == 0);
            // The first file in the folder whose name starts with oldClassName followed by a dot,
            // such as LoginTests.cs, and then that item's first child with the same prefix, such
            // as LoginTests.generated.cs.
            var generatedFolder =
                projectFolder?.ProjectItems.OfType<ProjectItem>().
                    FirstOrDefault(x => IsFileItem(x, oldClassName));
            var parentFile =
                generatedFolder?.ProjectItems.OfType<ProjectItem>().
                    FirstOrDefault(x => IsFileItem(x, oldClassName));
            if (parentFile == null)
            {
                return;
            }

            // Both files are read before either is written, and the texts are replaced
            // independently, so each file keeps the rest of its content.
            string parentCode = File.ReadAllText(generatedFolder.FileNames[0]);
            string generatedCode = File.ReadAllText(parentFile.FileNames[0]);
            parentCode = parentCode.Replace("class " + oldClassName, "class " + newClassName);
            generatedCode = generatedCode.Replace("class " + oldClassName, "class " + newClassName);
            File.WriteAllText(generatedFolder.FileNames[0], parentCode);
            File.WriteAllText(parentFile.FileNames[0], generatedCode);
            // Only the "OldName." prefix pattern is replaced, so "LoginTests.generated.cs" becomes
            // "NewTests.generated.cs" with the remaining suffix kept.
            parentFile.Name = parentFile.Name.Replace(oldClassName + ".", newClassName + ".");
            generatedFolder.Name = generatedFolder.Name.Replace(oldClassName + ".", newClassName + ".");
        }

        /// <summary>
        /// True for a physical file item whose file name, without directory, starts with className
        /// plus a dot, ignoring case. Example: with "Login", the name "Login.cs" matches and
        /// "LoginTests.cs" does not, because the dot is required.
        /// </summary>
        private static bool IsFileItem(ProjectItem projectItem, string className)
        {
            if (projectItem == null)
            {
                return false;
            }

            if (projectItem.Kind != EnvDTE.Constants.vsProjectItemKindPhysicalFile || projectItem.FileCount < 1)
            {
                return false;
            }

            string fileName = Path.GetFileName(projectItem.FileNames[0]);

            return fileName != null && fileName.StartsWith(className + ".", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Copies the top-level files of a folder into a sibling folder named destinationFolderName
        /// and removes the old top-level folder item from the project. It then adds the new folder,
        /// either flat from the directory or grouped via Constants.GroupableFileExtensions. The
        /// source directory and its files stay on disk.
        /// </summary>
        public static void RenameFolder(string destinationFolderName, string sourceFolderFullName, Project currentProject, bool isGroupableFolder)
        {
            if (!Directory.Exists(sourceFolderFullName))
            {
                return;
            }

            DirectoryInfo sourceFolderInfo = new DirectoryInfo(sourceFolderFullName);
            if (sourceFolderInfo.Parent == null)
            {
                return;
            }

            // The sibling path is built with a Windows separator. Example: C:\p\Old_Output with
            // "New_Output" gives C:\p\New_Output.
            string targetFullPath = sourceFolderInfo.Parent.FullName + "\\" + destinationFolderName;
            if (!Directory.Exists(targetFullPath))
            {
                Directory.CreateDirectory(targetFullPath);
            }

            ProjectItem projectFolderItem = null;
            if (isGroupableFolder)
            {
                // The target directory already exists at this point, so a missing folder item is
                // added with AddFromDirectory before any files are copied in.
                projectFolderItem = EnsureProjectFolderExists(destinationFolderName, targetFullPath, currentProject);
            }

            // Only files directly in the source folder are copied; subfolders are ignored.
            string[] filePaths = Directory.GetFiles(sourceFolderFullName, "*.*");
            List<ProjectItemCandidate> itemCandidates = new List<ProjectItemCandidate>();
            foreach (string filepath in filePaths)
            {
                string newFilePath = targetFullPath + "\\" + Path.GetFileName(filepath);
                File.Copy(filepath, newFilePath, true);
                // Source and target are the same path, so the later grouping step adds these files
                // without copying them again, because copies happen only when the two paths
                // differ.
                itemCandidates.Add(new ProjectItemCandidate(newFilePath, newFilePath));
            }

            ProjectItem oldProjectFolderItem =
                currentProject.ProjectItems.OfType<ProjectItem>().
                    FirstOrDefault(x => x.Kind == EnvDTE.Constants.vsProjectItemKindPhysicalFolder && string.Compare(x.Name, sourceFolderInfo.Name, StringComparison.OrdinalIgnoreCase) == 0);
            // Matched by the source folder's name among top-level items only; nothing is removed
            // if no such item exists.
            oldProjectFolderItem?.Remove();
            if (!isGroupableFolder)
            {
                // Without grouping, the whole directory is added with its files, and no files are
                // nested under others.
                currentProject.ProjectItems.AddFromDirectory(targetFullPath);
            }
            else
            {
                GroupAndAddFiles(itemCandidates, Constants.GroupableFileExtensions, projectFolderItem);
            }
        }

        /// <summary>
        /// Returns the top-level physical folder item with the given name, ignoring case, and
        /// leaves an existing item as it is. Otherwise it adds the directory from disk if it exists
        /// (bringing in its files) or creates a new folder item.
        /// </summary>
        private static ProjectItem EnsureProjectFolderExists(string destinationFolderName, string targetFolder, Project currentProject)
        {
            DirectoryInfo directoryInfo = new DirectoryInfo(targetFolder);
            // Refresh makes Exists reflect the disk state at this moment rather than any cached
            // value.
            directoryInfo.Refresh();

            ProjectItem newFolder =
                currentProject.ProjectItems.OfType<ProjectItem>().
                    FirstOrDefault(x => x.Kind == EnvDTE.Constants.vsProjectItemKindPhysicalFolder && string.Compare(x.Name, destinationFolderName, StringComparison.OrdinalIgnoreCase) == 0);

            if (newFolder == null)
            {
                if (directoryInfo.Exists)
                {
                    newFolder = currentProject.ProjectItems.AddFromDirectory(targetFolder);
                }
                else
                {
                    newFolder = currentProject.ProjectItems.AddFolder(destinationFolderName, EnvDTE.Constants.vsProjectItemKindPhysicalFolder);
                }
            }
            return newFolder;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exceptions unknown")]
        private static Project GetCurrentProject(string projectFilepath)
        {
            return GetProject(projectFilepath, GetDteInstance());
        }

        /// <summary>
        /// InstanceNotFoundException here is the alias for InvalidOperationException declared among
        /// the usings, so callers must catch that type.
        /// </summary>
        internal static DTE GetDteInstance()
        {
            if (!(Package.GetGlobalService(typeof(DTE)) is DTE dte))
            {
                throw new InstanceNotFoundException("The DTE service could not be created.");
            }

            return dte;
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "EnvDTE", Justification = "Is correct")]
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exception types unknown")]
        private static Project GetProject(string projectFilepath, EnvDTE.DTE dte)
        {
            IEnumerable<Project> projects = dte.Solution?.Projects.OfType<Project>() ?? Enumerable.Empty<Project>();
            Project actualProject = projects.FirstOrDefault(x =>
            {
                string filepath;
                try
                {
                    // Reading FullName can throw for some projects; such projects are treated as
                    // having no path so the search can continue.
                    filepath = x.FullName;
                }
                catch
                {
                    filepath = null;
                }

                return string.Equals(filepath, projectFilepath, StringComparison.OrdinalIgnoreCase);
            });

            if (actualProject == null)
            {
                throw new InstanceNotFoundException("The EnvDTE.Project instance couldn't be found.");
            }

            return actualProject;
        }

        /// <summary>
        /// True when the candidates include the child file that the extension pair predicts for
        /// fileName. Example with a pair such as (".cs", ".generated.cs"): C:\p\Out\Login.cs
        /// expects C:\p\Out\Login.generated.cs.
        /// </summary>
        private static bool ChildFileExists(string fileName, KeyValuePair<string, string> groupableFileExtension, IEnumerable<ProjectItemCandidate> filePaths)
        {
            string expectedChild = GetExpectedChildFileName(fileName, groupableFileExtension);
            return !string.IsNullOrEmpty(expectedChild) &&
                filePaths.Any(x => string.Equals(x.TargetFileName, expectedChild, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Swaps the pair's Key suffix for its Value, or returns null when the name does not end
        /// with the Key. A name that is only the extension, such as ".cs", is excluded by the
        /// length check. The match ignores case, but the prefix keeps its original case.
        /// </summary>
        private static string GetExpectedChildFileName(string fileName, KeyValuePair<string, string> groupableFileExtension)
        {
            if (fileName.Length <= groupableFileExtension.Key.Length ||
                !fileName.EndsWith(groupableFileExtension.Key, StringComparison.OrdinalIgnoreCase))
            {
                return null;
            }

            return fileName.Substring(0, fileName.Length - groupableFileExtension.Key.Length) + groupableFileExtension.Value;
        }

        /// <summary>
        /// Works in three passes: find parents (candidates whose predicted child is present), add
        /// each parent and nest its children under it, then add the leftovers at folder level. A
        /// final pass copies content for candidates still marked for copying. Both maps are keyed
        /// by target path with the default case-sensitive comparer, so a duplicate target keeps the
        /// last candidate.
        /// </summary>
        private static void GroupAndAddFiles(List<ProjectItemCandidate> itemCandidates, ICollection<KeyValuePair<string, string>> groupableFileExtensions, ProjectItem projectFolder)
        {
            Dictionary<string, ProjectItemCandidate> parentFilepaths = new Dictionary<string, ProjectItemCandidate>();
            foreach (ProjectItemCandidate candidate in itemCandidates)
            {
                if (groupableFileExtensions.Any(x => ChildFileExists(candidate.TargetFileName, x, itemCandidates)))
                {
                    parentFilepaths[candidate.TargetFileName] = candidate;
                }
            }

            Dictionary<string, ProjectItemCandidate> childFilepaths = new Dictionary<string, ProjectItemCandidate>();
            foreach (ProjectItemCandidate candidate in itemCandidates)
            {
                // Every non-parent lands here, including standalone files, so this map holds both
                // real children and files with no group.
                if (!parentFilepaths.ContainsKey(candidate.TargetFileName))
                {
                    childFilepaths[candidate.TargetFileName] = candidate;
                }
            }

            foreach (KeyValuePair<string, ProjectItemCandidate> parentPath in parentFilepaths)
            {
                ProjectItemCandidate candidate = parentPath.Value;
                // After this call candidate.ProjectItem is set, either adopted from the existing
                // project or newly added, so children can be nested under it.
                AddProjectItemToProject(projectFolder, candidate);
                List<string> potentialChildNames = groupableFileExtensions.Select(x => GetExpectedChildFileName(candidate.TargetFileName, x)).ToList();
                // ToList takes a snapshot first, so removing entries from childFilepaths inside
                // the loop does not break the enumeration.
                childFilepaths.Where(childPath => potentialChildNames.Any(x => string.Equals(x, childPath.Value.TargetFileName, StringComparison.OrdinalIgnoreCase))).ToList().
                    Each(x =>
                    {
                        AddProjectItemToProject(candidate.ProjectItem, x.Value);
                        childFilepaths.Remove(x.Key);
                    });
            }

            // Add the remaining files that were not grouped under a parent file
            foreach (KeyValuePair<string, ProjectItemCandidate> childPath in childFilepaths)
            {
                // Anything not claimed by a parent, including children whose parent is absent, is
                // added directly to the output folder.
                AddProjectItemToProject(projectFolder, childPath.Value);
            }

            // Copy the content of the files that are still marked for copying
            itemCandidates.Where(x => x.ShouldCopyContent && !string.Equals(x.SourceFileName, x.TargetFileName, StringComparison.OrdinalIgnoreCase)).Each(candidate1 => File.Copy(candidate1.SourceFileName, candidate1.TargetFileName, true));
        }

        /// <summary>
        /// Example: C:\temp\Login.cs and C:\p\Out give C:\p\Out\Login.cs. A source path ending in a
        /// separator has no file name and throws FileNotFoundException.
        /// </summary>
        private static string GetTargetFilepath(string sourceFilepath, string targetFolder)
        {
            string filename = Path.GetFileName(sourceFilepath);
            if (string.IsNullOrWhiteSpace(filename))
            {
                throw new FileNotFoundException(string.Format(CultureInfo.CurrentCulture, "The filename could not be determined: {0}.", filename ?? "<NULL>"));
            }

            return Path.Combine(targetFolder, filename);
        }

        private static void AddProjectItemToProject(ProjectItem projectFolder, ProjectItemCandidate candidate)
        {
            // If the project item has already been added, we're done.
            if (candidate.ProjectItem != null)
            {
                return;
            }

            // The CleanProjectAndPrepareTarget call determined whether there was an existing item in the project, so if the file has not already been added the content can be copied.
            if (candidate.ShouldCopyContent && !string.Equals(candidate.SourceFileName, candidate.TargetFileName, StringComparison.OrdinalIgnoreCase))
            {
                File.Copy(candidate.SourceFileName, candidate.TargetFileName, true);
                candidate.ShouldCopyContent = false;
            }

            // Adding to a folder item places the file in that folder; adding to a file's item
            // nests the new item beneath that file.
            ProjectItem projectItem = projectFolder.ProjectItems.AddFromFile(candidate.TargetFileName);
            candidate.ProjectItem = projectItem;
        }

        /// <summary>
        /// Reads the project's DefaultNamespace property and falls back to "Testing" when it has no
        /// value.
        /// </summary>
        public static string GetProjectRootNamespace(IVsHierarchy hierarchy)
        {
            Property property = GetProject(hierarchy).Properties.Item("DefaultNamespace");
            return property?.Value == null
                ? "Testing"
                : property.Value.ToString();
        }

        public static Project GetProject(IVsHierarchy hierarchy)
        {
            return GetProject(GetProjectFilepath(hierarchy), GetDteInstance());
        }

        /// <summary>
        /// Asks the project root item (VSITEMID_ROOT) for its document moniker, which is the
        /// project file path. Hierarchies that are not IVsProject give null; an empty path throws.
        /// </summary>
        public static string GetProjectFilepath(IVsHierarchy hierarchyItem)
        {
            if (hierarchyItem == null)
            {
                throw new ArgumentNullException("hierarchyItem");
            }

            if (!(hierarchyItem is IVsProject vsProject))
            {
                return null;
            }

            vsProject.GetMkDocument(VSConstants.VSITEMID_ROOT, out string filepath);
            if (string.IsNullOrWhiteSpace(filepath))
            {
                throw new FileNotFoundException("The project file path couldn't be determined.");
            }

            return filepath;
        }

        public static void AddReferencesToProject(IVsHierarchy hierarchy, IList<IReferencedAssembly> referencedAssemblies)
        {
            if (hierarchy == null)
            {
                throw new ArgumentNullException("hierarchy");
            }

            if (referencedAssemblies == null)
            {
                throw new ArgumentNullException("referencedAssemblies");
            }

            // Resolves the hierarchy to its EnvDTE project through the DTE, then delegates to the
            // Project overload.
            DTE dte = GetDteInstance();
            Project currentProject = GetProject(GetProjectFilepath(hierarchy), dte);
            AddReferencesToProject(currentProject, referencedAssemblies);
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "VSLangProj", Justification = "Is correct")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "VSProject", Justification = "Is correct")]
        public static void AddReferencesToProject(Project currentProject, IList<IReferencedAssembly> referencedAssemblies)
        {
            // Need to use a cast because Project.Object just returns Object
            VSProject vsProject = currentProject.Object as VSProject;
            if (vsProject == null)
            {
                throw new InstanceNotFoundException("The VSLangProj.VSProject instance could not be found.");
            }

            Dictionary<string, Reference3> references = new Dictionary<string, Reference3>(StringComparer.OrdinalIgnoreCase);
            foreach (Reference3 reference in vsProject.References.OfType<Reference3>())
            {
                references.Add(reference.Name, reference);
            }

            foreach (IReferencedAssembly referencedAssembly in referencedAssemblies)
            {
                if (references.TryGetValue(referencedAssembly.Name, out Reference3 reference))
                {
                    if (reference.AutoReferenced)
                    {
                        continue;
                    }

                    // Only remove the reference if it is pointing at a different location or a different version,
                    //   because otherwise the project reloads or shows the file as modified after the build
                    try
                    {
                        Version currentVersion = new Version(reference.Version);

                        bool targetLocationMatches = string.Equals(reference.Path, referencedAssembly.Location, StringComparison.OrdinalIgnoreCase);
                        if (currentVersion == referencedAssembly.Version && targetLocationMatches)
                        {
                            SetSpecificVersionOnReference(reference);
                            continue;
                        }
                        else
                        {
                            // Removing before adding below avoids having two references with the
                            // same name after the re-add.
                            reference.Remove();
                        }
                    }
                    catch (ArgumentException)
                    {
                    }
                    catch (FormatException)
                    {
                    }
                    catch (OverflowException)
                    {
                    }
                }

                // Reached for brand-new references, for replaced ones, and when parsing the
                // existing version throws one of the caught exceptions, in which case the old
                // reference was not removed.
                Reference result = vsProject.References.Add(referencedAssembly.Location);
                SetSpecificVersionOnReference(result);
            }
        }

        /// <summary>
        /// Names starting with "Microsoft." or "System." are skipped, as are references that are
        /// not Reference3 and auto-referenced ones. For the rest, SpecificVersion and CopyLocal are
        /// set to true.
        /// </summary>
        private static void SetSpecificVersionOnReference(Reference reference)
        {
            if (reference.Name.StartsWith("Microsoft.", StringComparison.OrdinalIgnoreCase) ||
                reference.Name.StartsWith("System.", StringComparison.OrdinalIgnoreCase))
            {
                // Do not set the specific version for global assemblies
                //   because they are properly referenced with the install.
                return;
            }

            if (reference is Reference3 reference3)
            {
                if (reference3.AutoReferenced)
                {
                    return;
                }

                // A COMException from either setter is ignored; if it comes from SpecificVersion,
                // CopyLocal is left unchanged.
                try
                {
                    reference3.SpecificVersion = true;
                    reference3.CopyLocal = true;
                }
                catch (COMException)
                {
                }
            }
        }
    }
}
