/*
 * Acts as an item-template wizard that lets the user pick a test-suite wizard and framework, then
 * writes the generated .legitest content into the new project item. RunStarted shows the dialogs
 * and stores the choice in fields; ProjectItemFinishedGenerating dispatches on the kind of wizard
 * chosen, saves suites to disk and queues them; RunFinished adds asset files and runs the test
 * generator for the queued entries. Each queue entry pairs a suite with the path it was saved to.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using EnvDTE;
using EnvDTE80;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.Shell.Interop;
using GarbeNix.Common.Collections;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.VsExtension.Helper;
using GarbeNix.LegiTest.VsExtension.Messages;
using GarbeNix.LegiTest.VsExtension.Views;
using Telerik.Windows.Controls.Navigation;
using Task = System.Threading.Tasks.Task;
using Helper = GarbeNix.LegiTest.VsExtension.Helper;
using Microsoft.VisualStudio.TemplateWizard;
using Microsoft.VisualStudio.TextManager.Interop;
using VSLangProj;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.LegiTest.Core;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.VsExtension
{
    public class NewItemWizard : IWizard
    {
        /// <summary>
        /// Suites whose asset content files RunFinished adds to the project; only the two modifier
        /// handlers fill it.
        /// </summary>
        private readonly List<Tuple<ITestSuite, string>> _testSuitesToAddAssetFilesFor = new List<Tuple<ITestSuite, string>>();
        /// <summary>
        /// Suites RunFinished passes to the test generator; every handler that saves a suite adds
        /// to it.
        /// </summary>
        private readonly List<Tuple<ITestSuite, string>> _testSuitesToRunBuildToolOn = new List<Tuple<ITestSuite, string>>();

        private bool _shouldAdd;
        private ITestSuiteWizard _wizard;
        private TestFrameworkType _frameworkType;

        public void RunStarted(object automationObject, Dictionary<string, string> replacementsDictionary, WizardRunKind runKind, object[] customParams)
        {
            // Cleared so entries from an earlier run on the same instance are not processed again.
            _testSuitesToAddAssetFilesFor.Clear();
            _testSuitesToRunBuildToolOn.Clear();

            var dialog = new NewTestSuiteDialog(DeteremineDefaultFrameworkType(automationObject));

            var result = dialog.ShowVsDialog();
            _shouldAdd = result.HasValue && result.Value;

            _wizard = dialog.SelectedWizard;
            _frameworkType = dialog.SelectedFrameworkType;

            // With no wizard selected an accepted item is still added, but
            // ProjectItemFinishedGenerating then has nothing to dispatch to.
            if (_shouldAdd == false || _wizard == null)
                return;

            // The throwaway suite only serves to obtain the wizard's editor; when the wizard
            // offers none, the second dialog is skipped and the first dialog's answer stands.
            var stubTestSuite = new TestSuite();
            var editControl = _wizard.CreateEditor(stubTestSuite, null, null);

            if (editControl == null)
                return;
            
            // This answer overrides _shouldAdd, so cancelling here drops the item even though the
            // first dialog was accepted.
            result = new NewItemWizardDialog(editControl, string.Format(CultureInfo.CurrentCulture, Resources.NewItemWizard_RunStarted_New_test_suite_from_template___0__, dialog.SelectedWizardFactory.Name)).ShowVsDialog();
            _shouldAdd = result.HasValue && result.Value;
        }

        /// <summary>
        /// Each missing step (no DTE, no active project, no .legitest item) falls back to MSTest;
        /// otherwise the framework of the first suite in the first active project becomes the
        /// default.
        /// </summary>
        private static TestFrameworkType DeteremineDefaultFrameworkType(object automationObject)
        {
            var dte = automationObject as DTE;
            if (dte == null)
            {
                return TestFrameworkType.MSTest;
            }

            var projects = dte.ActiveSolutionProjects as Array;
            if (projects == null || projects.Length <= 0)
            {
                return TestFrameworkType.MSTest;
            }

            var project = projects.GetValue(0) as Project;
            if (project == null)
            {
                return TestFrameworkType.MSTest;
            }

            var existingLegiTestSuiteProjectItem = project.ProjectItems.OfType<ProjectItem>().FirstOrDefault(IsLegiTestSuite);
            if (existingLegiTestSuiteProjectItem == null)
            {
                return TestFrameworkType.MSTest;
            }

            var existingTestSuite = new TestSuite();
            existingTestSuite.LoadContentFrom(existingLegiTestSuiteProjectItem.FileNames[0]);

            return existingTestSuite.TargetFrameworkType;
        }

        /// <summary>
        /// Items without any file are skipped so FileNames[0] can be read afterwards; the extension
        /// test ignores case, so "A.LEGITEST" matches.
        /// </summary>
        private static bool IsLegiTestSuite(ProjectItem projectItem)
        {
            return projectItem.Name.EndsWith(".legitest", StringComparison.OrdinalIgnoreCase) &&
                projectItem.FileCount > 0;
        }

        public void ProjectFinishedGenerating(Project project)
        {
        }

        public void ProjectItemFinishedGenerating(ProjectItem projectItem)
        {
            // A wizard implementing several interfaces is handled as a creator first, then suite
            // modifier, then test modifier; a null wizard or one matching none does nothing here.
            var creatorWizard = _wizard as ITestSuiteCreatorWizard;
            if (creatorWizard != null)
            {
                HandleCreatorWizard(creatorWizard, projectItem);
                return;
            }

            var modifierWizard = _wizard as ITestSuiteModifierWizard;
            if (modifierWizard != null)
            {
                HandleModifierWizard(modifierWizard, projectItem);
                return;
            }

            var testModifierWizard = _wizard as ITestModifierWizard;
            if (testModifierWizard != null)
            {
                HandleModifierWizard(testModifierWizard, projectItem);
                return;
            }
        }

        /// <summary>
        /// Builds a minimal suite named after the file, e.g. "Checkout.legitest" gives "Checkout",
        /// with one group, one test and one execution track, lets the wizard fill in the test, then
        /// serializes the suite over the generated file.
        /// </summary>
        private void HandleModifierWizard(ITestModifierWizard modifierWizard, ProjectItem projectItem)
        {
            var filePath = projectItem.FileNames[0];

            var testSuite = new TestSuite
                {
                    Name = Path.GetFileNameWithoutExtension(filePath),
                    TargetFrameworkType = _frameworkType
                };

            var testGroup = new TestGroup
                {
                    Name = "Test Group 1"
                };
            testSuite.TestGroups.Add(testGroup);

            var test = new Test
            {
                Name = "Test 1"
            };
            test.ExecutionTracks.Add(new TestExecutionTrack());
            testGroup.Tests.Add(test);

            modifierWizard.ModifyTest(test);

            IList<string> removedContentFileNames;
            TestSuiteSerializer.Serialize(testSuite, filePath, out removedContentFileNames);

            _testSuitesToAddAssetFilesFor.Add(new Tuple<ITestSuite, string>(testSuite, filePath));
            _testSuitesToRunBuildToolOn.Add(new Tuple<ITestSuite, string>(testSuite, filePath));
        }

        /// <summary>
        /// Works like the test-modifier path, except that a group is created only when the wizard
        /// requires one; otherwise ModifyTestSuite receives a null group.
        /// </summary>
        private void HandleModifierWizard(ITestSuiteModifierWizard modifierWizard, ProjectItem projectItem)
        {
            var filePath = projectItem.FileNames[0];

            var testSuite = new TestSuite
                {
                    Name = Path.GetFileNameWithoutExtension(filePath),
                    TargetFrameworkType = _frameworkType
                };

            TestGroup testGroup = null;
            if (modifierWizard.RequiresTargetGroup)
            {
                testGroup = new TestGroup
                    {
                        Name = "Test Group 1"
                    };
                testSuite.TestGroups.Add(testGroup);
            }

            modifierWizard.ModifyTestSuite(testSuite, testGroup);

            IList<string> removedContentFileNames;
            TestSuiteSerializer.Serialize(testSuite, filePath, out removedContentFileNames);

            _testSuitesToAddAssetFilesFor.Add(new Tuple<ITestSuite, string>(testSuite, filePath));
            _testSuitesToRunBuildToolOn.Add(new Tuple<ITestSuite, string>(testSuite, filePath));
        }

        /// <summary>
        /// The first created suite replaces the template's own file and any others get numbered
        /// sibling files added to the same project; these suites are queued for generation only,
        /// not for asset files.
        /// </summary>
        private void HandleCreatorWizard(ITestSuiteCreatorWizard creatorWizard, ProjectItem projectItem)
        {
            var testSuites = creatorWizard.CreatedTestSuites.ToList();
            // With no created suites nothing is saved or queued, so RunFinished has no work from
            // this item.
            if (testSuites.Count == 0)
            {
                return;
            }

            // Every created suite takes the framework chosen in the dialog, overriding whatever
            // the wizard set.
            testSuites.Each(x => x.TargetFrameworkType = _frameworkType);

            var filePath = projectItem.FileNames[0];
            var directoryName = Path.GetDirectoryName(filePath);
            var baseFileName = Path.GetFileNameWithoutExtension(filePath);

            // Without a directory part there is no base for the sibling names, so even the first
            // suite is not saved.
            if (directoryName == null)
            {
                return;
            }

            TestSuiteHelper.SaveTestSuite(testSuites[0], filePath);
            _testSuitesToRunBuildToolOn.Add(new Tuple<ITestSuite, string>(testSuites[0], filePath));

            var basePath = Path.Combine(directoryName, baseFileName);

            for (var index = 1; index < testSuites.Count; index++)
            {
                // For "C:\Tests\Suite.legitest" and three suites this yields
                // "C:\Tests\Suite_1.legitest" and "C:\Tests\Suite_2.legitest".
                var newFileName = string.Format(CultureInfo.InvariantCulture, "{0}_{1}{2}", basePath, index, ".legitest");
                // A file is written at the new path before AddFromFile, which adds an existing
                // file; the suite for this index is then saved over it.
                testSuites[0].SaveContentTo(newFileName);

                projectItem.ContainingProject.ProjectItems.AddFromFile(newFileName);

                TestSuiteHelper.SaveTestSuite(testSuites[index], newFileName);
                _testSuitesToRunBuildToolOn.Add(new Tuple<ITestSuite, string>(testSuites[index], newFileName));
            }
        }

        /// <summary>
        /// Returns the combined answer of both dialogs from RunStarted for every item of the
        /// template.
        /// </summary>
        public bool ShouldAddProjectItem(string filePath)
        {
            return _shouldAdd;
        }

        public void BeforeOpeningFile(ProjectItem projectItem)
        {
        }

        /// <summary>
        /// Runs after the items are generated: asset files are added first, then a single generator
        /// instance, created only when something was queued, produces test output for each queued
        /// path and suite.
        /// </summary>
        public void RunFinished()
        {
            foreach (var tuple in _testSuitesToAddAssetFilesFor)
            {
                TestSuiteHelper.AddAssetFilesToProject(tuple.Item1, tuple.Item2, TestSuiteSerializer.GetAssetContentFiles(tuple.Item1).ToList());
            }

            if (_testSuitesToRunBuildToolOn.Any())
            {
                var generator = new VisualStudioTestGenerator();

                foreach (var testSuiteInfo in _testSuitesToRunBuildToolOn)
                {
                    generator.GenerateTestOutput(testSuiteInfo.Item2, testSuiteInfo.Item1);
                }
            }
        }
    }
}
