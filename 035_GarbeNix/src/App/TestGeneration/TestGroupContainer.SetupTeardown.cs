/*
 * Fills the four generated lifecycle methods of a test group class: group setup, per-test setup,
 * per-test teardown and group teardown. Each builder appends CodeDOM statements to the method
 * fields that the constructor already created and added to the class. Each enabled step from the
 * group's matching step list goes through CreateMethodAndInvoke, which adds a generated method and
 * an invocation of it. All four methods report run state through the TestStateTracker field, which
 * only group setup creates. CreateGroupMethods calls the builders in that order, then appends the
 * resource clear.
 */
using System.CodeDom;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.CodeGeneration;
using GarbeNix.LegiTest.CodeGeneration.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;

namespace App.TestGeneration
{
	partial class TestGroupContainer : ITestGroupContainer
    {
        /// <summary>
        /// Adds a group setup method to the group.
        /// </summary>
        /// <param name="suite">The suite being prepared for emit</param>
        private void CreateGroupSetupMethod(ITestSuiteContainer suite)
        {
            Generate.Context(Group.Name, GenerationResources.TestGroupContainer_initialization_steps_for_test_group, Target, () =>
            {
                // The same condition decides in the constructor whether the GroupTestResources
                // field is declared, so the object is only created when its field exists. The
                // condition also covers groups that have only teardown steps, so they get
                // resources too.
                if (Group.GroupInitializationSteps.Any(x => x.IsEnabled) || Group.GroupTeardownSteps.Any(x => x.IsEnabled))
                {
                    _groupSetup.Statements.Add(
                        new CodeCommentStatement(GenerationResources.TestGroupContainer_CreateGroupSetupMethod_Create_the_resources_for_the_group_setup_steps_to_fill));
                    _groupSetup.Statements.Add(GroupTestResources.ObjectCreationStatement);
                    _groupSetup.Statements.Add(new CodeCommentStatement(GenerationResources.TestGroupContainer_CreateGroupSetupMethod_Make_the_group_resources_available_to_the_parameter_provider));

                    // Points the parameter provider at the group-level resources while group setup
                    // steps run. The per-test setup built in the constructor later points it at
                    // the per-test resources.
                    _groupSetup.Statements.Add(new CodeMethodInvokeExpression(ParameterProvider.FieldReference, "SetResourcesSource", GroupTestResources.FieldReference));
                }

                // Runs unconditionally and before any setup step, because every later Register
                // call in this file dereferences the tracker field that only this code assigns.
                AddServerIntegrationGroupSetupMethods(_groupSetup.Statements);

                if (Group.GroupInitializationSteps.Any(x => x.IsEnabled))
                {
                    _groupSetup.Statements.Add(new CodeCommentStatement(GenerationResources.TestGroupContainer_Run_the_group_setup_steps));

                    // The steps are emitted in list order, each as its own method named from
                    // "GroupSetup". Failures are wrapped in a group-initialization error that
                    // carries the group and step names. The group-method context is used here,
                    // while the per-test builders use the test-method context.
                    Group.GroupInitializationSteps.Where(s => s.IsEnabled).Each(step => CreateMethodAndInvoke(
                        step,
                        "GroupSetup",
                        suite,
                        _groupSetup,
                        ErrorFactory.CreateUserErrorMessageRethrow(
                            step,
                            ErrorFactory.ForTestGroupInitialization(Group.Name, step.Name)),
                        GenerationContext.ForGroupMethod(),
                        TestStepType.TestGroupSetup));
                }
            });
        }

        private void AddServerIntegrationGroupSetupMethods(CodeStatementCollection codeStatementCollection)
        {
            codeStatementCollection.Add(
                    new CodeCommentStatement(
                        GenerationResources.TestGroupContainer_CreateGroupSetupMethod_Create_the_test_state_tracker_to_track_the_group_s_run_state_against_LegiTest_server_));

            // The tracker is built from the class name, the group and the parameter provider,
            // which the static constructor creates.
            codeStatementCollection.Add(TestStateTracker.ObjectCreationStatement(ImplementingType.Name, Group, ParameterProvider.FieldReference));

            codeStatementCollection.Add(new CodeCommentStatement(GenerationResources.TestGroupContainer_CreateGroupSetupMethod_Inform_the_server_that_the_test_group_has_started_));
            codeStatementCollection.Add(new CodeMethodInvokeExpression(TestStateTracker.FieldReference, "RegisterGroupStarted"));
        }

        /// <summary>
        /// Adds a test setup method to the group.
        /// </summary>
        /// <param name="suite">The suite being prepared for emit</param>
        private void CreateGroupTestSetupMethod(ITestSuiteContainer suite)
        {
            Generate.Context(Group.Name, GenerationResources.TestGroupContainer_test_level_setup_steps_for_test_group, suite.GenerationTarget, () =>
            {
                _groupTestSetup.Statements.Add(new CodeCommentStatement(GenerationResources.TestContainer_PrepareSuite_Inform_the_server_that_the_test_has_started_));
                // Emitted before any test-level setup step is invoked, so the start is reported
                // ahead of the steps. The current test's name comes from the target's decorator.
                _groupTestSetup.Statements.Add(new CodeMethodInvokeExpression(TestStateTracker.FieldReference, "RegisterTestStarted", Target.TestDecorator.CurrentTestNameExpression));

                // Test-level setup failures use the same group-initialization error factory as
                // group setup.
                Group.TestInitializationSteps.Where(s => s.IsEnabled).Each(step => CreateMethodAndInvoke(
                    step,
                    "GroupTestSetup",
                    suite,
                    _groupTestSetup,
                    ErrorFactory.CreateUserErrorMessageRethrow(
                        step,
                        ErrorFactory.ForTestGroupInitialization(Group.Name, step.Name)),
                    GenerationContext.ForTestMethod(),
                    TestStepType.TestLevelSetup));
            });
        }

        /// <summary>
        /// Adds a test teardown method to the group.
        /// </summary>
        /// <param name="suite">The suite being prepared for emit</param>
        private void CreateGroupTestTeardownMethod(ITestSuiteContainer suite)
        {
            Generate.Context(Group.Name, GenerationResources.TestGroupContainer_test_level_teardown_steps_for_test_group, suite.GenerationTarget, () =>
            {
                // Teardown steps come first and RegisterTestEnded comes after them, so the result
                // reported for the test is read once every teardown step invocation has run.
                Group.TestTeardownSteps.Where(s => s.IsEnabled).Each(step => CreateMethodAndInvoke(
                    step,
                    "GroupTestTeardown",
                    suite,
                    _groupTestTeardown,
                    ErrorFactory.CreateUserErrorMessageRethrow(
                        step,
                        ErrorFactory.ForTestGroupTeardown(Group.Name, step.Name)),
                    GenerationContext.ForTestMethod(),
                    TestStepType.TestLevelTeardown));

                _groupTestTeardown.Statements.Add(new CodeCommentStatement(GenerationResources.TestContainer_PrepareSuite_Inform_the_server_that_the_test_has_ended_));
                // Sends the test name plus four outcome flags (passed, failed, inconclusive,
                // skipped), each taken as an expression from the target's test decorator.
                _groupTestTeardown.Statements.Add(new CodeMethodInvokeExpression(TestStateTracker.FieldReference, "RegisterTestEnded", Target.TestDecorator.CurrentTestNameExpression, Target.TestDecorator.IsTestPassedExpression, Target.TestDecorator.IsTestFailedExpression, Target.TestDecorator.IsTestInconclusiveExpression, Target.TestDecorator.IsTestSkippedExpression));
            });
        }

        /// <summary>
        /// Adds a group teardown method to the group.
        /// </summary>
        /// <param name="suite">The suite being prepared for emit</param>
        private void CreateGroupTeardownMethod(ITestSuiteContainer suite)
        {
            Generate.Context(Group.Name, GenerationResources.TestGroupContainer_teardown_steps_for_test_group, suite.GenerationTarget, () =>
            {
                // Group teardown steps use the group-method context and group-teardown error
                // messages, and are followed by the group-ended notice.
                Group.GroupTeardownSteps.Where(s => s.IsEnabled).Each(step => CreateMethodAndInvoke(
                    step,
                    "GroupTeardown",
                    suite,
                    _groupTeardown,
                    ErrorFactory.CreateUserErrorMessageRethrow(
                        step,
                        ErrorFactory.ForTestGroupTeardown(Group.Name, step.Name)),
                    GenerationContext.ForGroupMethod(),
                    TestStepType.TestGroupTeardown));

                _groupTeardown.Statements.Add(new CodeCommentStatement(GenerationResources.TestGroupContainer_CreateGroupTeardownMethod_Inform_the_server_that_the_test_group_has_ended_));
                _groupTeardown.Statements.Add(new CodeMethodInvokeExpression(TestStateTracker.FieldReference, "RegisterGroupEnded"));
            });
        }

        /// <summary>
        /// CreateGroupMethods calls this only when enabled initialization steps exist. It runs
        /// after CreateGroupTeardownMethod, so the Clear call is appended after RegisterGroupEnded
        /// as the last statement of group teardown.
        /// </summary>
        private void CreateResourcesClearStatements()
        {
            Generate.Context(Group.Name, GenerationResources.TestGroupContainer_initialization_steps_for_test_group, Target, () =>
            {
                _groupTeardown.Statements.Add(new CodeCommentStatement(GenerationResources.TestGroupContainer_CreateResourcesClearStatements_Clear_the_group_resources));
                _groupTeardown.Statements.Add(new CodeMethodInvokeExpression(GroupTestResources.FieldReference, "Clear"));
            });
        }
    }
}
