/*
 * Generates test code for a LegiTest suite into a new temporary folder, then adds the generated
 * files and assembly references to the Visual Studio project that holds the suite file. The public
 * GenerateTestOutput overloads check the input, store the loggers in a field that every later step
 * reads, find the project hierarchy and build a destination folder name, then pass control to
 * GenerateOutput. GenerateOutput picks NUnit or MSTest components and runs the generator.
 * HandlePostGenerationActions then writes any parameters, updates the project, deletes the
 * temporary folder and may rewrite version attributes in AssemblyInfo.cs.
 */
namespace GarbeNix.LegiTest.VsExtension
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using Microsoft.CSharp;
    using Microsoft.VisualStudio.Shell.Interop;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Serialization;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Contracts.Generation;
    using GarbeNix.LegiTest.Core.Schema;
    using GarbeNix.LegiTest.CodeGeneration;
    using GarbeNix.LegiTest.CodeGeneration.MSTest;
	using GarbeNix.LegiTest.CodeGeneration.NUnit;

	public sealed class VisualStudioTestGenerator
    {
        /// <summary>
        /// Set at the start of each four-argument GenerateTestOutput call and read by every later
        /// logging step, including the generator event handler. A second call on the same instance
        /// replaces it.
        /// </summary>
        private System.Collections.Generic.IList<GarbeNix.LegiTest.Contracts.Core.IMessageLogger> _loggers;
        
        public void GenerateTestOutput(
          string testSuiteFilepath,
          GarbeNix.LegiTest.Contracts.Core.ITestSuite testSuite)
        {
            // Runs with no loggers and in non-interactive mode.
            this.GenerateTestOutput(testSuiteFilepath, testSuite, Enumerable.Empty<GarbeNix.LegiTest.Contracts.Core.IMessageLogger>());
        }
        public void GenerateTestOutput(
          string testSuiteFilepath,
          GarbeNix.LegiTest.Contracts.Core.ITestSuite testSuite,
          System.Collections.Generic.IEnumerable<GarbeNix.LegiTest.Contracts.Core.IMessageLogger> loggers)
        {
            // Runs non-interactively, so a generation failure is only logged and no dialog is
            // shown.
            this.GenerateTestOutput(testSuiteFilepath, testSuite, loggers, false);
        }
        public void GenerateTestOutput(
          string testSuiteFilepath,
          GarbeNix.LegiTest.Contracts.Core.ITestSuite testSuite,
          System.Collections.Generic.IEnumerable<GarbeNix.LegiTest.Contracts.Core.IMessageLogger> loggers,
          bool isInteractive)
        {
            if (string.IsNullOrWhiteSpace(testSuiteFilepath))
            {
                throw new System.ArgumentException(GarbeNix.LegiTest.VsExtension.Resources.TheParameterValueIsInvalid, "testSuiteFilepath");
            }
            if (testSuite == null)
            {
                throw new System.ArgumentNullException("testSuite");
            }
            // A null sequence becomes an empty list. ToList takes a snapshot, so later logging
            // never re-enumerates a lazy caller sequence.
            this._loggers = (loggers ?? Enumerable.Empty<GarbeNix.LegiTest.Contracts.Core.IMessageLogger>()).ToList<GarbeNix.LegiTest.Contracts.Core.IMessageLogger>();
            IVsHierarchy vsHierarchyFromFilepath = GarbeNix.LegiTest.VsExtension.VsHierarchyHelper.GetVsHierarchyFromFilepath(testSuiteFilepath);
            // The method returns without logging anything when the suite file belongs to no loaded
            // project.
            if (vsHierarchyFromFilepath == null)
                return;
            // Worked example: a suite name whose safe form is "Smoke Tests" gives
            // "Smoke_Tests_Output". This name is used both as the project folder and as the
            // namespace suffix.
            string destinationFolderName = string.Format(CultureInfo.CurrentCulture, "{0}_Output", new object[1]
            {
                testSuite.Name.GetSafeFileName('_').Replace(' ', '_')
            });
            DirectoryInfo directoryInfo = VisualStudioTestGenerator.CreateTemporaryTargetFolder();
            // The file list is materialized before any deletion, so the folder is not changed
            // while it is being enumerated. The File.Exists filter skips entries that have already
            // disappeared. This matters when CreateTemporaryTargetFolder returns a directory that
            // already existed.
            foreach (string staleFile in directoryInfo.EnumerateFiles("*.*", SearchOption.TopDirectoryOnly).Select<FileInfo, string>(x => x.FullName).ToList<string>().Where<string>(File.Exists))
                File.Delete(staleFile);
           
            this.GenerateOutput(testSuite, isInteractive, directoryInfo, vsHierarchyFromFilepath, destinationFolderName);
        }
        
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is last-chance handler")]
        private void GenerateOutput(
          GarbeNix.LegiTest.Contracts.Core.ITestSuite testSuite, bool isInteractive,
          DirectoryInfo targetFolder, IVsHierarchy hierarchy,
          string destinationFolderName)
        {
            ITestDecorator decorator;
            // Only MSTest selects the MSTest components. Every other framework value, including
            // any future or unknown one, falls to NUnit.
            if (testSuite.TargetFrameworkType != TestFrameworkType.MSTest)
            {
                decorator = new NUnitTestDecorator();
            }
            else
            {
                decorator = new MSTestTestDecorator();
            }

            IAssertEmitter emitter;
            if (testSuite.TargetFrameworkType != TestFrameworkType.MSTest)
            {
                emitter = new NUnitAssertEmitter();
            }
            else
            {
                emitter = new MSTestAssertEmitter();
            }

            // The generator writes into the temporary folder and gets a fresh CSharpCodeProvider
            // from the factory each time it asks for one.
            IGenerationTarget projectGenerationTarget = new ProjectGenerationTarget(decorator, emitter, () => new CSharpCodeProvider(), targetFolder.FullName);
            try
            {
                // The subscription is made inside the try, so the finally block always removes it,
                // even when Generate throws. Generator messages are forwarded to the stored
                // loggers.
                projectGenerationTarget.MessageLogged += new EventHandler<GenerationLogMessageEventArgs>(this.GenerationTargetOnMessageLogged);
                // The namespace is the project root namespace, a dot, and the folder name with
                // backslashes turned into dots. For example, root "Root.Ns" and
                // "Smoke_Tests_Output" give "Root.Ns.Smoke_Tests_Output".
                TestSuiteGenerator.Generate(testSuite, projectGenerationTarget, VsHierarchyHelper.GetProjectRootNamespace(hierarchy) + "." + destinationFolderName.Replace('\\', '.'), false);
            }
            catch (System.Exception ex)
            {
                // Any exception is logged with its full text, including the stack trace. The early
                // return skips HandlePostGenerationActions, so nothing is added to the project
                // after a failure.
                LogMessage(this._loggers, GenerationLogMessageLevel.Error, ex.ToString());
                if (isInteractive)
                    GarbeNix.UI.Dialog.ExceptionDialog.Show(ex, "generating tests", true, Assembly.GetExecutingAssembly(), null);
                return;
            }
            finally
            {
                projectGenerationTarget.MessageLogged -= new EventHandler<GenerationLogMessageEventArgs>(this.GenerationTargetOnMessageLogged);
            }
            this.HandlePostGenerationActions(testSuite, targetFolder, hierarchy, destinationFolderName, projectGenerationTarget);
            LogMessage(this._loggers, GenerationLogMessageLevel.Info, GarbeNix.LegiTest.VsExtension.Resources.VisualStudioTestGenerator_GenerateTestOutput_Finished_generating_LegiTest_output_);
        }
        private void HandlePostGenerationActions(
          GarbeNix.LegiTest.Contracts.Core.ITestSuite testSuite,
          DirectoryInfo targetFolder,
          IVsHierarchy hierarchy,
          string destinationFolderName,
          GarbeNix.LegiTest.Contracts.Generation.IGenerationTarget target)
        {
            // The settings file is written into the temporary folder before that folder is listed,
            // so it is added to the project along with the generated code. ApplicableTestSuiteId
            // ties the settings to this suite.
            if (testSuite.Parameters.HasValues)
            {
                TestSuiteParameterSet testSuiteParameterSet = new TestSuiteParameterSet();
                testSuiteParameterSet.FromXElement(testSuite.Parameters.ToXElement());
                testSuiteParameterSet.ApplicableTestSuiteId = new Guid?(testSuite.UniqueId);
                testSuiteParameterSet.SaveContentTo(Path.Combine(targetFolder.FullName, "parameters.legitestSettings"));
            }
            targetFolder.Refresh();
            // The listing is taken after both the generator output and the settings file have been
            // written. Only top-level files are included.
            List<string> generatedFiles = targetFolder.EnumerateFiles("*.*", SearchOption.TopDirectoryOnly).Select<FileInfo, string>(x => x.FullName).ToList<string>();
            LogMessage(this._loggers, GenerationLogMessageLevel.Info, GarbeNix.LegiTest.VsExtension.Resources.VisualStudioTestGenerator_GenerateTestOutput_Adding_files_to_project___);
            VsHierarchyHelper.AddFilesToProject(hierarchy, destinationFolderName, generatedFiles, Constants.GroupableFileExtensions, true);
            LogMessage(this._loggers, GenerationLogMessageLevel.Info, GarbeNix.LegiTest.VsExtension.Resources.VisualStudioTestGenerator_GenerateTestOutput_Adding_references_to_project___);
            VsHierarchyHelper.AddReferencesToProject(hierarchy, target.ReferencedAssemblies);
            // The temporary folder and everything in it are removed recursively, and only after
            // the files and references have been added.
            targetFolder.Delete(true);
            if (testSuite.PushRevisionToAssembly)
                this.PushRevisionToAssembly(hierarchy, testSuite.Revision);
            // The remaining steps mark the settings file in the project to be copied to the output
            // directory. Any lookup that finds nothing ends the method quietly.
            if (!testSuite.Parameters.HasValues)
                return;
            EnvDTE.ProjectItem folderItem = VsHierarchyHelper.GetProjectFolderItem(hierarchy, destinationFolderName);
            if (folderItem == null)
                return;
            // Matching on the end of the name, case-insensitively, finds the item whatever prefix
            // or casing the project gives it.
            EnvDTE.ProjectItem projectItem = Enumerable.OfType<EnvDTE.ProjectItem>(folderItem.ProjectItems).FirstOrDefault<EnvDTE.ProjectItem>(x => x.Name.EndsWith("parameters.legitestSettings", StringComparison.OrdinalIgnoreCase));
            if (projectItem == null)
                return;
            EnvDTE.Property property = projectItem.Properties.Item("CopyToOutputDirectory");
            if (property == null)
                return;
            property.Value = 1;
        }
        private void PushRevisionToAssembly(IVsHierarchy hierarchy, int revision)
        {
            VisualStudioTestGenerator.LogMessage(this._loggers, GenerationLogMessageLevel.Info, GarbeNix.LegiTest.VsExtension.Resources.VisualStudioTestGenerator_PushRevisionToAssembly_Updating_project_version_number___);
            // The search covers the whole project tree, not just the root, and uses the first name
            // match it finds.
            EnvDTE.ProjectItem projectItem = VisualStudioTestGenerator.FindProjectItem(VsHierarchyHelper.GetProject(hierarchy), "AssemblyInfo.cs");
            if (projectItem == null)
            {
                VisualStudioTestGenerator.LogMessage(this._loggers, GenerationLogMessageLevel.Error, GarbeNix.LegiTest.VsExtension.Resources.VisualStudioTestGenerator_PushRevisionToAssembly_Could_not_find__AssemblyInfo_cs__in_the_current_project_);
            }
            else
            {
                VisualStudioTestGenerator.UpdateVersion(projectItem, revision);
            }
        }
        /// <summary>
        /// The file is read from disk to find the first AssemblyVersion and AssemblyFileVersion
        /// attributes. Multiline makes ^ match at each line start. The bracket classes accept both
        /// C# [..] and VB &lt;..&gt; syntax. The captured versions are either "a.b.*" or "a.b.c.d",
        /// each part being digits.
        /// </summary>
        private static void UpdateVersion(EnvDTE.ProjectItem projectItem, int revision)
        {
            string input = File.ReadAllText(projectItem.get_FileNames(0));
            System.Text.RegularExpressions.RegexOptions options = System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Multiline | System.Text.RegularExpressions.RegexOptions.IgnorePatternWhitespace;
            System.Text.RegularExpressions.Match versionMatch = System.Text.RegularExpressions.Regex.Match(input, "^[\\[<]assembly:\\s*AssemblyVersion(?:Attribute)?\\s*\\(\\s*\"(?<FullVersion>\\d+\\.\\d+\\.(?:\\*|\\d+\\.\\d+))\"\\s*\\)[\\]>]", options);
            System.Text.RegularExpressions.Match fileVersionMatch = System.Text.RegularExpressions.Regex.Match(input, "^[\\[<]assembly:\\s*AssemblyFileVersion(?:Attribute)?\\s*\\(\\s*\"(?<FullVersion>\\d+\\.\\d+\\.(?:\\*|\\d+\\.\\d+))\"\\s*\\)[\\]>]", options);
            bool hasVersion = versionMatch.Success;
            bool hasFileVersion = fileVersionMatch.Success;
            // When neither attribute is found, the file is never opened in the editor.
            if (!hasVersion && !hasFileVersion)
                return;
            // Edits go through the editor document so that any open buffer stays in sync. A file
            // that was already open is saved and left open. A file opened here is closed with its
            // changes saved.
            bool wasOpen = projectItem.get_IsOpen(EnvDTE.Constants.vsViewKindTextView);
            EnvDTE.Window window = projectItem.Open(EnvDTE.Constants.vsViewKindTextView);
            if (window == null)
                return;
            EnvDTE.Document document = window.Document;
            if (document != null)
            {
                if (hasVersion)
                    VisualStudioTestGenerator.ReplaceAttributeFromMatch(versionMatch, document, revision);
                if (hasFileVersion)
                    VisualStudioTestGenerator.ReplaceAttributeFromMatch(fileVersionMatch, document, revision);
                if (wasOpen)
                    document.Save(projectItem.get_FileNames(0));
                else
                    window.Close(EnvDTE.vsSaveChanges.vsSaveChangesYes);
            }
            else
            {
                // When there is no document, a window that this method opened is closed without
                // saving. A window the user already had open is left untouched.
                if (wasOpen)
                    return;
                window.Close(EnvDTE.vsSaveChanges.vsSaveChangesNo);
            }
        }
        /// <summary>
        /// Only the version inside the matched attribute text changes. The match positions come
        /// from the disk text, but ReplaceText searches the document by content, so the two
        /// attributes are replaced independently.
        /// </summary>
        private static void ReplaceAttributeFromMatch(
          System.Text.RegularExpressions.Match match,
          EnvDTE.Document doc,
          int revision)
        {
            string attributeText = match.Value;
            string oldVersion = match.Groups["FullVersion"].Value;
            string newVersion = VisualStudioTestGenerator.ApplyRevision(oldVersion, revision);
            string newAttributeText = attributeText.Replace(oldVersion, newVersion);
            doc.ReplaceText(attributeText, newAttributeText, 0);
        }
        private static string ApplyRevision(string oldVersion, int revision)
        {
            string revisionText = revision.ToString(CultureInfo.InvariantCulture);
            if (string.IsNullOrWhiteSpace(oldVersion))
                return "1.0.0." + revisionText;
            int lastDotIndex = oldVersion.LastIndexOf('.');
            if (lastDotIndex < 0 || lastDotIndex + 1 >= oldVersion.Length)
                return "1.0.0." + revisionText;
            string versionPrefix = oldVersion.Substring(0, lastDotIndex + 1);
            // A trailing "*" replaces only the build part, so "0." is added to keep four parts.
            // Otherwise the last part is replaced directly.
            return !(oldVersion.Substring(lastDotIndex + 1) == "*") ? versionPrefix + revisionText : versionPrefix + "0." + revisionText;
        }
        public static EnvDTE.ProjectItem FindProjectItem(EnvDTE.Project project, string name)
        {
            return project == null ? null : VisualStudioTestGenerator.FindProjectItem(project.ProjectItems, name);
        }
        /// <summary>
        /// The search is depth-first: each item's own name is checked before its children, and the
        /// first match wins. Names are compared case-insensitively, and a null collection yields
        /// null.
        /// </summary>
        private static EnvDTE.ProjectItem FindProjectItem(IEnumerable projectItems, string name)
        {
            if (projectItems == null)
                return null;
            foreach (EnvDTE.ProjectItem projectItem in Enumerable.OfType<EnvDTE.ProjectItem>(projectItems))
            {
                if (string.Equals(projectItem.Name, name, StringComparison.OrdinalIgnoreCase))
                    return projectItem;
                if (projectItem.ProjectItems != null && projectItem.ProjectItems.Count > 0)
                {
                    EnvDTE.ProjectItem nestedItem = VisualStudioTestGenerator.FindProjectItem(projectItem.ProjectItems, name);
                    if (nestedItem != null)
                        return nestedItem;
                }
            }
            return null;
        }
        private void GenerationTargetOnMessageLogged(
          object sender,
          GarbeNix.LegiTest.Contracts.Generation.GenerationLogMessageEventArgs e)
        {
            VisualStudioTestGenerator.LogMessage(this._loggers, e.Level, e.Message);
        }
        /// <summary>
        /// Each logger call is wrapped on its own, so a logger that throws neither stops the later
        /// loggers nor breaks generation.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exceptions do not want to be thrown from logging")]
        private static void LogMessage(
          IEnumerable<GarbeNix.LegiTest.Contracts.Core.IMessageLogger> loggers,
          GarbeNix.LegiTest.Contracts.Generation.GenerationLogMessageLevel level,
          string message)
        {
            loggers.Each<GarbeNix.LegiTest.Contracts.Core.IMessageLogger>(x =>
            {
                try
                {
                    x.LogMessage(level, message);
                }
                catch (Exception)
                {
                }
            });
        }
        /// <summary>
        /// GetTempFileName creates a uniquely named empty file. The loops wait in 1 ms steps until
        /// that file is visible, then until its deletion is visible, and the freed path is then
        /// reused as a directory name.
        /// </summary>
        private static DirectoryInfo CreateTemporaryTargetFolder()
        {
            string path = Path.GetTempFileName();
            while (!File.Exists(path))
                System.Threading.Thread.Sleep(1);
            File.Delete(path);
            while (File.Exists(path))
                System.Threading.Thread.Sleep(1);
            DirectoryInfo directoryInfo = new DirectoryInfo(path);
            // A directory that already exists at that path is returned as it is, with any
            // contents. The caller's stale-file cleanup handles that case.
            if (directoryInfo.Exists)
                return directoryInfo;
            directoryInfo.Create();
            directoryInfo.Refresh();
            return directoryInfo;
        }
    }
}
