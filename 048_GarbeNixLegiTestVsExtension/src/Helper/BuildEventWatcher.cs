/*
 * Before a project build step, prepares the project for its LegiTest suites by loading each suite
 * file, counting its tests and running a throwaway code generation to learn which assemblies the
 * generated code needs. Those references are added to the project, and a
 * TestAssemblyInformation.cs file holding the counts is written into the project folder. All of
 * this happens in UpdateProjectCfg_Begin, and the other callbacks only report success. Nothing is
 * done for an unlicensed package, a cancelled step or a project with no suite files.
 */
using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.IO;
using System.Linq;
using System.Diagnostics.CodeAnalysis;
using EnvDTE;
using Microsoft.CSharp;
using Microsoft.VisualStudio;
using Microsoft.VisualStudio.Shell.Interop;
using log4net;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.CodeGeneration;
using GarbeNix.LegiTest.CodeGeneration.MSTest;
using GarbeNix.LegiTest.CodeGeneration.NUnit;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Schema;

namespace GarbeNix.LegiTest.VsExtension.Helper
{
    /// <summary>
    /// Captures build events and conditionally alters project contents prior to build.
    /// </summary>
    internal class BuildEventWatcher : IVsUpdateSolutionEvents2
    {
        private static readonly ILog LoggerInstance =
            LogManager.GetLogger("BuildEventWatcher");

        /// <summary>
        /// Source of the licence flag checked at the start of each project build step.
        /// </summary>
        private readonly VsExtensionPackage _vsExtensionPackage;

        public BuildEventWatcher(VsExtensionPackage vsExtensionPackage)
        {
            _vsExtensionPackage = vsExtensionPackage;
            if (vsExtensionPackage == null)
            {
                throw new ArgumentNullException("vsExtensionPackage");
            }
        }

        public int UpdateSolution_Begin(ref int pfCancelUpdate)
        {
            return VSConstants.S_OK;
        }

        public int UpdateSolution_Done(int fSucceeded, int fModified, int fCancelCommand)
        {
            return VSConstants.S_OK;
        }

        public int UpdateSolution_StartUpdate(ref int pfCancelUpdate)
        {
            return VSConstants.S_OK;
        }

        public int UpdateSolution_Cancel()
        {
            return VSConstants.S_OK;
        }

        public int OnActiveProjectCfgChange(IVsHierarchy pIVsHierarchy)
        {
            return VSConstants.S_OK;
        }

        public int UpdateProjectCfg_Begin(
            IVsHierarchy pHierProj, 
            IVsCfg pCfgProj, 
            IVsCfg pCfgSln, 
            UInt32 dwAction, 
            ref int pfCancel)
        {
            if (!_vsExtensionPackage.IsLicensed)
            {
                return VSConstants.S_OK;
            }

            // A nonzero cancel flag means the step is already being cancelled, so the project is
            // left untouched.
            if (pfCancel != VSConstants.S_OK)
            {
                return VSConstants.S_OK;
            }
            // Work only proceeds when the action flags include bit 0x10000; other project
            // configuration actions pass straight through.
            if ((dwAction & 0x10000u) == 0u)
            {
                return VSConstants.S_OK;
            }

            Project project = VsHierarchyHelper.GetProject(pHierProj);
            if (project == null)
            {
                return VSConstants.S_OK;
            }

            List<IReferencedAssembly> requiredAssemblies = new List<IReferencedAssembly>();
            
            // Fills requiredAssemblies as a side effect while counting, so both results come from
            // a single load of each suite file.
            IDictionary<Guid, int> testCounts = CountLegiTestSuiteTests(project, requiredAssemblies);

            // With no suite files the project gets neither references nor an information file; a
            // suite with zero tests still counts as an entry.
            if (testCounts.Count <= 0)
            {
                return VSConstants.S_OK;
            }

            // Suites can each contribute the same assembly, so the collected list is deduplicated
            // before it reaches the project.
            GenerationTarget.DeduplicateReferencedAssemblyList(requiredAssemblies);

            VsHierarchyHelper.AddReferencesToProject(project, requiredAssemblies);

            string assemblyNamespace = VsHierarchyHelper.GetProjectRootNamespace(pHierProj);

            string assemblyInformation = TestAssemblyInformationGenerator.Generate(testCounts, assemblyNamespace);

            string projectFilename = VsHierarchyHelper.GetProjectFilepath(pHierProj);
            string filePath =
                Path.GetDirectoryName(projectFilename);

            // GetDirectoryName yields null or empty for a root or missing path; then no file is
            // written, although the references were already added above.
            if (!string.IsNullOrEmpty(filePath))
            {
                var fileName = Path.Combine(filePath, "TestAssemblyInformation.cs");

                var exists = File.Exists(fileName);

                // The file is rewritten on every qualifying build so its counts follow the current
                // suites, but it is added to the project only when it was newly created.
                File.WriteAllText(fileName, assemblyInformation);

                if (!exists)
                {
                    project.ProjectItems.AddFromFile(fileName);
                }
            }

            return VSConstants.S_OK;
        }

        public int UpdateProjectCfg_Done(
            IVsHierarchy pHierProj, 
            IVsCfg pCfgProj, 
            IVsCfg pCfgSln, 
            UInt32 dwAction, 
            int fSuccess, 
            int fCancel)
        {
            return VSConstants.S_OK;
        }

        /// <summary>
        /// Maps each suite's UniqueId to the total number of tests across all its groups, e.g.
        /// groups holding 2 and 3 tests give 5; two files with the same UniqueId leave only the
        /// later count.
        /// </summary>
        private static IDictionary<Guid, int> CountLegiTestSuiteTests(Project project, ICollection<IReferencedAssembly> referencedAssemblies)
        {
            Dictionary<Guid, int> testSuiteDictionary = new Dictionary<Guid, int>();

            IEnumerable<string> filenames = VsHierarchyHelper.GetLegiTestFilenames(project);

            foreach (var file in filenames)
            {
                TestSuite testSuite = new TestSuite();
                testSuite.LoadContentFrom(file);
                testSuiteDictionary[testSuite.UniqueId] = testSuite.TestGroups.SelectMany(x => x.Tests).Count();
                CollectReferencedAssemblies(referencedAssemblies, testSuite);
            }

            return testSuiteDictionary;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Generation exceptions not predictable as code is composed.")]
        private static void CollectReferencedAssemblies(ICollection<IReferencedAssembly> referencedAssemblies, GarbeNix.LegiTest.Contracts.Core.ITestSuite testSuite)
        {
            // MSTest gets the MSTest decorator and emitter; any other framework type falls back to
            // the NUnit pair.
            ITestDecorator decorator =
                testSuite.TargetFrameworkType == Contracts.Generation.TestFrameworkType.MSTest
                    ? (ITestDecorator)new MSTestTestDecorator()
                    : new NUnitTestDecorator();

            IAssertEmitter assertEmitter =
                   testSuite.TargetFrameworkType == Contracts.Generation.TestFrameworkType.MSTest
                       ? (IAssertEmitter)new MSTestAssertEmitter()
                       : new NUnitAssertEmitter();

            IGenerationTarget generationTarget =
                new ReferenceCollectionGenerationTarget(
                    decorator,
                    assertEmitter,
                    () => new CSharpCodeProvider());

            try
            {
                // Generation into a placeholder namespace serves here only to fill
                // generationTarget.ReferencedAssemblies; the produced code is not used by this
                // method.
                TestSuiteGenerator.Generate(
                    testSuite,
                    generationTarget,
                    "TemporaryNamespace",
                    false);

                // Copied only after generation succeeds, so a suite whose generation throws
                // contributes no references but keeps its test count.
                generationTarget.ReferencedAssemblies.Each(referencedAssemblies.Add);
            }
            catch (Exception ex)
            {
                // Failures are logged and swallowed so one broken suite does not stop the build
                // step.
                LoggerInstance.Error("Failed to generate test suite to collect assembly reference", ex);
            }
        }
    }
}
