using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Helper;
using Microsoft.CSharp;
using Xunit;

namespace GarbeNix.LegiTest.Core.Tests
{
    /// <summary>
    /// The run-time helpers that the generated file steps and file assertions call, on a temp folder.
    /// </summary>
    public class FileStepTests : IDisposable
    {
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "legitest-" + Guid.NewGuid().ToString("N"));

        public FileStepTests()
        {
            Directory.CreateDirectory(_folder);
        }

        public void Dispose()
        {
            Directory.Delete(_folder, true);
        }

        [Fact]
        public void LineAndMatchCountsReadTheFile()
        {
            var file = Path.Combine(_folder, "log.txt");
            File.WriteAllText(file, "error one\nok\nerror two error three\n");

            Assert.Equal(3, FileHelper.CountLines(file));
            Assert.Equal(3, FileHelper.CountMatches(file, "error", true));
        }

        [Fact]
        public void ContentComparisonFollowsTheOptions()
        {
            Assert.True(FileHelper.CompareContent("Alpha\r\nBeta", "alpha\nbeta", true, false, true));
            Assert.False(FileHelper.CompareContent("Alpha\r\nBeta", "alpha\nbeta", false, false, true));
            Assert.False(FileHelper.CompareContent("Alpha", "Gamma", true, true, true));
        }

        [Fact]
        public void FixedWidthFileLoadsIntoAGrid()
        {
            var file = Path.Combine(_folder, "fixed.txt");
            File.WriteAllText(file, "ID NAME \n1  Ann  \n22 Bob  \n");
            var info = new FixedWidthFileSourceInformation
            {
                FileName = file,
                HasHeaders = true,
                FileType = GarbeNix.Common.FileHandling.FlatFileType.RaggedRight
            };
            info.Columns.Add(new GarbeNix.Common.FileHandling.FlatFileColumn("ID", new[] { typeof(int) }) { Width = 3, SelectedType = typeof(int) });
            info.Columns.Add(new GarbeNix.Common.FileHandling.FlatFileColumn("NAME", new[] { typeof(string) }) { Width = 5, SelectedType = typeof(string) });

            var copy = FixedWidthFileSourceInformationSerializer.ReadFromByteArray(info.WriteToByteArray());
            using (var grid = FixedWidthFileSourceLoader.LoadGrid(copy, false, 0))
            {
                Assert.Equal(2, grid.RowCount);
                Assert.Equal(2, grid.ColumnCount);
            }
        }

        [Fact]
        public void MoveWithOverwriteKeepsTheTargetWhenTheSourceIsMissing()
        {
            // Overwrite on and Strict off: with no source folder the generated move is skipped, so the target stays.
            var target = Path.Combine(_folder, "target");
            Directory.CreateDirectory(target);
            File.WriteAllText(Path.Combine(target, "keep.txt"), "data");
            var action = new DirectoryMoveAction { Source = Path.Combine(_folder, "missing"), Target = target, Overwrite = true, Strict = false };

            RunGenerated(action.CreateStatements(new ContainerWithoutSuite(), GenerationContext.ForTestMethod()));

            Assert.True(File.Exists(Path.Combine(target, "keep.txt")));
        }

        [Fact]
        public void FileCountStepGeneratesCode()
        {
            var action = new DirectoryFileCountAction { Target = _folder, Pattern = "*.txt", TargetResourceKey = "count" };
            var code = new StringWriter();

            foreach (var statement in action.CreateStatements(new ContainerWithoutSuite(), GenerationContext.ForTestMethod()))
            {
                new CSharpCodeProvider().GenerateCodeFromStatement(statement, code, new CodeGeneratorOptions());
            }

            Assert.Contains("System.IO.SearchOption.TopDirectoryOnly", code.ToString());
        }

        /// <summary>
        /// Compiles the statements into a static method beside the parameter provider field, as a generated test class
        /// holds them, and runs it.
        /// </summary>
        private static void RunGenerated(IEnumerable<CodeStatement> statements)
        {
            var type = new CodeTypeDeclaration("GeneratedStep") { IsClass = true };
            var field = ParameterProvider.FieldDeclaration;
            field.InitExpression = new CodeObjectCreateExpression(typeof(ParameterProvider), new CodeObjectCreateExpression(typeof(Guid)), new CodeTypeOfExpression("GeneratedStep"));
            type.Members.Add(field);
            var method = new CodeMemberMethod { Name = "Run", Attributes = MemberAttributes.Public | MemberAttributes.Static };
            method.Statements.AddRange(statements.ToArray());
            type.Members.Add(method);
            var ns = new CodeNamespace("GeneratedTests");
            ns.Types.Add(type);
            var unit = new CodeCompileUnit();
            unit.Namespaces.Add(ns);
            var parameters = new CompilerParameters { GenerateInMemory = true };
            parameters.ReferencedAssemblies.Add("System.dll");
            parameters.ReferencedAssemblies.Add(typeof(ParameterProvider).Assembly.Location);
            parameters.ReferencedAssemblies.Add(typeof(IParameterProvider).Assembly.Location);

            var results = new CSharpCodeProvider().CompileAssemblyFromDom(parameters, unit);

            Assert.Empty(results.Errors.Cast<CompilerError>().Where(x => !x.IsWarning).Select(x => x.ToString()));
            results.CompiledAssembly.GetType("GeneratedTests.GeneratedStep").GetMethod("Run").Invoke(null, null);
        }

        /// <summary>
        /// The directory steps only check that a container is given; a suite can't be made behind the licence check.
        /// </summary>
        private sealed class ContainerWithoutSuite : ITestSuiteContainer
        {
            public ITestSuite Suite => throw new NotSupportedException();
            public IGenerationTarget GenerationTarget => throw new NotSupportedException();
            public void AddAsset(ITestAsset asset) => throw new NotSupportedException();
            public ITestAsset GetAsset(Guid uniqueId) => throw new NotSupportedException();
            public ITestGroupContainer CreateTestGroupContainer(ITestGroup testGroup) => throw new NotSupportedException();
            public void PrepareForEmit() => throw new NotSupportedException();
            public void AddAssemblyReferenceFor(Type type) => throw new NotSupportedException();
        }
    }
}
