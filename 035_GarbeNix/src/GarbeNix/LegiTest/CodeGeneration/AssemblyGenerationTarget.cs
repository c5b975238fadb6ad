/*
 * Compiles a generated test code model into an assembly and records the outcome. WriteTargetData
 * first adds a TestAssemblyInformation class with test counts, then compiles the shared
 * CompileUnit with the referenced assemblies and a temporary resources file. It also captures the
 * generated source text, keeps only non-warning errors and publishes the assembly only when there
 * are none. The same temporary resources file is written through CreateResourceWriter and read
 * back by PostProcessResources to build a strongly typed Resources class.
 */
using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Resources.Tools;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.CodeGeneration.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;

namespace GarbeNix.LegiTest.CodeGeneration
{
    public class AssemblyGenerationTarget : GenerationTarget
    {
        /// <summary>
        /// Created once per instance and shared by the resource writer, the resource reader and the
        /// compiler's embedded resources, so all three always refer to the same file.
        /// </summary>
        private readonly string m_resourcesFilePath;
        private Assembly m_output;
        /// <summary>
        /// Only ever appended to, so errors from earlier calls on the same instance stay in the
        /// list.
        /// </summary>
        private readonly IList<string> m_errors;
        private string m_generatedSource;

        public AssemblyGenerationTarget(ITestDecorator testDecorator, IAssertEmitter assertEmitter, Func<CodeDomProvider> providerFactory)
            : base(testDecorator, assertEmitter, providerFactory)
        {
            m_resourcesFilePath = Path.GetTempFileName();
            m_errors = new List<string>();
        }

        /// <summary>
        /// Remains null unless a compilation finished with no errors.
        /// </summary>
        public Assembly Output
        {
            get { return m_output; }
            private set { m_output = value; }
        }

        public IList<string> Errors
        {
            get { return m_errors; }
        }

        public string GeneratedSource
        {
            get { return m_generatedSource; }
            private set { m_generatedSource = value; }
        }

        protected override void WriteTargetData(ITestSuiteContainer suite, TypeExtractor typeExtractor)
        {
            RunOnCodeDomProvider(provider =>
            {
                // Runs before compiling so the added class is part of the compiled assembly and of
                // the captured source.
                AddTestAssemblyInformation(suite);

                var options = new CompilerParameters();
                // Each reference is passed by its file location.
                ReferencedAssemblies.Each(x => options.ReferencedAssemblies.Add(x.Location));
                options.EmbeddedResources.Add(m_resourcesFilePath);

                // Compilation comes before source generation, but the source text is captured
                // either way, so it can still be inspected when compilation fails.
                CompilerResults results = provider.CompileAssemblyFromDom(options, CompileUnit);
                using (var sw = new StringWriter(CultureInfo.InvariantCulture))
                {
                    provider.GenerateCodeFromCompileUnit(CompileUnit, sw, new CodeGeneratorOptions());
                    GeneratedSource = sw.ToString();
                }

                foreach (CompilerError error in results.Errors)
                {
                    // Warnings are skipped, so a build with only warnings still produces Output.
                    if (!error.IsWarning)
                    {
                        Errors.Add(error.ToString());
                    }
                }

                // A single error leaves Output unchanged, which is null on a fresh instance.
                if (Errors.Count == 0)
                {
                    Output = results.CompiledAssembly;
                }
            });
        }

        private void AddTestAssemblyInformation(ITestSuiteContainer suite)
        {
            // Without a namespace there is nowhere to add the class, so no test information is
            // generated.
            if (CompileUnit.Namespaces.Count <= 0)
            {
                return;
            }

            CompileUnit.Namespaces[0].Imports.Add(new CodeNamespaceImport("System.Collections.Generic"));

            // For example, groups with 3 and 4 tests give a total of 7.
            int suiteTestCount = suite.Suite.TestGroups.Sum(x => x.Tests.Count);

            var testAssemblyInformation = new CodeTypeDeclaration("TestAssemblyInformation") { IsClass = true };

            AddAssemblyTestCountProperty(suiteTestCount, testAssemblyInformation);
            AddSuiteTestCountsProperty(suite, suiteTestCount, testAssemblyInformation);

            CompileUnit.Namespaces[0].Types.Add(testAssemblyInformation);
        }

        /// <summary>
        /// The generated getter creates a new dictionary on every access. It holds one entry that
        /// maps the suite's UniqueId to the total test count. The Guid is written as a "D"-format
        /// string literal and rebuilt with the Guid string constructor.
        /// </summary>
        private static void AddSuiteTestCountsProperty(
            ITestSuiteContainer suite, 
            int suiteTestCount, 
            CodeTypeDeclaration testAssemblyInformation)
        {
            var suiteTestCounts = new CodeMemberProperty
            {
                Attributes = MemberAttributes.Public | MemberAttributes.Static,
                Name = "SuiteTestCounts",
                Type = new CodeTypeReference(typeof(IDictionary<Guid, int>)),
                HasGet = true
            };

            suiteTestCounts.GetStatements.Add(new CodeVariableDeclarationStatement(typeof(IDictionary<Guid, int>), "dictionary", new CodeObjectCreateExpression(typeof(Dictionary<Guid, int>))));
            suiteTestCounts.GetStatements.Add(
                new CodeMethodInvokeExpression(
                new CodeVariableReferenceExpression("dictionary"),
                "Add",
                new CodeObjectCreateExpression(
                    typeof(Guid),
                    new CodePrimitiveExpression(
                        suite.Suite.UniqueId.ToString("D", CultureInfo.InvariantCulture))),
                    new CodePrimitiveExpression(suiteTestCount)));
            suiteTestCounts.GetStatements.Add(
                new CodeMethodReturnStatement(
                new CodeVariableReferenceExpression("dictionary")));

            testAssemblyInformation.Members.Add(suiteTestCounts);
        }

        /// <summary>
        /// The count is fixed when the code is generated, so the getter returns a constant.
        /// </summary>
        private static void AddAssemblyTestCountProperty(int suiteTestCount, CodeTypeDeclaration testAssemblyInformation)
        {
            var assemblyTestCount = new CodeMemberProperty
            {
                Attributes = MemberAttributes.Public | MemberAttributes.Static,
                Name = "AssemblyTestCount",
                Type = new CodeTypeReference(typeof(int)),
                HasGet = true
            };

            assemblyTestCount.GetStatements.Add(new CodeMethodReturnStatement(new CodePrimitiveExpression(suiteTestCount)));

            testAssemblyInformation.Members.Add(assemblyTestCount);
        }

        protected override IResourceWriter CreateResourceWriter(string namespaceName)
        {
            // The namespace is ignored, so every writer targets the same temporary file.
            return new ResourceWriter(m_resourcesFilePath);
        }

        protected override CodeCompileUnit PostProcessResources(string namespaceName, CodeDomProvider provider)
        {
            // Convert the resources file into something we can generate code for.
            string[] unmatchable;

            // Keys are converted to strings, and Hashtable.Add throws if two entries end up with
            // the same key.
            var data = new Hashtable();
            using (IResourceReader reader = new ResourceReader(m_resourcesFilePath))
            {
                foreach (DictionaryEntry entry in reader)
                {
                    data.Add(entry.Key.ToString(), entry.Value);
                }
            }

            // Builds an internal class named Resources in the given namespace; the names it cannot
            // match are discarded.
            return StronglyTypedResourceBuilder.Create(
                data,
                "Resources",
                namespaceName,
                provider,
                true,
                out unmatchable);
        }
    }
}
