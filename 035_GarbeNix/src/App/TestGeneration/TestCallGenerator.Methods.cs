using System;
using System.CodeDom;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;

namespace App.TestGeneration
{
    internal static partial class TestCallGenerator
    {
        /// <summary>
        /// Creates the step's own method in the group's class (the before-step check, then the step's statements,
        /// with any exception rethrown through <paramref name="exceptionFactory"/>) and adds a plain call to it to
        /// <paramref name="statements"/>. Returns a reference to the method.
        /// </summary>
        public static CodeMethodReferenceExpression CreateMethod<T>(
            ITestGroupContainer testGroupContainer,
            T source,
            string testName,
            ITestSuiteContainer container,
            CodeStatementCollection statements,
            Func<CodeExpression, CodeExpression> exceptionFactory,
            IGenerationContext context)
            where T : ITestElement
        {
            var methodReference = CreateStepMethod(testGroupContainer, source, testName, container, exceptionFactory, context);
            statements.Add(new CodeMethodInvokeExpression(methodReference));
            return methodReference;
        }

        /// <summary>
        /// Creates the step's own method as <see cref="CreateMethod{T}"/> does and adds a call to it through the
        /// test state tracker, which records the step (or assertion) run under its step type.
        /// </summary>
        public static void CreateMethodAndInvoke<T>(
            ITestGroupContainer testGroupContainer,
            T source,
            string testName,
            ITestSuiteContainer container,
            CodeStatementCollection statements,
            Func<CodeExpression, CodeExpression> exceptionFactory,
            IGenerationContext context,
            TestStepType stepType)
            where T : ITestElement
        {
            var methodReference = CreateStepMethod(testGroupContainer, source, testName, container, exceptionFactory, context);
            AddCoreMethodCall(source, statements, stepType, methodReference);
        }

        private static CodeMethodReferenceExpression CreateStepMethod<T>(
            ITestGroupContainer testGroupContainer,
            T source,
            string testName,
            ITestSuiteContainer container,
            Func<CodeExpression, CodeExpression> exceptionFactory,
            IGenerationContext context)
            where T : ITestElement
        {
            if (container == null)
            {
                throw new ArgumentNullException(nameof(container));
            }

            var method = CreateContainerTestMethod(testGroupContainer, source, testName, context);
            var body = source.CreateStatements(container, context);

            if (exceptionFactory == null)
            {
                foreach (var statement in body)
                {
                    method.Statements.Add(statement);
                }
            }
            else
            {
                var tryStatement = new CodeTryCatchFinallyStatement();
                foreach (var statement in body)
                {
                    tryStatement.TryStatements.Add(statement);
                }

                var caught = new CodeCatchClause("ex", new CodeTypeReference(typeof(Exception)));
                caught.Statements.Add(new CodeThrowExceptionStatement(exceptionFactory(new CodeVariableReferenceExpression("ex"))));
                tryStatement.CatchClauses.Add(caught);
                method.Statements.Add(tryStatement);
            }

            var target = (method.Attributes & MemberAttributes.Static) == MemberAttributes.Static
                ? null
                : (CodeExpression)new CodeThisReferenceExpression();
            return new CodeMethodReferenceExpression(target, method.Name);
        }

    }
}
