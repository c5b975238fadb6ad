using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Resources;
using App.TestGeneration;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.CodeGeneration.Helper;

namespace GarbeNix.LegiTest.CodeGeneration
{
    /// <summary>
    /// Serves as the base class that all generation targets will be derived from.
    /// </summary>
    public abstract class GenerationTarget : IGenerationTarget
    {
        private readonly Func<CodeDomProvider> providerFactory;
        private readonly CodeCompileUnit compileUnit;
        private readonly IAssertEmitter assertEmitter;
        private readonly ITestDecorator testDecorator;
        private readonly List<TestSuiteContainer> suites = new List<TestSuiteContainer>();
        private readonly INameSet nameSet = new NameSet();
        private readonly IList<IGeneratedItem> generatedItems;
        private readonly IList<IReferencedAssembly> referencedAssemblies;
        private event EventHandler<GenerationLogMessageEventArgs> messageLogged;

        /// <summary>
        /// Initializes a new instance of the <see cref="GenerationTarget"/> class.
        /// </summary>
        /// <param name="testDecorator"> The test decorator used to decorate tests methods. </param>
        /// <param name="assertEmitter"> The assert emitter. </param>
        /// <param name="providerFactory"> The delegate returning a <see cref="CodeDomProvider"/> instance
        /// the target will use. </param>
        protected GenerationTarget(ITestDecorator testDecorator, IAssertEmitter assertEmitter, Func<CodeDomProvider> providerFactory)
        {
            // Arguments are validated before anything is built, so a bad argument fails with
            // ArgumentNullException rather than a licence error.
            if (providerFactory == null)
                throw new ArgumentNullException("providerFactory");

            if (testDecorator == null)
                throw new ArgumentNullException("testDecorator");

            if (assertEmitter == null)
                throw new ArgumentNullException("assertEmitter");

            this.compileUnit = new CodeCompileUnit();
            this.testDecorator = testDecorator;
            this.assertEmitter = assertEmitter;
            this.providerFactory = providerFactory;
            this.generatedItems = new List<IGeneratedItem>();
            this.referencedAssemblies = new List<IReferencedAssembly>();

            // The licence is checked only after all fields are assigned. Without a licence for the
            // listed application code the constructor throws and no target is usable.
            if (!ClientLicenseManager.IsAnyApplicationCodeLicensed(true, new[] { "LT" }))
            {
                throw new LicenseException("Valid license not found");
            }
        }

        /// <summary>
        /// Provides an implementation that allows access to the <see cref="CodeDomProvider"/> instance provided
        /// by the <see cref="providerFactory"/> the <see cref="GenerationTarget"/> was constructed with.
        /// </summary>
        /// <param name="action">The action to conduct against the <see cref="CodeDomProvider"/>.</param>
        protected void RunOnCodeDomProvider(Action<CodeDomProvider> action)
        {
            if (action == null)
                throw new ArgumentNullException("action");

            // A fresh provider comes from the factory on every call and is disposed afterwards, so
            // no provider instance outlives the action.
            using (var provider = this.providerFactory.Invoke())
            {
                action.Invoke(provider);
            }
        }

        /// <summary>
        /// Writes code that is specific to a particular <see cref="GenerationTarget"/> implementation.
        /// </summary>
        /// <param name="suite">The test suite container.</param>
        /// <param name="typeExtractor">The type extractor.</param>
        protected abstract void WriteTargetData(ITestSuiteContainer suite, TypeExtractor typeExtractor);

        /// <summary>
        /// Creates a resource writer for the target.
        /// </summary>
        /// <param name="namespaceName">The namespace to base the resource output on.</param>
        /// <returns>Returns an instance of an <see cref="IResourceWriter"/>.</returns>
        protected abstract IResourceWriter CreateResourceWriter(string namespaceName);

        /// <summary>
        /// A hook into the generation process to execute code specific to a particular target during the resource
        /// post-processing phase.
        /// </summary>
        /// <param name="namespaceName">The name of the test namespace.</param>
        /// <param name="provider">The CodeDomProvider.</param>
        /// <returns>The compile unit</returns>
        protected abstract CodeCompileUnit PostProcessResources(string namespaceName, CodeDomProvider provider);

        /// <summary>
        /// Gets the root <see cref="CodeCompileUnit"/>.
        /// </summary>
        protected CodeCompileUnit CompileUnit
        {
            get { return this.compileUnit; }
        }

        /// <summary>
        /// Gets the <see cref="IAssertEmitter"/> this <see cref="GenerationTarget"/> will use.
        /// </summary>
        public IAssertEmitter AssertEmitter
        {
            get { return this.assertEmitter; }
        }

        /// <summary>
        /// Gets the <see cref="ITestDecorator"/> this <see cref="GenerationTarget"/> will use.
        /// </summary>
        public ITestDecorator TestDecorator
        {
            get { return this.testDecorator; }
        }

        /// <summary>
        /// Gets the generated items on the target.
        /// </summary>
        public IList<IGeneratedItem> GeneratedItems
        {
            get { return this.generatedItems; }
        }

        /// <summary>
        /// Gets the referenced assemblies on the target.
        /// </summary>
        public IList<IReferencedAssembly> ReferencedAssemblies
        {
            get { return this.referencedAssemblies; }
        }

        /// <summary>
        /// Creates a <see cref="ITestSuiteContainer"/> container from a test suite.
        /// </summary>
        /// <param name="testSuite">The test suite.</param>
        /// <param name="destinationNamespace">The destination namespace.</param>
        /// <returns>A test suite container representing the generation representation of the container.</returns>
        public ITestSuiteContainer CreateTestSuiteContainer(ITestSuite testSuite, string destinationNamespace)
        {
            // All containers share one name set, which gives them a common naming scope across
            // suites.
            var containerToAdd = new TestSuiteContainer(testSuite, this.nameSet, this, destinationNamespace);
            this.suites.Add(containerToAdd);

            // The suite's namespace joins the root compile unit as soon as it is created, so every
            // created container is emitted into the output.
            this.CompileUnit.Namespaces.Add(containerToAdd.Namespace);

            return containerToAdd;
        }

        /// <summary>
        /// Writes the code representing the test suites that have been added.
        /// </summary>
        public void Emit()
        {
            // Clears the results of any earlier Emit so that a repeated call rebuilds them rather
            // than appending. Suites and the compile unit are not cleared.
            this.GeneratedItems.Clear();
            this.ReferencedAssemblies.Clear();

            // Suites are emitted in the order they were created.
            foreach (var testSuite in this.suites)
            {
                this.EmitSuite(testSuite);
            }
        }

        private void EmitSuite(TestSuiteContainer suite)
        {
            // Must run first, because both the type scan and the resource step below read the
            // suite's namespace and assets.
            suite.PrepareForEmit();

            this.LogMessage(GenerationLogMessageLevel.Diagnostic, GenerationResources.GenerationTarget_Collecting_referenced_assemblies___);

            var typeExtractor = new TypeExtractor();
            typeExtractor.CollectFrom(suite.Namespace);

            // References are appended across every suite of one Emit call, so the list can briefly
            // hold the same assembly more than once until the deduplication step below.
            typeExtractor.Assemblies.Each(a => this.ReferencedAssemblies.Add(new ReferencedAssembly(a)));

            this.LogMessage(GenerationLogMessageLevel.Info, GenerationResources.GenerationTarget_Writing_resources___);

            this.EmitResources(suite);

            this.LogMessage(GenerationLogMessageLevel.Diagnostic, GenerationResources.GenerationTarget_Post_processing_resources___);

            // The provider is created for this step only and disposed as soon as post-processing
            // returns, so a target must not keep a reference to it.
            this.RunOnCodeDomProvider(provider =>
                {
                    // A derived target may return null when it has nothing extra to add. Any
                    // namespaces it does return join the shared root compile unit beside the suite
                    // namespaces.
                    var compileUnit = this.PostProcessResources(suite.Namespace.Name, provider);
                    if (compileUnit != null)
                        foreach (var ns in compileUnit.Namespaces.OfType<CodeNamespace>())
                            this.CompileUnit.Namespaces.Add(ns);
                });


            // Runs after post-processing so that any assemblies a target added while
            // post-processing are deduplicated together with those from the type extractor, before
            // WriteTargetData reads the list.
            DeduplicateReferencedAssemblyList(this.ReferencedAssemblies);
            this.LogMessage(GenerationLogMessageLevel.Info, GenerationResources.GenerationTarget_Writing_output___);
            this.WriteTargetData(suite, typeExtractor);
        }

        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Deduplicate", Justification = "Is correct.")]
        public static void DeduplicateReferencedAssemblyList(ICollection<IReferencedAssembly> referencedAssemblies)
        {
            // Throws for a null collection. An empty one is left empty.
            if (referencedAssemblies == null) throw new ArgumentNullException("referencedAssemblies");

            // Keeps the first entry for each assembly name and drops later ones, preserving the
            // original order. For example, names A, B, A, C become A, B, C. Names are compared by
            // ordinal, case-sensitive string equality.
            var names = new HashSet<string>();

            var deduplicated = new List<IReferencedAssembly>();

            foreach (var referencedAssembly in referencedAssemblies)
            {
                if (names.Contains(referencedAssembly.Name))
                {
                    continue;
                }

                deduplicated.Add(referencedAssembly);
                names.Add(referencedAssembly.Name);
            }

            // The collection is rewritten in place so callers that hold the same instance see the
            // result. It must therefore support Clear and Add.
            referencedAssemblies.Clear();

            deduplicated.Each(referencedAssemblies.Add);
        }

        private void EmitResources(TestSuiteContainer suite)
        {
            // The writer is disposed once every asset and manifest has been added, which ends the
            // resource output for this namespace.
            using (var writer = this.CreateResourceWriter(suite.Namespace.Name))
            {
                foreach (var asset in suite.Assets)
                {
                    // Runs the write inside a context tied to this asset and this target. Asset
                    // output is also logged per item.
                    Generate.Context(asset, this, () =>
                    {
                        this.LogMessage(GenerationLogMessageLevel.Diagnostic,
                            string.Format(CultureInfo.CurrentCulture, GenerationResources.GenerationTarget_Writing_resource_content_for_asset___0_____, asset.Name));

                        asset.WriteResource(writer);
                    });
                }

                // Each group gets its manifest XML stored as a string resource, under a name
                // derived from the group. Both are written through the same writer as the assets.
                foreach (TestGroupContainer group in suite.TestGroups)
                {
                    var name = AssetResources.GetManifestResourceName(group.Group);
                    var xml = new TestManifest(group, group.Group).ToString();

                    writer.AddResource(name, xml);
                }
            }
        }

        public void LogMessage(GenerationLogMessageLevel level, string message)
        {
            // Raising through the helper lets messages be logged when no handler is subscribed.
            this.messageLogged.Raise(this, new GenerationLogMessageEventArgs(level, message));
        }

        /// <summary>
        /// Represets an event triggered by the generation system to log a message.
        /// </summary>
        public event EventHandler<GenerationLogMessageEventArgs> MessageLogged
        {
            // The public event forwards to the private delegate, so handlers added here receive
            // every message from LogMessage.
            add { this.messageLogged += value; }
            remove { this.messageLogged -= value; }
        }

        /// <summary>
        /// Provides support to create a representation of a class that can host tests.
        /// </summary>
        /// <param name="name">The name of the test container.</param>
        /// <returns>A representation of the test class.</returns>
        public CodeTypeDeclaration CreateTestClass(string name)
        {
            // Generated test classes are public and partial, so a user class of the same name can
            // add members without editing generated code.
            var testClass = new CodeTypeDeclaration(name)
            {
                IsClass = true,
                TypeAttributes = TypeAttributes.Public,
                IsPartial = true
            };

            this.TestDecorator.ProcessTestType(testClass);
            testClass.Comments.Add(new CodeCommentStatement(GenerationResources.GenerationTarget_This_class_was_auto_generated_by_LegiTest));
            testClass.Comments.Add(new CodeCommentStatement(GenerationResources.GenerationTarget_Modifications_to_this_class_will_be_over_written_if_the_test_suite_is_regenerated_));
            
            // Marks the class with the tool name and this target's assembly version, so analysers
            // and coverage tools treat it as generated code.
            testClass.CustomAttributes.Add(new CodeAttributeDeclaration(new CodeTypeReference(typeof(GeneratedCodeAttribute)),
                new CodeAttributeArgument(new CodePrimitiveExpression("GarbeNix.LegiTest")),
                new CodeAttributeArgument(new CodePrimitiveExpression(this.GetType().Assembly.GetName().Version.ToString()))));

            return testClass;
        }

        /// <summary>
        /// This class only gets the preservation comments and is not decorated, so it carries no
        /// test-framework attributes.
        /// </summary>
        public CodeTypeDeclaration CreateUserTestClass(string name)
        {
            var result = new CodeTypeDeclaration(name)
                             {
                                 IsClass = true,
                                 TypeAttributes = TypeAttributes.Public,
                                 IsPartial = true
                             };

            result.Comments.Add(new CodeCommentStatement(GenerationResources.GenerationTarget_This_file_provides_a_point_at_which_partial_methods_can_be_implemented_to_augment_tests_));
            result.Comments.Add(new CodeCommentStatement(GenerationResources.GenerationTarget_The_content_of_this_file_is_preserved_when_the_test_suite_is_regenerated_));
            
            return result;
        }

        private static CodeMemberMethod CreateMethodInternal(string name, MemberAttributes attributes)
        {
            // Adding Final makes every generated method non-virtual. ReturnType is left null, so
            // the method has no declared return type.
            return new CodeMemberMethod()
            {
                Attributes = attributes | MemberAttributes.Final,
                Name = name,
                ReturnType = null
            };
        }

        /// <summary>
        /// Provides support to create a representation of a method that can be used to run a test.
        /// </summary>
        /// <param name="name">The name of the test.</param>
        /// <param name="groupName">Name of the group.</param>
        /// <returns>A representation of the test methods</returns>
        public CodeMemberMethod CreateTestMethod(string name, string groupName)
        {
            var testMethod = CreateMethodInternal(name, MemberAttributes.Public);

            this.TestDecorator.ProcessTestMethod(testMethod, groupName);

            return testMethod;
        }

        /// <summary>
        /// Provides support to create a representation of a method that provides access to resources.
        /// </summary>
        /// <param name="name">The name of the method.</param>
        /// <param name="testUniqueId">The unique identifier of the test to emit data for.</param>
        /// <returns>A representation of the test methods</returns>
        public CodeMemberMethod CreateDataEmitterMethod(string name, Guid testUniqueId)
        {
            // Data emitters are public static, so generated code can call them without a test
            // class instance.
            return CreateMethodInternal(name, MemberAttributes.Static | MemberAttributes.Public);
        }

        /// <summary>
        /// Provides support to create a representation of a helper or miscellaneous method within a test file.
        /// </summary>
        /// <param name="name">The name of the method.</param>
        /// <returns>A representation of the ancillary test methods</returns>
        public CodeMemberMethod CreateAncillaryMethod(string name)
        {
            return CreateMethodInternal(name, MemberAttributes.Private);
        }

        /// <summary>
        /// Group setup and teardown are static. The decorator gives them their framework-specific
        /// attributes.
        /// </summary>
        public CodeMemberMethod CreateGroupSetupMethod()
        {
            var result = CreateMethodInternal("GroupSetup", MemberAttributes.Static | MemberAttributes.Public);
            this.TestDecorator.ProcessGroupSetupMethod(result);
            return result;
        }

        /// <summary>
        /// Per-test setup and teardown are instance methods. The decorator adds their attributes.
        /// </summary>
        public CodeMemberMethod CreateSetupMethod()
        {
            var result = CreateMethodInternal("Setup", MemberAttributes.Public);
            this.TestDecorator.ProcessSetupMethod(result);
            return result;
        }

        public CodeMemberMethod CreateTeardownMethod()
        {
            var result = CreateMethodInternal("Teardown", MemberAttributes.Public);
            this.TestDecorator.ProcessTeardownMethod(result);
            return result;
        }

        public CodeMemberMethod CreateGroupTeardownMethod()
        {
            var result = CreateMethodInternal("GroupTeardown", MemberAttributes.Static | MemberAttributes.Public);
            this.TestDecorator.ProcessGroupTeardownMethod(result);
            return result;
        }
    }
}
