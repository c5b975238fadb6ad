/*
 * Builds the CodeDOM body of one generated test method from collected setup steps, execution
 * tracks, assertions and teardown steps. The constructor asks the group for the test method and,
 * when the test's data target is enabled, a companion data emitter method. The Add methods
 * accumulate step lists, and PrepareForEmit, run inside Generate.Context, writes them out in
 * order. The emitted method calls BeforeTest with a ref cancel flag and returns early if it is
 * set; otherwise setup, execution and assertions run in a try block whose finally runs teardown
 * steps and AfterTest. Two or more execution tracks become separate track methods started through
 * Parallel.Invoke.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.CodeGeneration;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core;
using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Helper;

namespace App.TestGeneration
{
    internal class TestContainer : ITestContainer
    {
        private readonly ITest test;
        private readonly CodeMemberMethod method;
        /// <summary>
        /// Stays null when the data target is disabled, which makes PrepareDataEmitter return
        /// without doing anything.
        /// </summary>
        private readonly CodeMemberMethod dataEmitterMethod;
        private readonly ITestDecorator testDecorator;
        /// <summary>
        /// Filled by the Add methods and read during PrepareForEmit; insertion order becomes the
        /// order of the generated calls, and disabled entries are kept but skipped at emit time.
        /// </summary>
        private readonly List<ITestStepAction> initializationActions = new List<ITestStepAction>();
        private readonly List<ITestExecutionTrack> executionTracks = new List<ITestExecutionTrack>();
        private readonly List<ITestAssertion> assertions = new List<ITestAssertion>();
        private readonly List<ITestStepAction> teardownActions = new List<ITestStepAction>();

        public TestContainer(ITest test, ITestGroupContainer group)
        {
            if (test == null) throw new ArgumentNullException("test");
            if (group == null) throw new ArgumentNullException("group");

            this.test = test;
            // MethodName reads this method's name rather than the test name, so the two are
            // exposed separately.
            method = group.CreateMethod(Name);
            testDecorator = group.Decorator;
            if (this.test.DataTarget.IsEnabled)
            {
                // The emitter is linked to the test method by its name and to the test by its
                // unique id.
                dataEmitterMethod = group.CreateDataEmitterMethod(Name, method.Name, this.test.UniqueId);
            }
        }

        public string Name
        {
            get { return test.Name; }
        }

        public string MethodName
        {
            get { return method.Name; }
        }

        public Guid UniqueId
        {
            get { return test.UniqueId; }
        }

        public bool IsValid
        {
            get { return test.IsValid; }
        }

        public void AddInitializationActions(IList<ITestStepAction> testInitializationSteps)
        {
            // Repeated calls append rather than replace, so steps from several callers accumulate.
            initializationActions.AddRange(testInitializationSteps);
        }

        public void AddExecutionTracks(IList<ITestExecutionTrack> executionTracks)
        {
            this.executionTracks.AddRange(executionTracks);
        }

        public void AddAssertions(IList<ITestAssertion> assertions)
        {
            this.assertions.AddRange(assertions);
        }

        public void AddTeardownActions(IList<ITestStepAction> teardownSteps)
        {
            teardownActions.AddRange(teardownSteps);
        }

        public void PrepareForEmit(ITestSuiteContainer suite, ITestGroupContainer group,
                                   IGenerationContext context)
        {
            if (suite == null) throw new ArgumentNullException("suite");
            // The suite is checked here because suite.GenerationTarget is read before the callback
            // runs.
            Generate.Context(test, suite.GenerationTarget, () => PrepareSuite(suite, group, context));
        }

        private void PrepareSuite(ITestSuiteContainer suite, ITestGroupContainer group,
                                  IGenerationContext context)
        {
            // BeforeTest and its cancel check come before the try block, so a cancelled test
            // returns without running setup, teardown or AfterTest.
            AddBeforeTestCall(context);
            PrepareDataEmitter(suite, group, context);

            var tryCatch = new CodeTryCatchFinallyStatement();
            CodeStatementCollection mainBody = tryCatch.TryStatements;
            // The try statement is added to the method before it is filled; later additions to its
            // collections still end up in the method because it is added by reference.
            method.Statements.Add(tryCatch);

            PrepareInitialization(suite, group, context, mainBody);
            PrepareExecutionTracks(suite, group, context, mainBody);
            PrepareAssertions(suite, group, context, mainBody);
            // Teardown receives the whole try statement because it writes into FinallyStatements,
            // so teardown and AfterTest run even when setup, a track or an assertion throws.
            PrepareTeardown(suite, group, context, tryCatch);
        }

        private void PrepareDataEmitter(ITestSuiteContainer suite, ITestGroupContainer group,
            IGenerationContext context)
        {
            // Any missing piece (no emitter method, no data target, no grid provider) leaves the
            // emitter method empty and the test method not marked data-driven.
            if (dataEmitterMethod == null) return;

            var dataTarget = test.DataTarget;
            if (dataTarget == null) return;

            // An asset that is not an IGridDataProvider is treated the same as a missing one.
            var gridProvider = suite.GetAsset(dataTarget.GridDataProviderId) as IGridDataProvider;
            if (gridProvider == null) return;

            foreach(CodeStatement statement in gridProvider.CreateExecuteCodeStatements(dataTarget.Query, dataTarget.Action))
            {
                dataEmitterMethod.Statements.Add(statement);
            }

            testDecorator.ProcessDataEmitterMethod(group.ImplementingType, dataEmitterMethod, dataTarget, context);
            testDecorator.PrepareDataDrivenTestMethod(method, dataTarget, context);
        }

        private void PrepareTeardown(ITestSuiteContainer suite, ITestGroupContainer group,
                                     IGenerationContext context, CodeTryCatchFinallyStatement tryStatement)
        {
            // Each enabled teardown step becomes its own method invoked from the finally block,
            // with failures rethrown using a teardown-specific message naming group, test and
            // step.
            teardownActions
                .Where(x => x.IsEnabled)
                .Each(step =>
                      group.CreateMethodAndInvoke(step, Name, suite,
                                                  tryStatement.FinallyStatements,
                                                  ErrorFactory.CreateUserErrorMessageRethrow(
                                                      step,
                                                      ErrorFactory.ForTestTeardown(group.Name, Name,
                                                                                   step.Name)), context,
                                                  TestStepType.TestTeardown));

            // Any() counts disabled steps too, so the blank separator line appears whenever the
            // list is non-empty, even if nothing was emitted above it.
            if (teardownActions.Any())
            {
                tryStatement.FinallyStatements.Add(new CodeSnippetStatement(String.Empty));
            }
            // AfterTest is always appended last, receiving the test name and the shared
            // TestResources field.
            tryStatement.FinallyStatements.Add(new CodeExpressionStatement(
            new CodeMethodInvokeExpression(null, "AfterTest",
                                           new CodePrimitiveExpression(test.Name),
                                           context.TestResources.FieldReferenceExpression))); //TestResources
        }

        private void PrepareInitialization(ITestSuiteContainer suite, ITestGroupContainer group,
                                           IGenerationContext context, CodeStatementCollection mainBody)
        {
            // Enabled setup steps are invoked in list order at the top of the try block, before
            // any execution step.
            initializationActions
                .Where(x => x.IsEnabled)
                .Each(step =>
                      group.CreateMethodAndInvoke(step, Name, suite, mainBody,
                                                  ErrorFactory.CreateUserErrorMessageRethrow(
                                                      step,
                                                      ErrorFactory.ForTestInitialization(group.Name, Name,
                                                                                         step.Name)), context,
                                                  TestStepType.TestSetup));
        }

        private void PrepareExecutionTracks(ITestSuiteContainer suite, ITestGroupContainer group,
                                            IGenerationContext context, CodeStatementCollection mainBody)
        {
            // Zero or one track runs inline: steps are flattened into the main body and error
            // messages use track index 0; with zero tracks no execution calls are emitted.
            if (executionTracks.Count < 2)
            {
                executionTracks
                    .SelectMany(x => x.Steps)
                    .Where(x => x.IsEnabled)
                    .Each(step =>
                          group.CreateMethodAndInvoke(step, Name, suite, mainBody,
                                                      ErrorFactory.CreateUserErrorMessageRethrow(
                                                          step,
                                                          ErrorFactory.ForTestExecutionStep(group.Name, Name, step.Name, 0)), context,
                                                      TestStepType.Test));
            }
            else
            {
                // Two or more tracks switch to parallel execution, one generated method per track.
                AddParallelTestCore(suite, group, context, mainBody);
            }
        }

        private void PrepareAssertions(ITestSuiteContainer suite, ITestGroupContainer group,
                                       IGenerationContext context, CodeStatementCollection mainBody)
        {
            // If there are no Assertions add a Inconclusive Assertion
            if (!assertions.Any(x => x.IsEnabled)) assertions.Add(new InconclusiveAssertion() { IsEnabled = true });

            // A step with IsRethrowDisabled gets an identity function, so its exception expression
            // passes through unchanged instead of being wrapped with an assertion message. The
            // fallback assertion above is added to the field list itself, so it remains for any
            // later call.
            assertions
                .Where(x => x.IsEnabled)
                .Each(step =>
                      group.CreateMethodAndInvoke(step, Name, suite, mainBody,
                                                  step.IsRethrowDisabled
                                                      ? (Func<CodeExpression, CodeExpression>) (c => c)
                                                      : ErrorFactory.CreateUserErrorMessageRethrow(
                                                          step,
                                                          ErrorFactory.ForTestAssertion(
                                                              group.Name, Name,
                                                              step.Name)), context, TestStepType.Assert));
        }

        private void AddBeforeTestCall(IGenerationContext context)
        {
            // The cancel local starts false and is passed to BeforeTest by ref, letting that call
            // decide whether the test body runs.
            method.Statements.Add(new CodeVariableDeclarationStatement(typeof(bool), "cancel", new CodePrimitiveExpression(false)));

            var testInvocation = new CodeMethodInvokeExpression(null, "BeforeTest",
                                                                new CodePrimitiveExpression(test.Name),
                                                                context.TestResources.FieldReferenceExpression,
                                                                new CodeDirectionExpression(FieldDirection.Ref, new CodeVariableReferenceExpression("cancel")));
            method.Statements.Add(new CodeExpressionStatement(testInvocation));
            // When cancel is true the generated method returns immediately.
            var cancelStatement = new CodeConditionStatement(new CodeVariableReferenceExpression("cancel"));
            method.Statements.Add(cancelStatement);
            cancelStatement.TrueStatements.Add(new CodeMethodReturnStatement());

            // An empty snippet emits a blank line separating the prologue from the try block.
            method.Statements.Add(new CodeSnippetStatement(String.Empty));
        }

        private void AddParallelTestCore(ITestSuiteContainer suite, ITestGroupContainer group,
            IGenerationContext context, CodeStatementCollection targetCollection)
        {
            var options = new CodeVariableDeclarationStatement(typeof(ParallelOptions), "parallelOptions",
                                                               new CodeObjectCreateExpression(typeof(ParallelOptions)));
            targetCollection.Add(options);
            // Values below 1 are mapped to -1, which ParallelOptions treats as no limit; for
            // example 0 becomes -1 while 4 stays 4.
            var setMaxDegreeOfParallelism = new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("parallelOptions"), "MaxDegreeOfParallelism"), new CodePrimitiveExpression(test.MaxDegreeOfParallelism < 1 ? -1 : test.MaxDegreeOfParallelism));
            targetCollection.Add(new CodeCommentStatement(GenerationResources.TestContainer_AddParallelTestCore_Control_the_maximum_number_of_concurrent_threads_that_execute_at_one_time));
            targetCollection.Add(setMaxDegreeOfParallelism);

            var parallelInvoke = new CodeMethodInvokeExpression(
                new CodeMethodReferenceExpression { TargetObject = new CodeTypeReferenceExpression(typeof(Parallel)), MethodName = "Invoke" });
            // parallelOptions is the first argument; each track then adds one method reference
            // after it.
            parallelInvoke.Parameters.Add(new CodeVariableReferenceExpression("parallelOptions"));

            // The loop index is both the track's position in executionTracks and the number used
            // in its method name and error messages.
            for (var i = 0; i < executionTracks.Count; i++)
            {
                AddParallelTrackMethod(suite, group, i, context, parallelInvoke.Parameters);
            }

            targetCollection.Add(new CodeCommentStatement(GenerationResources.TestContainer_Wait_for_execution_track_tasks_to_finish));
            // Parallel.Invoke blocks until every track method finishes, so assertions emitted
            // after it run only once all tracks are done.
            targetCollection.Add(parallelInvoke);
        }

        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling",
            Justification = "Class is only 8 lines long.")]
        private void AddParallelTrackMethod(ITestSuiteContainer suite, ITestGroupContainer group, int trackIndex,
                                            IGenerationContext context,
                                            CodeExpressionCollection parallelInvokeParameters)
        {
            // The track method name is formatted with the invariant culture from the test method
            // name and track index, so it does not vary with the machine's locale.
            CodeMemberMethod trackMethod = group.CreateAncillaryMethod(
                String.Format(
                    CultureInfo.InvariantCulture, GenerationResources.TestContainer__0__ExecutionTrack_1_, method.Name,
                    trackIndex), context);
            // The explanatory comment uses the current culture because it is only read by people,
            // unlike the method name.
            trackMethod.Comments.Add(
                new CodeCommentStatement(
                    String.Format(
                        CultureInfo.CurrentCulture, GenerationResources.TestContainer_Implementation_for_execution_track__0__of_test__1_,
                        trackIndex, Name)));
            // Only the enabled steps of this track go into the track method, and failures report
            // this track's index.
            executionTracks[trackIndex].Steps
                .Where(x => x.IsEnabled)
                .Each(step =>
                      group.CreateMethodAndInvoke(step, Name, suite, trackMethod,
                                                  ErrorFactory.CreateUserErrorMessageRethrow(
                                                      step,
                                                      ErrorFactory.ForTestExecutionStep(group.Name, Name,
                                                                                        step.Name, trackIndex)), context,
                                                  TestStepType.Test));

            // The track method is referenced on this, so the generated code passes an instance
            // method to Parallel.Invoke as one of its actions.
            parallelInvokeParameters.Add(
                new CodeMethodReferenceExpression(new CodeThisReferenceExpression(), trackMethod.Name));
        }
    }
}
