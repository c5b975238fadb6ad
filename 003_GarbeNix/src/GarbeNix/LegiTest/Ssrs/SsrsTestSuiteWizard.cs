using System;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.Core.Categories;

namespace GarbeNix.LegiTest.Ssrs
{
    /// <summary>
    /// A wizard for creating tests for Microsoft SQL Server Reporting Services, enabling a test to run a report and
    /// examine its performance (how long it executes) and the value returned.
    /// </summary>
    class SsrsTestSuiteWizard : ITestSuiteModifierWizard
    {
        private SsrsTestSuiteWizardControl _wizardEditor;

        /// <summary>
        /// Vector path markup handed to the factory as the wizard's icon.
        /// </summary>
        private const string _iconData = "F1M66.746,111L66.684,62.612 85.695,62.612 85.757,111z M59.959,12.165C59.97,12.167,59.982,12.168,59.993,12.17L60.145,12.192C60.392,12.229 60.591,12.264 60.747,12.294 61.976,13.191 64.104,14.979 65.103,15.818L65.294,15.977C65.829,16.426,66.306,16.824,66.69,17.138L79.363,29.409C80.848,30.895 84.519,34.578 85.505,36.184 85.521,36.252 85.562,36.45 85.604,36.832L59.959,36.832z M58.394,111L39.322,111 39.322,80.741 58.394,80.741z M31.072,111L12,111 12,98.871 31.072,98.871z M11.948,57.827L47.909,57.827 47.909,68.741 11.948,68.741z M11.997,34.914L47.958,34.914 47.958,45.828 11.997,45.828z M11.997,12L47.958,12 47.958,22.914 11.997,22.914z M97.547,35.648C97.436,34.589 97.261,33.579 96.962,32.612 96.713,31.809 96.385,31.035 95.949,30.272 94.377,27.549 91.06,24.137 87.781,20.856L74.613,8.105 74.547,8.056C74.16,7.754 73.55,7.24 72.823,6.63 70.826,4.953 68.094,2.658 66.325,1.597 65.269,0.965 63.577,0.569 61.893,0.32 60.822,0.163 59.764,0 58.863,0L0,0.002 0,123 97.716,123 97.716,40.924C97.718,39,97.71,37.265,97.547,35.648";

        /// <summary>
        /// Creates a new <see cref="ITestSuiteWizardFactory"/>.
        /// </summary>
        public static ITestSuiteWizardFactory CreateFactory()
        {
            return new TestSuiteWizardFactory(
                StringResources.SsrsTestSuiteWizard_CreateFactory_Report_execution,
                SsrsTestCategory.Instance,
                () => new SsrsTestSuiteWizard(),
                _iconData);
        }

        /// <summary>
        /// Creates a page to enter values for a SSRS report.
        /// </summary>
        /// <param name="targetSuite">The test suite in which to place the test item.</param>
        /// <param name="targetGroup">If applicable, the test group to which this will be added.</param>
        /// <param name="targetTest">If applicable, the test to modify.</param>
        /// <returns>A <see cref="WizardEditor"/> that can provide a user interface for entering values.</returns>
        public WizardEditor CreateEditor(ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest)
        {
            _wizardEditor = new SsrsTestSuiteWizardControl(targetSuite, targetGroup, targetTest);
            return _wizardEditor;
        }

        /// <summary>
        /// Modifies the targeted test.
        /// </summary>
        /// <param name="targetTest">The test that will be modified.</param>
        public void ModifyTest(ITest targetTest)
        {
            if (targetTest == null) throw new ArgumentNullException("targetTest");
            // ModifyTest depends on state from CreateEditor; calling it first leaves no editor and
            // throws here.
            if (_wizardEditor == null) throw new InvalidOperationException();

            var vm = _wizardEditor.ViewModel as SsrsTestSuiteWizardControlViewModel;
            if (vm == null) throw new InvalidOperationException();

            ModifyTest(vm, targetTest);
        }

        /// <summary>
        /// Modifies the targeted test suite by creating a new test.
        /// </summary>
        /// <param name="targetSuite">The suite to be modified.</param>
        /// <param name="targetGroup">The target group in the test.</param>
        public void ModifyTestSuite(ITestSuite targetSuite, ITestGroup targetGroup)
        {
            if (targetGroup == null) throw new ArgumentNullException("targetGroup");
            if (_wizardEditor == null) throw new InvalidOperationException();

            var vm = _wizardEditor.ViewModel as SsrsTestSuiteWizardControlViewModel;
            if (vm == null) throw new InvalidOperationException();

            // add new test to the suite
            var item = new Test()
            {
                // A test will contain one track that will fully define the actions and asserts. Since we don't allow other customization from
                // the wizard, this is acceptable.
                Name = StringResources.SsrsTestSuiteWizard_ModifyTestSuite_Ssrs_Test,
            };

            var track = new TestExecutionTrack();
            // The shared ModifyTest writes to ExecutionTracks[0], so this track must be added
            // before that call.
            item.ExecutionTracks.Add(track);

            // Set the proper asset path
            item.Assets.AssetPath = targetGroup.Assets.AssetPath;

            // insert the test at the end of the group's collection
            targetGroup.Tests.Add(item);
            // Called after the test joins the group and the single track exists, since steps are
            // appended to the first track.
            ModifyTest(vm, item);
        }

        private static void ModifyTest(SsrsTestSuiteWizardControlViewModel viewModel, ITest item)
        {
            // Assumes the test already has at least one execution track; an empty collection
            // throws here.
            ITestExecutionTrack mainTrack = item.ExecutionTracks[0];
            // Step 1: Performance check, if required.
            if (viewModel.ValidateExecutionTime)
            {
                // The start step must come before the report action and the end step after it so
                // the measured time spans only the report run.
                TimingStartAction start = new TimingStartAction();
                mainTrack.Steps.Add(start);

                // Make the action produce the report output
                viewModel.Action.TargetResourceKey = "ExecuteReport_Result";
                mainTrack.Steps.Add(viewModel.Action);

                // Linking by UniqueId pairs this end with its start; the elapsed time is stored
                // under the key the assertion below reads.
                mainTrack.Steps.Add(new TimingEndAction()
                {
                    RelatedElementUniqueId = start.UniqueId,
                    TargetResourceKey = "ExecuteReport_TimeToExecute"
                });

                // Add the required assertion
                item.Assertions.Add(new IntegerComparisonAssertion()
                {
                    Name = StringResources.SsrsTestSuiteWizard_ModifyTestSuite_Validate_Report_Execution_Time,
                    ResourceKey = "ExecuteReport_TimeToExecute",
                    ComparableValueSource = ComparableValueSource.StaticValue,
                    ComparisonValue = viewModel.MaximumExecutionTime,
                    ComparisonMode = IntegerComparisonMode.LessThan,
                });
            }
            else // Step 1: Running it, without verification.
            {
                mainTrack.Steps.Add(viewModel.Action);
            }

            //Step 2: Verify the result, if required
            if (viewModel.ValidateReportValue)
            {
                // Added after the report action so its output exists; FailIfNodeNotFound makes a
                // missing node fail the test instead of yielding an empty value.
                mainTrack.Steps.Add(new XPathExtractAction()
                {
                    Name = StringResources.SsrsTestSuiteWizard_ModifyTestSuite_Extract_Report_Value,
                    ResourceKey = "ExecuteReport_Result",
                    TargetResourceKey = "ExecuteReport_ExtractedValue",
                    FailIfNodeNotFound = true,
                    Path = viewModel.ReportValuePath,
                });

                // Compares the extracted text to the expected value case-sensitively, so "Total"
                // does not match "total".
                item.Assertions.Add(new ScalarComparisonAssertion()
                {
                    Name = StringResources.SsrsTestSuiteWizard_ModifyTestSuite_Validate_Extracted_Value,
                    ResourceKey = "ExecuteReport_ExtractedValue",
                    ComparableValueSource = ComparableValueSource.StaticValue,
                    ComparisonValue = viewModel.ReportValueExpected,
                    ComparisonType = ScalarComparisonType.Text,
                    EqualityType = ScalarEqualityType.Equal,
                });
            }
        }


        /// <summary>
        /// Gets a value determining if this wizard requires a test group to target.
        /// </summary>
        public bool RequiresTargetGroup
        {
            get
            {
                // A new test is added to targetGroup.Tests in ModifyTestSuite, so a group is
                // needed.
                return true; //ssrs wizard will only create tests within an existing test group.
            }
        }
    }
}
