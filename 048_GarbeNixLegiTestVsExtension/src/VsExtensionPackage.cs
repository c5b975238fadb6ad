/*
 * Visual Studio package that registers tool windows, an editor for .legitest files and menu
 * commands, and puts tool windows and test runs behind a licence check. Initialize reads the
 * licence without prompting and wires commands to their handlers and query-status callbacks. It
 * also subscribes to Messenger messages, build events and project-item renames, and starts an
 * external process that registers the custom tool. CheckActivation may prompt for activation and
 * re-read the licence through ShowRegistration. Renaming a .legitest item moves its _Output and
 * _Assets folders and rewrites namespace lines in their .cs files. Dispose detaches the build
 * watcher using the cookie saved in Initialize.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using EnvDTE;
using EnvDTE80;
using GalaSoft.MvvmLight.Messaging;
using log4net;
using Microsoft.VisualStudio;
using Microsoft.VisualStudio.OLE.Interop;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.Shell.Interop;
using GarbeNix.Common.Helper;
using GarbeNix.Common.SoftSecure;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Core.Messages;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.VsExtension.Helper;
using GarbeNix.LegiTest.VsExtension.Messages;
using GarbeNix.LegiTest.VsExtension.Views;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.SoftSecure;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.VsExtension
{
    /// <summary>
    /// VS package that provides:
    /// 1. A set of tool windows.
    /// 2. A set of commands and their execution logic.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "VS Extension packages design is external")]
    [ProvideBindingPath] // We need to add our own folder to the assembly resolution path
    [ProvideAutoLoad("ADFC4E64-0397-11D1-9F4E-00A0C911004F")] // determine that our assemblies should be fulfilled for any IDE session
    [PackageRegistration(UseManagedResourcesOnly = true)]
    [InstalledProductRegistration("#110", "#112", "2017.3.3.710", IconResourceID = 400)]
    [ProvideMenuResource("Menus.ctmenu", 1)]
    [ProvideToolWindow(typeof(TestSuiteComponentsToolWindow))]
    [ProvideToolWindow(typeof(ElementEditorToolWindow), Orientation = ToolWindowOrientation.Right, Style = VsDockStyle.Tabbed, Transient = true)]
    [ProvideToolWindow(typeof(FindUsagesToolWindow), Orientation = ToolWindowOrientation.Bottom, Style = VsDockStyle.Tabbed, Transient = true)]
    [ProvideToolWindow(typeof(FindSourcesToolWindow), Orientation = ToolWindowOrientation.Bottom, Style = VsDockStyle.Tabbed, Transient = true)]
    [ProvideToolWindowVisibility(typeof(ElementEditorToolWindow), "f1536ef8-92ec-443c-9ed7-fdadf150da82")]
    [ProvideToolWindowVisibility(typeof(FindUsagesToolWindow), "f1536ef8-92ec-443c-9ed7-fdadf150da82")]
    [ProvideToolWindowVisibility(typeof(FindSourcesToolWindow), "f1536ef8-92ec-443c-9ed7-fdadf150da82")]
    [ProvideEditorExtension(typeof(EditorFactory), ".legitest", 50, ProjectGuid = "{A2FE74E1-B743-11d0-AE1A-00A0C90FFFC3}", TemplateDir = @"ItemTemplates", NameResourceID = 105, DefaultName = "LegiTestSuite")]
    [ProvideKeyBindingTable("3eb83a0a-1f5d-439e-8468-b45ba5cf91b6", 102)]
    [ProvideEditorLogicalView(typeof(EditorFactory), LogicalViewID.TextView, IsTrusted = true)]
    [ProvideEditorFactory(typeof(EditorFactory), 110, TrustLevel = __VSEDITORTRUSTLEVEL.ETL_AlwaysTrusted)]
    [Guid("e69b5acc-2e09-49f1-b4e1-b5afd7289037")]
    [ExcludeFromCodeCoverage]
    public sealed class VsExtensionPackage : Package
    {
        // Cookie from AdviseUpdateSolutionEvents; it stays 0 when no build manager was found, and
        // Dispose unadvises only when it is non-zero.
        private uint _updateSolutionEventsCookie;

        // Build manager obtained in Initialize; null when the service is unavailable, and then no
        // build events are watched.
        private IVsSolutionBuildManager2 _solutionBuildManager;

        // Sink passed to AdviseUpdateSolutionEvents, constructed with this package.
        private BuildEventWatcher _buildEventWatcher;

        private ProjectItemsEvents _projectItemsEvents;

        // Runs once, before the first instance is created or any static member is used, so
        // DependencyManager is initialized before the package constructor and Initialize run.
        static VsExtensionPackage()
        {
            DependencyManager.Initialize();
        }

        /// <summary>
        /// Gets a value indicating whether this instance is licensed.
        /// </summary>
        /// <value><c>true</c> if this instance is licensed; otherwise, <c>false</c>.</value>
        public bool IsLicensed { get; private set; }

        public VsExtensionPackage()
        {
            // Registered in the constructor, before Initialize, so group selection is tracked from
            // the moment the package exists. The handler is static, so the value is shared by all
            // instances.
            Messenger.Default.Register<GroupSelectedChangedMessage>(this, OnSetSelectedGroupName);
        }

        // Last group name sent in a GroupSelectedChangedMessage. It is null until the first
        // message arrives, and each later message overwrites it.
        internal static string LastSelectedGroupName { get; private set; }

        private static void OnSetSelectedGroupName(GroupSelectedChangedMessage message)
        {
            LastSelectedGroupName = message.GroupName;
        }

        #region Menu Handlers

        /// <summary>Handler for the command from the menu</summary>
        private void ShowTestSuiteComponentsToolWindow(object sender, EventArgs e)
        {
            ShowToolWindow<TestSuiteComponentsToolWindow>();
        }

        /// <summary>Handler for the command from the menu</summary>
        private void ShowElementEditorToolWindow(object sender, EventArgs e)
        {
            ShowToolWindow<ElementEditorToolWindow>();
        }

        // Opens a fixed product page through the IDE's ItemOperations.Navigate; without a DTE
        // instance the command does nothing.
        private void ShowPurchaseLegiTestBrowserWindow(object sender, EventArgs e)
        {
            var dte = VsHierarchyHelper.GetDteInstance();
            if (dte == null)
            {
                return;
            }
            dte.ItemOperations.Navigate("https://www.vendor.example/Products/LegiTest");
        }

        // Shared by the two tool-window commands. It returns silently when activation fails or is
        // declined. It calls FindToolWindow with id 0 and create set to true, so the single
        // instance is made on first use. It throws NotSupportedException when no window or frame
        // comes back, and a failing HRESULT from Show becomes an exception through
        // ErrorHandler.ThrowOnFailure.
        private void ShowToolWindow<T>()
        {
            if (!CheckActivation())
            {
                return;
            }
            var window = FindToolWindow(typeof(T), 0, true);
            if ((window == null) || (window.Frame == null))
            {
                throw new NotSupportedException(Resources.CanNotCreateWindow);
            }
            ErrorHandler.ThrowOnFailure(((IVsWindowFrame)window.Frame).Show());
        }

        // Unwraps the sender for the query-status callbacks; a sender that is not an
        // OleMenuCommand is ignored and the action never runs.
        private static void RunOnMenuCommand(object sender, Action<OleMenuCommand> action)
        {
            var menuCommand = sender as OleMenuCommand;
            if (menuCommand == null)
            {
                return;
            }
            action(menuCommand);
        }

        #region OnBeforeQueryStatus

        // Shows the add-suite item only when exactly one project is active and its FullName ends
        // in .csproj, compared case-insensitively. The item is hidden first, so a null project or
        // a FullName that throws NotImplementedException leaves it hidden. A .vbproj or a
        // selection of two projects also hides it.
        private static void AddSuiteMenuItemOnBeforeQueryStatus(object sender, EventArgs eventArgs)
        {
            RunOnMenuCommand(sender, menuCommand =>
                                     {
                                         menuCommand.Visible = false;
                                         var project = GetActiveProject();
                                         try
                                         {
                                             if ((project != null) && project.FullName.EndsWith(".csproj", StringComparison.OrdinalIgnoreCase))
                                             {
                                                 menuCommand.Visible = true;
                                             }
                                         }
                                         catch (NotImplementedException)
                                         {
                                             menuCommand.Visible = false;
                                         }
                                     });
        }

        #endregion

        /// <summary>
        /// Gets the project that is currently opened.
        /// </summary>
        /// <returns></returns>
        private static Project GetActiveProject()
        {
            return GetActiveProject(VsHierarchyHelper.GetDteInstance());
        }

        /// <summary>Gets the active project.</summary>
        /// <param name="dte">The DTE.</param>
        /// <returns></returns>
        private static Project GetActiveProject(DTE dte)
        {
            if (dte == null)
            {
                return null;
            }

            try
            {
                var activeProjects = dte.ActiveSolutionProjects as Array;
                if ((activeProjects == null) || (activeProjects.Length != 1))
                {
                    return null;
                }
                return activeProjects.GetValue(0) as Project;
            }
            // VS might return a zombie DTE object that can not be queried. In this case does not matter what do we return - 
            // will not be able to get any context anywhay.
            catch (COMException)
            {
                return null;
            }
        }

        // Visible and Enabled start false and become true together only for a single selected
        // project item whose project has suites, so the publish item is either fully available or
        // absent.
        public static void PublishProjectMenuItemOnBeforeQueryStatus(object sender, EventArgs eventArgs)
        {
            RunOnMenuCommand(sender, menuCommand =>
                                     {
                                         menuCommand.Visible = false;
                                         menuCommand.Enabled = false;
                                         Project project;
                                         IVsHierarchy hierarchy;
                                         if (!VsHierarchyHelper.IsSingleProjectItemSelection(out hierarchy, out project))
                                         {
                                             return;
                                         }
                                         if (VsHierarchyHelper.HasLegiTestSuites(project))
                                         {
                                             menuCommand.Visible = true;
                                             menuCommand.Enabled = true;
                                         }
                                     });
        }

        #region Execute

        // Opens the publish dialog for the single selected project and, when it closes with true,
        // publishes into the Build output pane. Suite file names are materialized with ToList.
        // Configuration names are passed as a deferred LINQ query over ConfigurationRowNames, with
        // null entries dropped and the rest turned into strings.
        private static void PublishProject(object sender, EventArgs e)
        {
            Project project;
            IVsHierarchy hierarchy;
            if (!VsHierarchyHelper.IsSingleProjectItemSelection(out hierarchy, out project))
            {
                return;
            }

            var publishAssemblyDialog = new PublishAssemblyDialog(VsHierarchyHelper.GetLegiTestFilenames(project).ToList(),
                                                                  from x in (object[])project.ConfigurationManager.ConfigurationRowNames where x != null select x.ToString());
            // A null or false result, such as a cancelled dialog, ends the command without
            // publishing.
            var result = WindowHelper.ShowVsDialog(publishAssemblyDialog);
            if (result.HasValue && result.Value)
            {
                // Publishing is skipped when either the output window service or the build pane
                // cannot be obtained, since PublishHelper is given that pane to write to.
                var outputWindow = GetGlobalService(typeof(SVsOutputWindow)) as IVsOutputWindow;
                var buildPaneUiId = Microsoft.VisualStudio.VSConstants.GUID_BuildOutputWindowPane;
                IVsOutputWindowPane outputWindowPane = null;
                if (outputWindow != null)
                {
                    outputWindow.GetPane(ref buildPaneUiId, out outputWindowPane);
                }
                if (outputWindowPane == null)
                {
                    return;
                }
                var publishHelper = new PublishHelper(publishAssemblyDialog.TargetConfiguration, outputWindowPane, project);
                publishHelper.StartPublish();
            }
        }

        #endregion

        // Adds a suite from the C# item template to the single active project. It stops without a
        // message when there is no active project, no Solution2 or no template path.
        private static void AddSuite(object sender, EventArgs e)
        {
            var dte = VsHierarchyHelper.GetDteInstance();
            var project = GetActiveProject(dte);
            if (project == null)
            {
                return;
            }

            var solution = dte?.Solution as Solution2;
            if (solution == null)
            {
                return;
            }

            var projectItemTemplate = solution.GetProjectItemTemplate("CSharpItemTemplate.zip", "CSharp");
            if (string.IsNullOrEmpty(projectItemTemplate))
            {
                return;
            }

            var projectFolderName = Path.GetDirectoryName(project.FileName);

            // Names of the project's top-level items only, matched case-insensitively; items
            // inside folders do not block a name.
            var existingFileNames = new HashSet<string>(
                project.ProjectItems.OfType<ProjectItem>().Select(x => x.Name),
                StringComparer.OrdinalIgnoreCase);

            // Picks the first free name TestSuiteN.legitest, starting at 1, that is neither a
            // top-level item name nor an existing file in the project folder. Example:
            // TestSuite1.legitest is in the project and TestSuite2.legitest is on disk but not in
            // the project. N then goes 1, 2, 3 and TestSuite3.legitest is used.
            var sampleNumber = 1;
            var suggestedFileName = string.Format(CultureInfo.InvariantCulture, "TestSuite{0}.legitest", sampleNumber);
            while (existingFileNames.Contains(suggestedFileName) || ((projectFolderName != null) && File.Exists(Path.Combine(projectFolderName, suggestedFileName))))
            {
                sampleNumber++;
                suggestedFileName = string.Format(CultureInfo.InvariantCulture, "TestSuite{0}.legitest", sampleNumber);
            }

            project.ProjectItems.AddFromTemplate(projectItemTemplate, suggestedFileName);
        }

        // Handles the IDE's item-rename event, ignoring everything while unlicensed and any item
        // whose new name does not end in .legitest. For a suite with a file, it loads that file
        // and passes the suite's UniqueId to CustomToolSuspensionTracker.Suspend. It then moves
        // the companion folders named after the old suite to names built from the new one.
        private void OnItemRenamed(ProjectItem projectItem, string oldName)
        {
            if (!IsLicensed)
            {
                return;
            }

            if (!projectItem.Name.EndsWith(".legitest", StringComparison.OrdinalIgnoreCase))
            {
                return;
            }

            if (projectItem.FileCount > 0)
            {
                var testSuite = new TestSuite();
                // FileNames[0] is read after the rename, so the suite content comes from the file
                // under its new name.
                var fileName = projectItem.FileNames[0];
                testSuite.LoadContentFrom(fileName);
                CustomToolSuspensionTracker.Suspend(testSuite.UniqueId);
            }

            var project = projectItem.ContainingProject;
            // Both names go through the same steps: extension removed, GetSafeFileName with '_',
            // spaces turned into underscores. This keeps the folder names in step with the suite
            // name, e.g. 'My Suite.legitest' becomes 'My_Suite' when GetSafeFileName keeps the
            // space.
            var newName = Path.GetFileNameWithoutExtension(projectItem.Name).GetSafeFileName('_').Replace(' ', '_');
            oldName = Path.GetFileNameWithoutExtension(oldName).GetSafeFileName('_').Replace(' ', '_');
            // The _Output folder is passed as groupable and the _Assets folder is not; the flag
            // goes on to VsHierarchyHelper.RenameFolder.
            MoveSolutionFolder("{0}_Output", oldName, newName, project, true);
            MoveSolutionFolder("{0}_Assets", oldName, newName, project, false);
        }

        // Finds the old folder by case-insensitive name among the project's top-level items and
        // returns when it is absent or has no file path. It rewrites namespace lines in the
        // folder's .cs files, then has VsHierarchyHelper.RenameFolder produce the new folder, and
        // finally deletes the old directory.
        private static void MoveSolutionFolder(string folderFormat, string oldName, string newName, Project parent, bool isGroupable)
        {
            var oldFolder = string.Format(CultureInfo.CurrentCulture, folderFormat, oldName);
            var newFolder = string.Format(CultureInfo.CurrentCulture, folderFormat, newName);
            var folder =
                parent.ProjectItems
                    .OfType<ProjectItem>()
                    .FirstOrDefault(x => string.Equals(x.Name, oldFolder, StringComparison.OrdinalIgnoreCase));
            if ((folder == null) || (folder.FileCount <= 0))
            {
                return;
            }

            var fullPathFolderName = folder.FileNames[0];
            // Strips every trailing backslash but keeps at least one character, e.g.
            // C:\Proj\A_Output\ becomes C:\Proj\A_Output, so the path serves as the directory to
            // search and delete.
            for (; fullPathFolderName.EndsWith("\\", StringComparison.Ordinal) && (fullPathFolderName.Length > 1); fullPathFolderName = fullPathFolderName.Substring(0, fullPathFolderName.Length - 1))
            {
                // noop
            }

            // Here when we really move the folder, we need to handle namespace renames in files within
            foreach (var filePath in Directory.GetFiles(fullPathFolderName, "*.cs", SearchOption.TopDirectoryOnly))
            {
                // Each .cs file directly in the folder is read whole; subfolders are not searched,
                // so files there keep their namespace.
                var lines = File.ReadAllLines(filePath);
                var changed = false;
                for (var i = 0; i < lines.Length; i++)
                {
                    var line = lines[i];
                    // The test is case-insensitive but needs 'namespace' at the very start of the
                    // line, so an indented namespace line is left alone.
                    if (!line.StartsWith("namespace", StringComparison.OrdinalIgnoreCase))
                    {
                        continue;
                    }
                    // Only lines that start with "namespace" are rewritten, and only the folder's
                    // own part after a dot is replaced. A suite renamed from "A" to "B" turns
                    // "namespace AppA.A_Output" into "namespace AppA.B_Output".
                    lines[i] = line.Replace("." + oldFolder, "." + newFolder);
                    // changed is set for every namespace line, even one the Replace left as it
                    // was, so such a file is still written back.
                    changed = true;
                }
                if (!changed)
                {
                    continue;
                }
                File.WriteAllLines(filePath, lines);
            }

            // The new folder comes from RenameFolder before the old directory is deleted. The
            // delete is recursive, and an IOException such as a locked file is swallowed, leaving
            // the old directory in place; other exception types propagate.
            VsHierarchyHelper.RenameFolder(newFolder, fullPathFolderName, parent, isGroupable);
            try
            {
                Directory.Delete(fullPathFolderName, true);
            }
            catch (IOException)
            {
                // noop
            }
        }

        #endregion

        #region Package Members

        /// <summary>
        /// Runs when Visual Studio loads the package: reads the licence without prompting, wires the
        /// menu commands (ids in LegiTestPackageCommands and GarbeNixCommands), registers the
        /// .legitest editor, the find windows, the build watcher and rename handling, and registers
        /// the custom tool.
        /// </summary>
        protected override void Initialize()
        {
            base.Initialize();
            try
            {
                CheckLicense(true);
            }
            catch (InvalidOperationException exc)
            {
                // A licence manager that cannot start leaves the package unlicensed; each command
                // that needs the licence meets the check again.
                LogManager.GetLogger("VsExtensionPackage").Error("The license could not be read", exc);
            }

            // Without the menu command service no command is registered, but the editor, messages
            // and events below are still set up.
            var commandService = GetService(typeof(IMenuCommandService)) as OleMenuCommandService;
            if (commandService != null)
            {
                var commands = LegiTestExtensionGuids.PackageCommands;
                AddCommand(commandService, commands, LegiTestPackageCommands.RunAllTests, RunAllTestsCallback, null);
                AddCommand(commandService, commands, LegiTestPackageCommands.ShowToolbox, ShowTestSuiteComponentsToolWindow, null);
                AddCommand(commandService, commands, LegiTestPackageCommands.ShowToolboxMenu, ShowTestSuiteComponentsToolWindow, null);
                AddCommand(commandService, commands, LegiTestPackageCommands.ShowElementEditor, ShowElementEditorToolWindow, null);
                AddCommand(commandService, commands, LegiTestPackageCommands.PurchaseLegiTest, ShowPurchaseLegiTestBrowserWindow, null);
                // The project-node context menu and the project menu share AddSuite and its
                // visibility callback. The publish command also gets a query-status callback,
                // while the rest get none.
                AddCommand(commandService, commands, LegiTestPackageCommands.AddLegiTestSuiteProjectNodeContextMenu, AddSuite, AddSuiteMenuItemOnBeforeQueryStatus);
                AddCommand(commandService, commands, LegiTestPackageCommands.AddLegiTestSuiteProjectMenu, AddSuite, AddSuiteMenuItemOnBeforeQueryStatus);
                AddCommand(commandService, commands, LegiTestPackageCommands.PublishLegiTestProject, PublishProject, PublishProjectMenuItemOnBeforeQueryStatus);
                AddCommand(commandService, GarbeNixGuids.TopMenuCommandSet, GarbeNixCommands.RegisterTopMenu, RegisterCallback, null);
            }

            // Registers the editor factory for .legitest files; ShowUsagesWindow and
            // ShowSourcesWindow then answer messages sent through the default Messenger.
            RegisterEditorFactory(new EditorFactory(this));
            Messenger.Default.Register<ShowUsagesWindowMessage>(this, ShowUsagesWindow);
            Messenger.Default.Register<ShowSourcesWindowMessage>(this, ShowSourcesWindow);

            // The cookie from AdviseUpdateSolutionEvents is kept so Dispose can detach the
            // watcher.
            _solutionBuildManager = GetService(typeof(SVsSolutionBuildManager)) as IVsSolutionBuildManager2;
            if (_solutionBuildManager != null)
            {
                _buildEventWatcher = new BuildEventWatcher(this);
                _solutionBuildManager.AdviseUpdateSolutionEvents(_buildEventWatcher, out _updateSolutionEventsCookie);
            }

            // The events object is kept in a field; a collected one stops raising its events.
            var events = (GetService(typeof(DTE)) as DTE)?.Events as Events2;
            if (events != null)
            {
                _projectItemsEvents = events.ProjectItemsEvents;
                _projectItemsEvents.ItemRenamed += OnItemRenamed;
            }

            try
            {
                ExecuteCustomToolRegistration();
            }
            catch (System.ComponentModel.Win32Exception exc)
            {
                // Without the registration tool beside the package the custom tool stays
                // unregistered; the package works on.
                LogManager.GetLogger("VsExtensionPackage").Error("The custom tool could not be registered", exc);
            }
        }

        // Creates an OleMenuCommand for commandSet and commandId with invoke as its handler.
        // beforeQueryStatus is attached only when given, so commands passed null keep the state
        // the command service gives them.
        private static void AddCommand(OleMenuCommandService commandService, Guid commandSet, int commandId, EventHandler invoke, EventHandler beforeQueryStatus)
        {
            var command = new OleMenuCommand(invoke, new CommandID(commandSet, commandId));
            if (beforeQueryStatus != null)
            {
                command.BeforeQueryStatus += beforeQueryStatus;
            }
            commandService.AddCommand(command);
        }

        /// <param name="disposing">true if called from Dispose</param>
        protected override void Dispose(bool disposing)
        {
            // Build events are unadvised only on an explicit dispose, and only when Initialize got
            // a cookie; the finalizer path returns right after the base class.
            base.Dispose(disposing);
            if (!disposing)
            {
                return;
            }
            if ((_solutionBuildManager != null) && (_updateSolutionEventsCookie != 0))
            {
                _solutionBuildManager.UnadviseUpdateSolutionEvents(_updateSolutionEventsCookie);
            }
        }

        #endregion

        // Reads the licence and, unless silent, prompts for activation when the result is
        // unlicensed. Initialize calls it silently, so loading the package shows no dialog.
        private void CheckLicense(bool silent = false)
        {
            SetLicensed(GetLicense());
            if (!IsLicensed && !silent)
            {
                CheckActivation();
            }
        }

        // Licensed only when a licence exists and its IsTestingExtensionEnabled feature reads
        // true; a null licence gives false.
        private void SetLicensed(LicenseDetails license)
        {
            IsLicensed = (license != null) && license.GetBoolFeatureValue("IsTestingExtensionEnabled", false, true);
        }

        // Returns true at once when already licensed. Otherwise it makes sure the licence manager
        // exists, asks a yes/no question, and on yes shows the registration window, which re-reads
        // the licence. The result is IsLicensed after that, so declining or a failed activation
        // gives false.
        public bool CheckActivation()
        {
            if (IsLicensed)
            {
                return true;
            }
            if (!ClientLicenseManager.IsInitialized)
            {
                ClientLicenseManager.CreateInstance(new GarbeNixSoftSecureConstants());
            }
            var editorFactory = VsDialogProviderFactory.CreateDialogProvider("LegiTest");
            if (editorFactory.ShowYesNo(DialogType.Question, Resources.EditorFactory_CreateEditorInstance_No_license_found, Resources.EditorFactory_CreateEditorInstance_No_license_could_be_found_for_LegiTest___would_you_like_to_activate_it_now_))
            {
                ShowRegistration();
            }
            return IsLicensed;
        }

        // Creates the licence manager on first use and asks it for the licence under 'LT' with
        // this assembly's version, a fixed UTC timestamp and a 14-day span.
        private LicenseDetails GetLicense()
        {
            if (!ClientLicenseManager.IsInitialized)
            {
                ClientLicenseManager.CreateInstance(new GarbeNixSoftSecureConstants());
            }
            var license = ClientLicenseManager.Instance.GetLicense("LT", new FileVersion(GetType().Assembly.GetName().Version.ToString()), new DateTime(636352982757476746, DateTimeKind.Utc), TimeSpan.FromDays(14));
            return license;
        }

        // After activation passes, sends a RunTestSuiteTestsMessage through the default Messenger;
        // the package does not run tests itself.
        private void RunAllTestsCallback(object sender, EventArgs e)
        {
            if (!CheckActivation())
            {
                return;
            }
            Messenger.Default.Send(new RunTestSuiteTestsMessage());
        }

        // Opens the registration window directly, even when a licence is already active, after
        // making sure the licence manager exists.
        private void RegisterCallback(object sender, EventArgs e)
        {
            if (!ClientLicenseManager.IsInitialized)
            {
                ClientLicenseManager.CreateInstance(new GarbeNixSoftSecureConstants());
            }
            ShowRegistration();
        }

        // Shows the activation window modally and then re-reads the licence, so IsLicensed
        // reflects what the window did.
        private void ShowRegistration()
        {
            var window = new SoftwareActivation("LT");
            var ownerWindow = VsDialogProviderFactory.GetBaseWindow();
            if (ownerWindow != null)
            {
                // Setting Owner through WindowInteropHelper parents the WPF window to the IDE's
                // main window handle; the helper object is not needed afterwards.
                var helper = new System.Windows.Interop.WindowInteropHelper(window) { Owner = ownerWindow.Handle };
            }
            window.ShowDialog();
            SetLicensed(GetLicense());
        }

        // Starts LegiTestToolRegistration.exe from the package folder with quoted arguments
        // describing the custom tool type, without waiting for it to finish. Nothing starts when
        // the type has no GuidAttribute that parses to a non-empty GUID.
        private void ExecuteCustomToolRegistration()
        {
            var type = typeof(LegiTestCustomTool);
            var parsedGuid = Guid.Empty;
            // Any stops at the first attribute that parses to a non-empty GUID, so parsedGuid
            // keeps that value; if none does, the method returns.
            if (
                !type.GetCustomAttributes(typeof(GuidAttribute), true)
                     .OfType<GuidAttribute>()
                     .Any(
                         x =>
                         !string.IsNullOrWhiteSpace(x.Value) && Guid.TryParse(x.Value, out parsedGuid) &&
                         parsedGuid != Guid.Empty) || (parsedGuid == Guid.Empty))
            {
                return;
            }
            var dte = GetService(typeof(DTE)) as DTE;
            double value;
            if (dte != null)
            {
                // The IDE version is the text up to the first space, parsed with the invariant
                // culture. An unparseable value, 11.0 or lower, or a missing DTE all give 12.0.
                // For example '14.0' yields 14.0, which the N1 format turns back into the first
                // argument '14.0'.
                var spaceIndex = dte.Version.IndexOf(" ", StringComparison.OrdinalIgnoreCase);
                if (!double.TryParse((spaceIndex < 0) ? dte.Version : dte.Version.Substring(0, spaceIndex), NumberStyles.Float, CultureInfo.InvariantCulture, out value) ||
                    (value <= 11.0))
                {
                    value = 12.0;
                }
            }
            else
            {
                value = 12.0;
            }
            // The argument order is fixed: version, type name, braced upper-case GUID, assembly
            // full name, type full name, code base, mscoree.dll from the 32-bit system folder,
            // 'Both', a description, the flags True, True, False, and the .legitest extension.
            var arguments = new List<string>
                            {
                                value.ToString("N1", CultureInfo.InvariantCulture), type.Name, parsedGuid.ToString("B").ToUpperInvariant(),
                                type.Assembly.FullName, type.FullName, type.Assembly.CodeBase,
                                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.SystemX86), "mscoree.dll"),
                                "Both", "LegiTest Generator Tool for Visual Studio", true.ToString(), true.ToString(), false.ToString(), ".legitest"
                            };
            var executingAssemblyFolder = Path.GetDirectoryName(GetType().Assembly.Location);
            if (executingAssemblyFolder == null)
            {
                return;
            }
            var toolPath = Path.Combine(executingAssemblyFolder, "LegiTestToolRegistration.exe");
            // Each argument is wrapped in double quotes and appended after a space, starting from
            // an empty string. Trim then drops the leading space, so '14.0' and 'X' become "14.0"
            // "X".
            var processParameters = arguments.Aggregate(string.Empty, (current, arg) => string.Format(CultureInfo.InvariantCulture, "{0} \"{1}\"", current, arg));
            var startInformation = new System.Diagnostics.ProcessStartInfo(toolPath, processParameters.Trim()) { CreateNoWindow = true, WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden, UseShellExecute = true };
            var process = new System.Diagnostics.Process { EnableRaisingEvents = true, StartInfo = startInformation };
            // A missing tool makes Start throw Win32Exception, which Initialize catches and logs.
            process.Start();
        }

        // Fills and shows the find-usages window. A null message throws, and when activation fails
        // GetToolWindow gives null and the method returns. The header reads e.g. Found 3 usages of
        // 'Customer'. The content is sent with the control's ViewModelInstanceId as the Messenger
        // token, so only that view model receives it.
        private void ShowUsagesWindow(ShowUsagesWindowMessage message)
        {
            if (message == null)
            {
                throw new ArgumentNullException("message");
            }
            var window = GetToolWindow<FindUsagesToolWindow>();
            if (window == null)
            {
                return;
            }
            var findUsagesUserControl = window.FindUsagesControl;
            if (findUsagesUserControl != null)
            {
                var header = string.Format(CultureInfo.CurrentCulture, "Found {0} usages of '{1}'", message.TotalUsages, message.ObjectName);
                Messenger.Default.Send(new SetUsagesWindowContentMessage(header, message.UsagesTree, message.TestSuiteDesignerViewModelInstanceId), findUsagesUserControl.ViewModelInstanceId);
            }

            // The frame is shown even when the control is not available and no content was sent.
            ErrorHandler.ThrowOnFailure(((IVsWindowFrame)window.Frame).Show());
        }

        // Same steps as ShowUsagesWindow for the find-sources window; the count in the header is
        // taken from Sources.Count rather than a separate total.
        private void ShowSourcesWindow(ShowSourcesWindowMessage message)
        {
            if (message == null)
            {
                throw new ArgumentNullException("message");
            }
            var window = GetToolWindow<FindSourcesToolWindow>();
            if (window == null)
            {
                return;
            }
            var findSourcesUserControl = window.FindSourcesControl;
            if (findSourcesUserControl != null)
            {
                var header = string.Format(CultureInfo.CurrentCulture, "Found {0} sources for '{1}'", message.Sources.Count, message.ObjectName);
                Messenger.Default.Send(new SetSourcesWindowContentMessage(header, message.Sources, message.TestSuiteDesignerViewModelInstanceId), findSourcesUserControl.ViewModelInstanceId);
            }

            ErrorHandler.ThrowOnFailure(((IVsWindowFrame)window.Frame).Show());
        }

        // Returns null only when activation fails. Otherwise it creates the single instance (id 0)
        // if needed and throws NotSupportedException when no window or frame exists or the window
        // is not a T.
        private T GetToolWindow<T>() where T : class
        {
            if (!CheckActivation())
            {
                return null;
            }
            var tW = FindToolWindow(typeof(T), 0, true);
            if ((tW == null) || (tW.Frame == null))
            {
                throw new NotSupportedException(Resources.CanNotCreateWindow);
            }
            var interfaceReference = tW as T;
            if (interfaceReference == null)
            {
                throw new NotSupportedException(Resources.CanNotCreateWindow);
            }
            return interfaceReference;
        }
    }
}
