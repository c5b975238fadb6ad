using System;
using System.CodeDom;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using DotLiquid;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.CodeGeneration;
using GarbeNix.LegiTest.CodeGeneration.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core;

namespace App.TestGeneration
{
    /// <summary>
    /// The container for a test group.
    /// </summary>
    internal partial class TestGroupContainer : ITestGroupContainer
    {
        private readonly ITestGroup _group;

        /// <summary>
        /// The tracker field and server calls are always emitted, whatever this flag says.
        /// </summary>
        public const bool IsPublishedToServer = true;

        private readonly IGenerationTarget _target;
        private readonly List<TestContainer> _tests = new List<TestContainer>();
        /// <summary>
        /// Method names are unique within this generated class, and every generated method takes
        /// its name from this set.
        /// </summary>
        private readonly NameSet _methodNameSet = new NameSet();
        internal const string DataSourceEmitterSuffix = "DataSourceEmitter";

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="group">The group to wrap.</param>
        /// <param name="testGroupNames">The name set for the source group names. These names prevent identically named tests in different groups from colliding.</param>
        /// <param name="generationTarget">The generator target providing appropriate CodeDOM generators.</param>
        public TestGroupContainer(ITestGroup group, INameSet testGroupNames, IGenerationTarget generationTarget)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            if (testGroupNames == null)
            {
                throw new ArgumentNullException("testGroupNames");
            }

            if (generationTarget == null)
            {
                throw new ArgumentNullException("generationTarget");
            }

            _group = group;
            _target = generationTarget;
            // These names are reserved so that no generated step method can clash with the
            // framework's setup and teardown names.
            _methodNameSet.ReserveNames("SetUp", "TearDown");

            // Group names are made unique across the suite, so two groups with the same name
            // produce different test classes.
            _implementingType = generationTarget.CreateTestClass(testGroupNames.GetUniqueName(group.Name));
            ImplementingType.Members.Add(TestResources.FieldDeclaration); // Every group has resources
            ImplementingType.Members.Add(TestStateTracker.FieldDeclaration); // Every group has a tracker for monitoring server only test runs
            ImplementingType.Members.Add(ParameterProvider.FieldDeclaration); // Every group has parameters
            // Group setup is created here but filled in PrepareForEmit. The field stays readonly
            // and its statements are added later.
            ImplementingType.Members.Add(_groupSetup = Target.CreateGroupSetupMethod());

            // Create the type constructor that creates the parameter provider
            var ctor = new CodeTypeConstructor();
            ctor.Statements.Add(new CodeCommentStatement(GenerationResources.TestGroupContainer_CreateGroupSetupMethod_Create_the_parameter_provider_used_to_find_parameters_for_individual_elements_));
            // The provider is created in the static type constructor, so it exists before group
            // setup and before the tracker is created from it.
            ctor.Statements.Add(ParameterProvider.ObjectCreationStatement(ImplementingType.Name, _group));
            ImplementingType.Members.Add(ctor);

            // This uses the same test as CreateGroupSetupMethod, which creates and uses this
            // field. A group with only teardown steps still gets the field.
            if (Group.GroupInitializationSteps.Any(x => x.IsEnabled) || Group.GroupTeardownSteps.Any(x => x.IsEnabled))
            {
                ImplementingType.Members.Add(GroupTestResources.FieldDeclaration); // If the group has group level resources
            }

            AddPartialMethods();

            _groupTestSetup = Target.CreateSetupMethod();

            // When group resources exist, each test's resources are created from them. Tests then
            // see what group setup stored, without sharing one instance with the group.
            if (Group.GroupInitializationSteps.Any(x => x.IsEnabled) || Group.GroupTeardownSteps.Any(x => x.IsEnabled))
            {
                _groupTestSetup.Statements.Add(
                    new CodeCommentStatement(GenerationResources.TestGroupContainer_TestGroupContainer_Create_the_test_resources_from_the_content_of_the_group_level_test_resources));
                _groupTestSetup.Statements.Add(TestResources.ObjectCreationAndInitializationStatement(GroupTestResources.FieldReference));
            }
            else
            {
                _groupTestSetup.Statements.Add(
                    new CodeCommentStatement(GenerationResources.TestGroupContainer_TestGroupContainer_Create_the_test_resources));
                _groupTestSetup.Statements.Add(TestResources.ObjectCreationStatement);
            }

            _groupTestSetup.Statements.Add(
                new CodeCommentStatement(GenerationResources.TestGroupContainer_TestGroupContainer_Make_the_test_resources_available_to_the_parameter_provider));
            // Every test setup points the provider at that test's own resources, replacing the
            // group resources set during group setup.
            _groupTestSetup.Statements.Add(
                new CodeMethodInvokeExpression(
                    ParameterProvider.FieldReference,
                    "SetResourcesSource",
                    TestResources.FieldReference));

            // The member order in the class is: resources, tracker, provider, group setup, type
            // constructor, group resources, partial hooks, test setup, test teardown, group
            // teardown.
            ImplementingType.Members.Add(_groupTestSetup);
            ImplementingType.Members.Add(_groupTestTeardown = Target.CreateTeardownMethod());
            ImplementingType.Members.Add(_groupTeardown = Target.CreateGroupTeardownMethod());
        }

        /// <summary>
        /// Gets the test group.
        /// </summary>
        /// <remarks>
        /// <para>Contained test groups are deemed to belong to this container. Since ITest objects may appear in more than one ITestGroup, but each are allowed to be associated with only one container object, just one of the groups containing a given test must be chosen (usually just the first) and ignored when visiting subsequent groups.</para>
        /// </remarks>
        public ITestGroup Group
        {
            get { return _group; }
        }

        /// <summary>
        /// Gets an <see cref="IGenerationTarget"/> that may be used to facilitate code generation of group members.
        /// </summary>
        /// <remarks>
        /// Direct access to the target is useful to aid in the creation of new methods. Some Targets may provide Statement-friendly tools for class and member creation.
        /// </remarks>
        public IGenerationTarget Target
        {
            get { return _target; }
        }

        /// <summary>
        /// Gets the constituent test containers.
        /// </summary>
        public IEnumerable<ITestContainer> Tests
        {
            get { return _tests; }
        }

        /// <summary>
        /// Adds partial methods to the partial class definition, that allow callers to execute actions in response to certain events during a test run.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "testName", Justification = "Is correct")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "BeforeTest", Justification = "Is correct")]
        [Localizable(false)]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "testResources", Justification = "Is correct")]
        [SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "System.CodeDom.CodeSnippetTypeMember.#ctor(System.String)", Justification = "Is correct")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "BeforeTestElement", Justification = "Is correct")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "AfterTestElement", Justification = "Is correct")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "AfterTest", Justification = "Is correct")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "elementName", Justification = "Is correct")]
        private void AddPartialMethods()
        {
            // These are partial method declarations with no body, written as raw text. Hooks that
            // no caller implements are removed by the C# compiler, along with their calls. The
            // snippets use C# syntax, so they only compile for a C# target.
            ImplementingType.Members.Add(
                new CodeSnippetTypeMember("        static partial void BeforeTest(string testName, Dictionary<string, object> testResources, ref bool cancel);"));
            ImplementingType.Members.Add(
                new CodeSnippetTypeMember("        static partial void AfterTest(string testName, Dictionary<string, object> testResources);"));
            ImplementingType.Members.Add(
                new CodeSnippetTypeMember("        static partial void BeforeTestElement(string testName, string elementName, Dictionary<string, object> testResources, ref bool cancel);"));
            ImplementingType.Members.Add(
                new CodeSnippetTypeMember("        static partial void AfterTestElement(string testName, string elementName, Dictionary<string, object> testResources);"));
        }

        /// <summary>
        /// Gets the <see cref="CodeTypeDeclaration"/> implementing the test container.
        /// </summary>
        public CodeTypeDeclaration ImplementingType
        {
            get
            {
                return _implementingType;
            }
        }

        /// <summary>
        /// Gets the name of the wrapped test group.
        /// </summary>
        public string Name
        {
            get { return Group.Name; }
        }

        /// <summary>
        /// Gets whether the wrapped element is valid.
        /// </summary>
        public bool IsValid
        {
            get { return Group.IsValid; }
        }

        private readonly CodeTypeDeclaration _implementingType;
        private readonly CodeMemberMethod _groupSetup;
        private readonly CodeMemberMethod _groupTestSetup;
        private readonly CodeMemberMethod _groupTeardown;
        private readonly CodeMemberMethod _groupTestTeardown;

        /// <summary>
        /// Creates a container controlling the output of a test.
        /// </summary>
        /// <param name="test">The element to contain.</param>
        /// <returns>The container.</returns>
        public ITestContainer CreateTestContainer(ITest test)
        {
            // Each test container is built and registered here only. PrepareForEmit walks the
            // tests in the order they were added.
            var tc = new TestContainer(test, this);
            _tests.Add(tc);
            return tc;
        }

        /// <summary>
        /// Gets an appropriate API for deeds to generate error messages.
        /// </summary>
        public ITestDecorator Decorator
        {
            get { return Target.TestDecorator; }
        }

        /// <summary>
        /// Creates a method in a container for generated code.
        /// </summary>
        /// <param name="name">The name, or name base to use for the method. A unique name will be created from this value.</param>
        /// <returns>The method</returns>
        public CodeMemberMethod CreateMethod(string name)
        {
            // The method name is made unique from the base name, but the comment keeps the name as
            // it was requested.
            var method = Target.CreateTestMethod(_methodNameSet.GetUniqueName(name), Name);
            method.Comments.Add(
                new CodeCommentStatement(
                    string.Format(CultureInfo.CurrentCulture, GenerationResources.TestGroupContainer_Implementation_for_test__0_, name)));
            ImplementingType.Members.Add(method);

            return method;
        }

        public CodeMemberMethod CreateDataEmitterMethod(string testName, string baseMethodName, Guid testUniqueId)
        {
            // The emitter name is not passed through the method name set, so it depends on the
            // base method name already being unique.
            var method = Target.CreateDataEmitterMethod(baseMethodName + DataSourceEmitterSuffix, testUniqueId);
            method.Comments.Add(
                    new CodeCommentStatement(
                        string.Format(CultureInfo.CurrentCulture, GenerationResources.TestGroupContainer_CreateDataEmitterMethod_Implementation_for_data_driven_data_emitter_for_test__0_, testName)));
            ImplementingType.Members.Add(method);
            // Emitter methods always return a grid, whatever return type the target set.
            method.ReturnType = new CodeTypeReference(typeof(IGrid));

            return method;
        }

        /// <summary>
        /// Creates a method in a container for generated code.
        /// </summary>
        /// <param name="name">The name, or name base to use for the method. A unique name will be created from this value.</param>
        /// <param name="context">The execution context for code.</param>
        /// <returns>The method</returns>
        public CodeMemberMethod CreateAncillaryMethod(string name, IGenerationContext context)
        {
            if (context == null)
            {
                throw new ArgumentNullException("context");
            }

            var method = Target.CreateAncillaryMethod(_methodNameSet.GetUniqueName(name));
            // In a static context the method becomes static. Otherwise it keeps the attributes the
            // target gave it.
            if (context.IsStatic)
            {
                method.Attributes = MemberAttributes.Static;
            }

            ImplementingType.Members.Add(method);

            return method;
        }

        /// <summary>
        /// Creates a method in the specified source for generated code, and recursively processes all child steps, and adds an invoke expression for the method in the supplied statement collection.
        /// </summary>
        /// <typeparam name="T">The type of test element to generate a method for.</typeparam>
        /// <param name="source">The source to use for source mapping</param>
        /// <param name="testName">The name of the test the method belongs to.</param>
        /// <param name="container">The test suite the test belongs to.</param>
        /// <param name="statements">The statement collection to contain the method invoke expression.</param>
        /// <param name="exceptionFactory">The factory for handling exceptions.</param>
        /// <param name="context">The generation context to use for code and source mapping.</param>
        /// <returns>The method</returns>
        public CodeMethodReferenceExpression CreateMethod<T>(T source, string testName, ITestSuiteContainer container, CodeStatementCollection statements, Func<CodeExpression, CodeExpression> exceptionFactory, IGenerationContext context) where T : ITestElement
        {
            return TestCallGenerator.CreateMethod(this, source, testName, container, statements, exceptionFactory, context);
        }

        public void CreateMethodAndInvoke<T>(T source, string testName, ITestSuiteContainer container, CodeStatementCollection statements, Func<CodeExpression, CodeExpression> exceptionFactory, IGenerationContext context, TestStepType stepType) where T : ITestElement
        {
            TestCallGenerator.CreateMethodAndInvoke(this, source, testName, container, statements, exceptionFactory, context, stepType);
        }

        /// <summary>
        /// Creates a method in the specified source for generated code, and recursively processes all child steps.
        /// </summary>
        /// <typeparam name="T">The type of test element to generate a method for.</typeparam>
        /// <param name="source">The test element for source mapping.</param>
        /// <param name="testName">The name of the test the method belongs to.</param>
        /// <param name="container">The test suite the test belongs to.</param>
        /// <param name="target">The method for inline the generated code into.</param>
        /// <param name="exceptionFactory">The factory for handling exceptions.</param>
        /// <param name="context">The generation context to use for code and source mapping.</param>
        /// <returns>The method</returns>
        public CodeMethodReferenceExpression CreateMethod<T>(T source, string testName, ITestSuiteContainer container, CodeMemberMethod target, Func<CodeExpression, CodeExpression> exceptionFactory, IGenerationContext context) where T : ITestElement
        {
            if (target == null)
            {
                throw new ArgumentNullException("target");
            }

            CodeMethodReferenceExpression methodInvokeTarget = null;

            // The Generate.Context wrapper attaches source mapping for this element to everything
            // generated inside the callback.
            Generate.Context(source, Target, () =>
            {
                methodInvokeTarget = CreateMethod(source, testName, container, target.Statements, exceptionFactory, context);
            });

            return methodInvokeTarget;
        }

        /// <summary>
        /// Creates a method in the specified target for generated code, and recursively processes all child steps, in the specified context.
        /// </summary>
        /// <typeparam name="T">The type of test element to generate a method for.</typeparam>
        /// <param name="source">The source to use for source mapping</param>
        /// <param name="testName">The name of the test the method belongs to.</param>
        /// <param name="container">The test suite the test belongs to.</param>
        /// <param name="target">The target for the method to be generated.</param>
        /// <param name="exceptionFactory">The factory for handling exceptions.</param>
        /// <param name="context">The generation context to use for code and source mapping.</param>
        /// <param name="stepType">The type of the step the method is generated for.</param>
        public void CreateMethodAndInvoke<T>(T source, string testName, ITestSuiteContainer container, CodeMemberMethod target, Func<CodeExpression, CodeExpression> exceptionFactory, IGenerationContext context, TestStepType stepType) where T : ITestElement
        {
            if (target == null)
            {
                throw new ArgumentNullException("target");
            }

            Generate.Context(source, Target, () =>
            {
                CreateMethodAndInvoke(source, testName, container, target.Statements, exceptionFactory, context, stepType);
            });
        }

        /// <summary>
        /// Walks the CodeDOM tree prior to beginning emit.
        /// </summary>
        /// <param name="suite">The wrapping test suite.</param>
        public void PrepareForEmit(ITestSuiteContainer suite)
        {
            if (suite == null)
            {
                throw new ArgumentNullException("suite");
            }

            Generate.Context(Group, Target, () =>
            {
                // Group methods are filled before the tests are prepared, so the group's step
                // methods get first claim on names from the shared name set.
                CreateGroupMethods(suite);
                // One test-method context is shared by every contained test.
                var context = GenerationContext.ForTestMethod();

                _tests.Each(x =>
                {
                    // An invalid test is still generated. It is only logged as a warning, so the
                    // output may not compile or run.
                    if (!x.IsValid)
                    {
                        suite.GenerationTarget.LogMessage(
                            GenerationLogMessageLevel.Warning,
                            string.Format(CultureInfo.CurrentCulture, GenerationResources.TestGroupContainer_Test___0___has_some_validation_warnings__Generated_output_may_not_be_usable_, x.Name));
                    }

                    suite.GenerationTarget.LogMessage(
                        GenerationLogMessageLevel.Diagnostic,
                        string.Format(CultureInfo.CurrentCulture, GenerationResources.TestGroupContainer_Generating_code_graph_for_test___0_____, x.Name));
                    x.PrepareForEmit(suite, this, context);
                });
            });

        }

        private void CreateGroupMethods(ITestSuiteContainer suite)
        {
            // Clearing depends only on enabled group initialization steps. A group with only
            // teardown steps gets group resources, but they are never cleared.
            bool groupLevelResourcesAreGenerated = Group.GroupInitializationSteps.Any(x => x.IsEnabled);

            CreateGroupSetupMethod(suite);
            CreateGroupTestSetupMethod(suite);
            CreateGroupTestTeardownMethod(suite);
            // Group teardown must be filled before the clear statements are appended, so clearing
            // comes after the group end report.
            CreateGroupTeardownMethod(suite);

            // If the group has group level resources we will need to clear
            if (groupLevelResourcesAreGenerated)
            {
                CreateResourcesClearStatements();
            }
        }
    }
}
