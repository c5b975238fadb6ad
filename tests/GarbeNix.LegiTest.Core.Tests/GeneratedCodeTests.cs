using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Linq;
using GarbeNix.LegiTest.CodeGeneration.NUnit;
using GarbeNix.LegiTest.Core.Helper;
using Microsoft.CSharp;
using Xunit;

namespace GarbeNix.LegiTest.Core.Tests
{
    public class GeneratedCodeTests
    {
        [Fact]
        public void NUnitAssertionCompilesWithTheCSharpCodeProvider()
        {
            // An NUnit test class as the generation target builds it: the tracker field and an assertion from the
            // NUnit emitter, compiled by the C# code provider (Mono's here).
            var type = new CodeTypeDeclaration("GeneratedGroup") { IsClass = true };
            type.Members.Add(TestStateTracker.FieldDeclaration);
            var method = new CodeMemberMethod { Name = "OrderCount", Attributes = MemberAttributes.Public };
            method.Statements.Add(new CodeVariableDeclarationStatement(typeof(int), "expected", new CodePrimitiveExpression(3)));
            method.Statements.Add(new CodeVariableDeclarationStatement(typeof(int), "actual", new CodePrimitiveExpression(3)));
            foreach (var statement in new NUnitAssertEmitter().Equal(Guid.NewGuid(), "Order count", "Count",
                         new CodeVariableReferenceExpression("expected"), new CodeVariableReferenceExpression("actual"), "Counts differ"))
            {
                method.Statements.Add(statement);
            }
            type.Members.Add(method);
            var ns = new CodeNamespace("GeneratedTests");
            ns.Types.Add(type);
            var unit = new CodeCompileUnit();
            unit.Namespaces.Add(ns);

            var parameters = new CompilerParameters { GenerateInMemory = true };
            parameters.ReferencedAssemblies.Add("System.dll");
            parameters.ReferencedAssemblies.Add(typeof(NUnit.Framework.Assert).Assembly.Location);
            parameters.ReferencedAssemblies.Add(typeof(TestStateTracker).Assembly.Location);
            parameters.ReferencedAssemblies.Add(typeof(GarbeNix.LegiTest.Contracts.Core.ITestStateTracker).Assembly.Location);

            var results = new CSharpCodeProvider().CompileAssemblyFromDom(parameters, unit);

            Assert.Empty(results.Errors.Cast<CompilerError>().Where(x => !x.IsWarning).Select(x => x.ToString()));
            Assert.NotNull(results.CompiledAssembly.GetType("GeneratedTests.GeneratedGroup"));
        }
    }
}
